' Writes the text report for a hashing job to the job's output path in one of three forms:
' cancelled, failed or completed. Each form writes the same header: the form's report title,
' source type, source length, file path, then start offset, end offset and copy length, each also
' given in 512-byte sectors. Only the closing section differs. Any exception while writing is
' logged and not rethrown, so a failed report does not reach the caller.
Imports Serilog
Imports RENLAVO.Utilities
Imports RENLAVO.Utilities.Extensions
Imports DD.Sources

Partial Friend NotInheritable Class MainForm
  Inherits DevExpress.XtraEditors.XtraForm

#Region "Private Methods"

  ''' <summary>
  ''' For a cancelled job, the closing section is a status line followed by the job's resume
  ''' position.
  ''' </summary>
  Private Sub WriteCancelledReport(ByVal job As FileHashJob)

    Try
      ' The Using block disposes the writer even when a write throws, before the Catch logs the
      ' error.
      Using writer As New ReportWriter(job.GetOutputPath())
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296754), Me._reportTitle))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296537), Me._sourceType.ToString))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296544), job.GetSourceLength(), job.GetSourceLength().ToFormattedString))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296582), Me._filePath))
        writer.WriteBlankLine()
        ' Sector numbers come from integer division by 512, which drops the remainder. For
        ' example, offset 1,048,576 gives sector 2048 and offset 1000 gives sector 1.
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296621), job.GetStartOffset(), job.GetStartOffset() \ 512))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691295899), job.GetEndOffset(), job.GetEndOffset() \ 512))
        ' Copy length is shown three ways: as raw bytes, as a sector count, and as a formatted
        ' size.
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691295921), job.GetCopyLength(), job.GetCopyLength() \ 512, job.GetCopyLength().ToFormattedString))
        writer.WriteBlankLine()
        writer.WriteHeading(StringDecoder.Decode(1691295974))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691295774), job.GetResumePosition()))
        writer.WriteBlankLine()
      End Using
    Catch ex As Exception
      Log.Error(ex, StringDecoder.Decode(1691295795))
    End Try

  End Sub

  ''' <summary>
  ''' Same header as WriteCancelledReport, followed by the failure's message and stack trace.
  ''' </summary>
  Private Sub WriteExceptionReport(ByVal job As FileHashJob, ByVal failure As JobReport)

    Try
      Using writer As New ReportWriter(job.GetOutputPath())
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296754), Me._reportTitle))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296537), Me._sourceType.ToString))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296544), job.GetSourceLength(), job.GetSourceLength().ToFormattedString))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296582), Me._filePath))
        writer.WriteBlankLine()
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296621), job.GetStartOffset(), job.GetStartOffset() \ 512))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691295899), job.GetEndOffset(), job.GetEndOffset() \ 512))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691295921), job.GetCopyLength(), job.GetCopyLength() \ 512, job.GetCopyLength().ToFormattedString))
        writer.WriteBlankLine()
        ' After the error status line, the failure's message is written as a heading and its stack
        ' trace through WriteReport.
        writer.WriteHeading(StringDecoder.Decode(1691295833))
        writer.WriteBlankLine()
        writer.WriteHeading(failure.Error.Message)
        writer.WriteReport(failure.Error.StackTrace)
      End Using
    Catch ex As Exception
      Log.Error(ex, StringDecoder.Decode(1691295795))
    End Try

  End Sub

  ''' <summary>
  ''' For a completed job, the closing section is a status line, followed by the hash type and value
  ''' when one was produced.
  ''' </summary>
  Private Sub WriteCompletedReport(ByVal job As FileHashJob)

    Try
      Using writer As New ReportWriter(job.GetOutputPath())
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296754), Me._reportTitle))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296537), Me._sourceType.ToString))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296544), job.GetSourceLength(), job.GetSourceLength().ToFormattedString))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296582), Me._filePath))
        writer.WriteBlankLine()
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691296621), job.GetStartOffset(), job.GetStartOffset() \ 512))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691295899), job.GetEndOffset(), job.GetEndOffset() \ 512))
        writer.WriteHeading(String.Format(StringDecoder.Decode(1691295921), job.GetCopyLength(), job.GetCopyLength() \ 512, job.GetCopyLength().ToFormattedString))
        writer.WriteBlankLine()
        writer.WriteHeading(StringDecoder.Decode(1691295846))
        ' With a null or empty hash value, only the status line closes the report.
        If Not String.IsNullOrEmpty(job.GetHashValue()) Then
          writer.WriteHeading(String.Format(StringDecoder.Decode(1691296129), job.GetHashType().ToString))
          writer.WriteHeading(String.Format(StringDecoder.Decode(1691296168), job.GetHashValue()))
        End If
      End Using
    Catch ex As Exception
      Log.Error(ex, StringDecoder.Decode(1691295795))
    End Try

  End Sub

#End Region
End Class

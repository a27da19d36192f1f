Imports System.IO
Imports System.Text

#Region " ReportWriter "

Friend NotInheritable Class ReportWriter

    Inherits StreamWriter

#Region " Constructors "

    ''' <summary>
    ''' Public constructor. Opens an existing or creates a new file, and writes the header to a new or empty file.
    ''' </summary>
    ''' <param name="path"></param>
    Public Sub New(ByVal path As String)
        ' The base constructor opens the file first, and without append it truncates it. That
        ' leaves the file empty, so CreateHeader writes a fresh header.
        MyBase.New(path)
        CreateHeader(path)
    End Sub

    ''' <summary>
    ''' Public constructor. Opens an existing or creates a new file, and writes the header to a new or empty file.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="append"></param>
    Public Sub New(ByVal path As String, ByVal append As Boolean)
        MyBase.New(path, append)
        CreateHeader(path)
    End Sub

    ''' <summary>
    ''' Public constructor. Opens an existing or creates a new file, and writes the header to a new or empty file.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="append"></param>
    ''' <param name="encoding"></param>
    Public Sub New(ByVal path As String, ByVal append As Boolean, ByVal encoding As Encoding)
        MyBase.New(path, append, encoding)
        CreateHeader(path)
    End Sub


#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Writes a labelled entry line.
    ''' </summary>
    ''' <param name="kind"></param>
    ''' <param name="notice"></param>
    Public Sub WriteEntry(ByVal kind As LabelKind, ByVal notice As String)
        WriteLine(FormatEntry(kind, notice))
    End Sub

    ''' <summary>
    ''' Writes a heading line.
    ''' </summary>
    ''' <param name="notice"></param>
    Public Sub WriteHeading(ByVal notice As String)
        WriteLine(FormatHeading(notice))
    End Sub

    ''' <summary>
    ''' Writes an empty line with the default <see cref="IO.StreamWriter"/> member.
    ''' </summary>
    Public Sub WriteBlankLine()
        WriteLine()
    End Sub

    ''' <summary>
    ''' Writes a report block surrounded by empty lines and flushes the stream.
    ''' </summary>
    Public Sub WriteReport(ByVal value As String)
        ' Every occurrence of the decoded text is removed before the block is written.
        value = value.Replace(StringDecoder.Decode(1691303567), String.Empty)
        WriteLine(ReportResources.GetReportHeading())
        MyBase.WriteLine()
        MyBase.WriteLine(value)
        MyBase.WriteLine()
        ' Flushing puts the whole report on disk at once, while other writes stay buffered until a
        ' flush or close.
        MyBase.Flush()
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Checks if the defined path exists and has file size larger than 0.
    ''' Otherwise, it writes the header for the dump session.
    ''' </summary>
    Private Sub CreateHeader(ByVal path As String)
        Try
            ' The header is written only when the file on disk is empty. Appending to a non-empty
            ' log keeps its existing header.
            If IO.File.Exists(path) AndAlso New IO.FileInfo(path).Length > 0 Then Return
            WriteHeader()
        Catch
            ' Rethrowing keeps the original exception and stack for the caller.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes the title to the dump file header.
    ''' </summary>
    Private Sub WriteHeader()

        Dim input As String = ReportResources.GetCopyrightFormat()
        Dim now As DateTime = DateTime.Now
        ' The format receives the current year as {0} and the product name with version as {1}.
        Dim copyright As String = String.Format(input, now.Year, AppStrings.ProductNameWithFullVersion)

        WriteHeaderInputs(copyright)

    End Sub

    ''' <summary>
    ''' Writes the title, an underline and an empty line to the dump file.
    ''' </summary>
    Private Sub WriteHeaderInputs(ByVal value As String)
        MyBase.WriteLine(value)
        ' The underline is as long as the title. For example, a 20-character title gets 20 dashes.
        MyBase.WriteLine(New String("-"c, value.Count))
        MyBase.WriteLine()
    End Sub

#End Region

#Region " Shared Methods "

    ''' <summary>
    ''' Returns a timestamped line with the label of the entry kind.
    ''' </summary>
    ''' <param name="kind"></param>
    ''' <param name="operation"></param>
    Public Shared Function FormatEntry(ByVal kind As LabelKind, ByVal operation As String) As String
        Dim header As String = DumperHeader()
        Dim label As String = LabelMapper.GetLabel(kind)

        ' Two spaces follow the timestamp, and the label is padded to 9 columns. For example,
        ' "INFO" becomes "INFO" plus 5 spaces. A longer label is not cut and shifts the text.
        Return header.PadRight(header.Length + 2) + label.PadRight(9) + _
               operation
    End Function

    ''' <summary>
    ''' Returns a timestamped heading line.
    ''' </summary>
    ''' <param name="operation"></param>
    Public Shared Function FormatHeading(ByVal operation As String) As String
        Dim header As String = DumperHeader()
        ' The same two-space gap as in entries, so heading text starts where entry labels do.
        Return header.PadRight(header.Length + 2) + operation
    End Function

    ''' <summary>
    ''' Returns the timestamp prefix for the dump session.
    ''' </summary>
    ''' <returns></returns>
    Private Shared Function DumperHeader() As String
        Dim now As DateTime = DateTime.Now
        ' The timestamp uses local time.
        Return StringDecoder.Decode(1691303557) + now.ToString(StringDecoder.Decode(1691303581)) + StringDecoder.Decode(1691303605)
    End Function

#End Region

End Class

#End Region

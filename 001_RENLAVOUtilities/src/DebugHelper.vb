' Writes diagnostic output to disk: raw byte arrays and streams as files, hex dumps read through a
' BinaryReader, appended text lines and reflection-based property listings. It also builds
' timestamped log file names. DumpData, DumpStream and GetLogFullPath create their target folder
' first. GetLogFullPath checks its folder argument and joins it with a name from GetLogName.
Imports System.IO
Imports System.Text

Public Class DebugHelper
    Public Shared Sub DumpData(ByVal folderName As String, ByVal fileName As String, ByVal data As Byte())
        If Not Directory.Exists(folderName) Then
            Directory.CreateDirectory(folderName)
        End If

        Dim destFileName = Path.Combine(folderName, fileName)
        ' An existing file with the same name is replaced.
        File.WriteAllBytes(destFileName, data)
    End Sub

    Public Shared Sub DumpStream(ByVal folderName As String, ByVal fileName As String, ByVal st As Stream)
        If Not Directory.Exists(folderName) Then
            Directory.CreateDirectory(folderName)
        End If

        Dim destFileName = Path.Combine(folderName, fileName)
        ' Rewinding first means the whole stream is written whatever its current position, so the
        ' stream must support seeking.
        st.Seek(0, SeekOrigin.Begin)
        Using fs As New FileStream(destFileName, FileMode.Create, FileAccess.Write)
            st.CopyTo(fs)
        End Using
    End Sub

    ''' <summary>
    ''' Appends count + 4 bytes of BinaryReader, starting count bytes before offset, to outFile as hex text
    ''' </summary>
    Public Shared Sub DumpBytes(ByVal br As BinaryReader, ByVal offset As Long, ByVal count As Integer, ByVal outFile As String)
        ' Example: offset 100 and count 16 seek to 84 and read 20 bytes, positions 84 through 103.
        br.BaseStream.Seek(offset - count, SeekOrigin.Begin)
        ' BitConverter gives dash-separated hex pairs, which become space-separated. The requested
        ' offset is appended after a semicolon to tag the line. ReadBytes returns fewer bytes near
        ' the end of the stream.
        Dim s = BitConverter.ToString(br.ReadBytes(count + 4)).Replace("-"c, " "c) & "; " & offset
        Using sw As StreamWriter = File.AppendText(outFile)
            sw.WriteLine(s)
        End Using
    End Sub

    Public Shared Sub AppendText(ByVal text As String, ByVal filePath As String)
        Using sw As StreamWriter = File.AppendText(filePath)
            sw.WriteLine(text)
        End Using
    End Sub

    Public Shared Function PrintObject(ByVal obj As Object) As String
        If obj Is Nothing Then
            Return "<nothing>"
        Else
            Dim props = obj.GetType.GetProperties
            Dim builder As New StringBuilder()
            ' The first line shows the object's own ToString. Each public property then gets one
            ' "name = value" line.
            builder.AppendLine(String.Format("obj: {0}", obj))
            For Each prop In props
                builder.AppendLine(String.Format("{0} = {1}", prop.Name, prop.GetValue(obj, Nothing)))
            Next
            Return builder.ToString
        End If
    End Function

    Public Shared Function GetLogName(Optional ByVal prefix As String = "Debug") As String
        ' Uses local time to the second, so two calls within the same second give the same name.
        Return String.Format("{0}{1:yyyy_MM_dd_HH_mm_ss}.txt", prefix, DateTime.Now)
    End Function

    Public Shared Function GetErrorLogName() As String
        ' Only the date is in the name, so all errors from one day go to a single file.
        Return String.Format("Error{0:yyyy_MM_dd}.txt", DateTime.Now)
    End Function

    Public Shared Function GetLogFullPath(ByVal exportFolder As String, Optional ByVal prefix As String = "Debug") As String
        ' Nothing and empty strings are rejected, but a whitespace-only folder name passes this
        ' check.
        If String.IsNullOrEmpty(exportFolder) Then
            Throw New ArgumentException(String.Format("You must specify {0}", NameOf(exportFolder)), NameOf(exportFolder))
        End If

        If Not Directory.Exists(exportFolder) Then
            Directory.CreateDirectory(exportFolder)
        End If

        Dim logName = GetLogName(prefix)
        Return Path.Combine(exportFolder, logName)
    End Function

    ''' <summary>
    ''' Notes a property key that has no known name in the debug output.
    ''' </summary>
    Public Shared Sub ReportUnknownPropertyKey(ByVal formatId As Guid, ByVal propertyId As UInteger)
        ' The B format writes the GUID inside braces.
        Debug.WriteLine(String.Format("Unknown property key {0:B} {1}", formatId, propertyId))
    End Sub
End Class

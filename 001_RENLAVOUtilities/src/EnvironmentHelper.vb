' Shared helper functions report facts about the machine and the running program: special folder
' paths, registry values, the linker timestamp from an executable's PE header, network time over
' SNTP, internet reachability and administrator membership. The functions keep no shared state and
' can be called in any order; GetDebugAppInfo(Assembly) builds on GetBuildDate, and
' GetOperatingSystemInfo builds on GetArchitectureInfo. Several lookups swallow failures and
' return a fallback such as an empty string, a default date or the local clock, so callers should
' expect those values.
Imports Microsoft.Win32

''' <summary>
''' Provides a set of read-only properties to get some information about the computer environment.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class EnvironmentHelper
    Public Const Space As String = " "

    ''' <summary>
    ''' With every member Shared and the class NotInheritable, this private constructor keeps the
    ''' type from being instantiated.
    ''' </summary>
    Private Sub New()
        'prevent instantiation
    End Sub

    Public Shared Function ApplicationPath() As String
        ' Uses the assembly that contains this class, which can differ from the entry executable
        ' when this code ships in a library.
        Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Public Shared Function GetApplicationDataFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    End Function

    Public Shared Function GetArchitectureInfo() As String
        Dim osVersion As String = String.Empty
        Dim rk As Microsoft.Win32.RegistryKey
        rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
            "HARDWARE\DESCRIPTION\System\CentralProcessor\0",
            False)
        ' When the CPU 0 key is absent, osVersion stays empty, so the check below falls through to
        ' "amd64".
        If rk IsNot Nothing Then osVersion = rk.GetValue("ProcessorNameString").ToString
        rk?.Close()

        ' Any processor name without "Intel" is reported as "amd64".
        If osVersion.Contains("Intel") Then
            Return "x86"
        Else
            Return "amd64"
        End If
    End Function

    ''' <summary>
    ''' Follows the PE layout: the Int32 at offset 60 points to the PE header, and the linker
    ''' timestamp sits 8 bytes past it. Any failure returns New Date, which is DateTime.MinValue.
    ''' </summary>
    Public Shared Function GetBuildDate(executingAssembly As Reflection.Assembly) As System.DateTime
        Dim assemblyLocation As String = executingAssembly.Location
        Const PE_HEADER_OFFSET As Integer = 60
        Const LINKER_TIME_STAMP_OFFSET As Integer = 8
        Try
            ' FileShare.ReadWrite lets the file be opened even while other handles have it open
            ' for writing.
            Using stream As IO.BinaryReader = New IO.BinaryReader(New IO.FileStream(assemblyLocation, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
                stream.BaseStream.Seek(PE_HEADER_OFFSET, IO.SeekOrigin.Begin)
                Dim i_Offset As Integer = stream.ReadInt32()
                stream.BaseStream.Seek(i_Offset + LINKER_TIME_STAMP_OFFSET, IO.SeekOrigin.Begin)
                Dim secondsSince1970 As Integer = stream.ReadInt32()
                Return DateConverter.FromUnixSeconds(secondsSince1970)
            End Using
        Catch
            Return New Date
        End Try
    End Function

    Public Shared Function GetDebugAppInfo(buildDate As Date, Optional padding As Boolean = False) As String
        ' The "Framework" label shows the entry assembly's own major.minor version, and
        ' executingAssemblyVersion is always "unknown"; padding changes only the spacing after
        ' "Application:".
        Dim assemblyVersion As Version = Reflection.Assembly.GetEntryAssembly.GetName().Version
        Dim frameworkVersion As String = String.Format("Framework v{0}.{1}", assemblyVersion.Major, assemblyVersion.Minor)
        Dim executingAssemblyVersion As String = "unknown"
        If Not padding Then
            Return String.Format("Application:  {0}  {1}    Version: {2}    Build: {3}    Date: {4}", Application.ProductName, frameworkVersion, executingAssemblyVersion, Application.ProductVersion, buildDate.ToString("yyyy-MM-dd HH:mm:ss"))
        Else
            Return String.Format("Application:      {0}      {1}    Version: {2}    Build: {3}    Date: {4}", Application.ProductName, frameworkVersion, executingAssemblyVersion, Application.ProductVersion, buildDate.ToString("yyyy-MM-dd HH:mm:ss"))
        End If
    End Function

    Public Shared Function GetDebugAppInfo(ByVal executingAssembly As Reflection.Assembly) As String

        ' Unlike the overload above, the date here comes from the assembly's own PE header, and
        ' the version from that assembly rather than the entry assembly.
        Dim buildDate As Date = GetBuildDate(executingAssembly)
        Dim version As Version = executingAssembly.GetName.Version
        Dim template As String = ("Application: " & ControlChars.Tab & "{0}        Framework v{1}.{2}        Build: {3}        TimeStamp: {4}")

        Return String.Format(template, Application.ProductName, version.Major, version.Minor, Application.ProductVersion, buildDate.ToString("yyyy-MM-dd HH:mm:ss"))

    End Function

    Public Shared Function GetDesktopFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
    End Function

    ''' <summary>
    ''' Get The Current User's Documents Folder life was so much easier with Windows XP
    ''' </summary>
    Public Shared Function GetDoucmentsFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    End Function

    Public Shared Function GetLinkerTimestampUtc(filePath As String) As DateTime
        ' Only the first 2048 bytes are read, so the PE header plus its 12-byte timestamp must
        ' fall inside them. For example, a pointer of 128 reads the timestamp from bytes 136 to
        ' 139.
        Dim b As Byte() = New Byte(2047) {}
        Using s As IO.Stream = New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            s.Read(b, 0, b.Length)
        End Using

        Dim peOffset As Integer = System.BitConverter.ToInt32(b, 60)
        Dim secondsSince1970 As Integer = System.BitConverter.ToInt32(b, peOffset + 8)
        ' Unlike GetBuildDate, this adds the seconds directly to the Unix epoch and returns a UTC
        ' DateTime.
        Dim dt As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        dt = dt.AddSeconds(secondsSince1970)
        Return dt
    End Function

    Public Shared Function GetLocalApplicationDataFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
    End Function

    Public Shared Function GetNetworkTime() As DateTime
        Dim ntpData(47) As Byte
        Dim fraction As UInt32
        Dim dt As DateTime
        dt = DateTime.UtcNow
        ' 0x1B is the standard SNTP client request byte: no leap indicator, version 3, mode 3
        ' (client). The rest of the 48-byte packet stays zero.
        ntpData(0) = &H1B
        Try
            Dim addresses() As System.Net.IPAddress = Net.Dns.GetHostEntry("time-a.nist.gov").AddressList
            Dim ipEndPoint As System.Net.IPEndPoint = New Net.IPEndPoint(addresses(0), 123)
            Dim socket As Net.Sockets.Socket = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp)
            Using socket
                socket.Connect(ipEndPoint)
                ' Without a timeout, Receive would block indefinitely when no reply arrives; after
                ' 3000 ms it throws and the Catch below handles it.
                socket.ReceiveTimeout = 3000
                socket.Send(ntpData)
                socket.Receive(ntpData)
                socket.Close()
            End Using
            ' Bytes 40 to 47 hold the server's transmit timestamp: whole seconds since 1900, then
            ' a fraction in units of 1/2^32 second. Both arrive big-endian, so they are swapped
            ' before use.
            Dim seconds As UInt32 = System.BitConverter.ToUInt32(ntpData, 40)
            fraction = System.BitConverter.ToUInt32(ntpData, 44)
            seconds = BitConverter.SwapEndian(seconds)
            fraction = BitConverter.SwapEndian(fraction)
            ' The fraction is scaled to milliseconds. For example, 0x80000000 gives 2147483648 *
            ' 1000 / 4294967296 = 500 ms, which is added to seconds * 1000.
            Dim milliseconds As Double = (CType(seconds, Long) * 1000 + ((CType(fraction, Long) * 1000) / &H100000000L))
            dt = New Date(1900, 1, 1, 0, 0, 0, System.DateTimeKind.Utc).AddMilliseconds(Fix(milliseconds))
        Catch
            ' A DNS, socket or timeout failure falls back to the local clock in UTC.
            Return Date.UtcNow
        End Try
        Return dt.ToUniversalTime
    End Function

    Public Shared Function GetOperatingSystemInfo() As String
        ' Produces one semicolon-separated line: OS name, architecture guess, UI culture, default
        ' encoding name and its code page.
        Return String.Join(";",
                           My.Computer.Info.OSFullName.Trim,
                           GetArchitectureInfo,
                           My.Computer.Info.InstalledUICulture,
                           System.Text.Encoding.Default.EncodingName.ToString,
                           System.Text.Encoding.Default.CodePage
        )
    End Function

    Public Shared Function GetRegisteredOrganization() As String
        Dim regOrg As String = String.Empty

        Try
            Dim view As RegistryView
            ' Registry64 on 64-bit Windows and Registry32 otherwise, so a 32-bit process on 64-bit
            ' Windows reads the native key rather than the redirected one.
            view = If(Environment.Is64BitOperatingSystem, RegistryView.Registry64, RegistryView.Registry32)
            ' OpenSubKey returns Nothing for a missing key; a VB Using block accepts Nothing, and
            ' the branch below maps that case to an empty string.
            Dim registryKey As RegistryKey =
                    RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view).OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            ' properties like Computer Name, Domain, Registered Owner, Registered Organization, Version
            ' are in this hKey
            Using registryKey
                If registryKey IsNot Nothing Then
                    Dim propValue As Object = registryKey.GetValue("RegisteredOrganization")
                    regOrg = If(propValue IsNot Nothing, propValue.ToString, String.Empty)
                Else
                    regOrg = String.Empty
                End If
            End Using
        Catch
            ' Failures such as missing registry permission also yield an empty string.
            Return String.Empty
        End Try

        Return regOrg
    End Function

    Public Shared Function GetTemporaryFolder() As String
        ' GetTempPath ends with a directory separator, which is trimmed here, so "C:\Temp\"
        ' becomes "C:\Temp".
        Return IO.Path.GetTempPath.Substring(0, IO.Path.GetTempPath.Length - 1)
    End Function

    Public Shared Function GetTimeZoneInfo() As String
        Return TimeZoneInfo.Local.DisplayName & " ( " & TimeZoneInfo.Local.Id & " )"
    End Function

    ''' <summary>
    ''' Determines if the computer is connected to the internet by forcing a small download and using
    ''' the success of that as the indicator.
    ''' </summary>
    ''' <returns>
    ''' A Boolean value indicated if we are or are not connected to the internet.
    ''' </returns>
    Public Shared Function IsConnectedToInternet() As Boolean
        Dim returnValue As Boolean
        Try
            Dim client As New Net.WebClient
            ' Only a successful open of the response stream counts as connected; any exception,
            ' including a DNS or HTTP error, returns False.
            Using client.OpenRead("http://www.microsoft.com")
                returnValue = True ' it worked
            End Using
        Catch ex As Exception
            Return False

        End Try
        Return returnValue
    End Function

    Public Shared Function IsVMWare() As Boolean
        ' Collects the "Service" value from two device keys and the first two Disk enumeration
        ' entries. StringBuilder.Append adds nothing for a Nothing value, so missing values simply
        ' drop out.
        Dim ret_val As New Text.StringBuilder
        Dim rk As Microsoft.Win32.RegistryKey
        'Hard disk drive
        rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
            "SYSTEM\ControlSet001\Enum\IDE\DiskVMware_Virtual_IDE_Hard_Drive___00000001\4&1e2aecf4&0&0.0.0",
            False)
        If rk IsNot Nothing Then ret_val.Append(rk.GetValue("Service"))
        rk?.Close()

        'CD Drive
        rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
            "SYSTEM\ControlSet001\Enum\IDE\CdRomNECVMWare_IDE_CD___\1&17029d86&1&0.0.0",
            False)
        If rk IsNot Nothing Then ret_val.Append(rk.GetValue("Service"))
        rk?.Close()

        'System
        rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\Disk\Enum", False)
        If rk IsNot Nothing Then ret_val.Append(rk.GetValue("0"))
        rk?.Close()
        ' Reopens the same Disk\Enum key to read entry "1" after entry "0".
        rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\Disk\Enum", False)
        If rk IsNot Nothing Then ret_val.Append(rk.GetValue("1"))
        rk?.Close()
        ' The match is case-sensitive, so only the exact spelling "VMware" in any collected value
        ' returns True.
        Return ret_val.ToString.Contains("VMware")
    End Function

    Public Shared Function IsUserAdmin() As Boolean
        Dim win_id As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent
        ' Checks the current process token, so under UAC a non-elevated process usually returns
        ' False even for an administrator account.
        Return (New System.Security.Principal.WindowsPrincipal(win_id)).IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
    End Function

#Region "Static Properties"

    Public Shared ReadOnly Property NewLine As String
        Get
            Return Environment.NewLine
        End Get
    End Property

#End Region

End Class

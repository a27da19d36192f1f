Namespace OLE
''' <summary>
''' Colour of a directory entry in the red-black tree of its storage ([MS-CFB] 2.6.1).
''' </summary>
Public Enum DEColor As Byte
    Red = 0
    Black = 1
End Enum

''' <summary>
''' Object type of a directory entry ([MS-CFB] 2.6.1).
''' </summary>
Public Enum STGType As Byte
    Invalid = 0
    Storage = 1
    Stream = 2
    Root = 5
End Enum

''' <summary>
''' The allocation table a sector chain is followed through.
''' </summary>
Public Enum SectorChainKind
    ''' <summary>The file allocation table (regular sectors).</summary>
    FAT
    ''' <summary>The mini FAT (short sectors inside the mini stream).</summary>
    MINI
    ''' <summary>The FAT sectors, as listed by the header and the DIFAT.</summary>
    MASTERFAT
    ''' <summary>The DIFAT sectors.</summary>
    DIFAT
End Enum

''' <summary>
''' Raised when a compound file cannot be opened or read.
''' </summary>
Public Class CFException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

''' <summary>
''' Raised when the structures of a compound file contradict each other or the format.
''' </summary>
Public Class CFCorruptedFileException
    Inherits CFException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

''' <summary>
''' Raised when a property set stream does not follow [MS-OLEPS].
''' </summary>
Public Class InvalidPropertySetExeception
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

''' <summary>
''' A VT_CF property value: the clipboard format tag and its data ([MS-OLEPS] 2.11).
''' </summary>
Public Class ClipboardData
    Public Property Format As UInteger
    Public Property Data As Byte()
End Class

''' <summary>
''' Win32 long path ("\\?\") prefixes.
''' </summary>
Friend NotInheritable Class PathHelper
    Private Const LongPathPrefix As String = "\\?\"

    Public Shared Function HasLongPathPrefix(ByVal path As String) As Boolean
        Return path.StartsWith(LongPathPrefix, StringComparison.Ordinal)
    End Function

    ''' <summary>Adds the prefix; a UNC path \\server\share becomes \\?\UNC\server\share.</summary>
    Public Shared Function AddLongPathPrefix(ByVal path As String) As String
        If path.StartsWith("\\", StringComparison.Ordinal) Then Return LongPathPrefix & "UNC\" & path.Substring(2)
        Return LongPathPrefix & path
    End Function
End Class
End Namespace

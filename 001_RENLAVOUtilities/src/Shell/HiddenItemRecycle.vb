' Decodes a recycle block held by a HiddenItemId. For version 3, TryRead hands the reader to
' ReadConsoleIDList, which takes two dates and two offsets and then reads a long name and a
' resource name at those offsets; other versions keep the raw block in Data. Offsets are positions
' in the block, since Data starts at its size field.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
Public Class HiddenItemRecycle : Inherits HiddenItem

  Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
    MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
  End Sub

  Private _data As Byte()
  Private _dateCreated As DateTime
  Private _dateAccessed As DateTime
  Private _resource As String
  Private _longName As String

  Public Property DateCreated As DateTime
    Get
      Return _dateCreated
    End Get
    Set(value As DateTime)
      _dateCreated = value
    End Set
  End Property

  Public Property DateAccessed As DateTime
    Get
      Return _dateAccessed
    End Get
    Set(value As DateTime)
      _dateAccessed = value
    End Set
  End Property

  Public Property Resource As String
    Get
      Return _resource
    End Get
    Set(value As String)
      _resource = value
    End Set
  End Property

  Public Property LongName As String
    Get
      Return _longName
    End Get
    Set(value As String)
      _longName = value
    End Set
  End Property

  <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
  Public ReadOnly Property Data As Byte()
    Get
      Return _data
    End Get
  End Property

  ''' <summary>
  ''' No Catch is present, so an exception from reading reaches the caller instead of becoming
  ''' False.
  ''' </summary>
  Public Overrides Function TryRead() As Boolean
    Dim reader As BinaryReader = New BinaryReader(_hiddenItemId.Data.ToMemoryStream())

    Using reader

      reader.Skip(HeaderSize)

      Select Case _version
        Case &H3
          If ReadConsoleIDList(reader) = False Then Return False

        Case Else
          _data = _hiddenItemId.Data
      End Select
    End Using

    Return True

  End Function

  Private Function ReadConsoleIDList(reader As BinaryReader) As Boolean
    ' A True result from Requires on the 22-byte minimum keeps the raw block in Data and fails the
    ' read.
    If DataFormat.Requires(
      reader.BaseStream.Length >= 22,
      $"This format requires a minimum of {22US} bytes, the size is {reader.BaseStream.Length}.",
      "ReadConsoleIDList",
      "HiddenItemRecycle.vb") Then

      _data = _hiddenItemId.Data

      Return False
    End If

    _dateCreated = DateConverter.FromWinDos(reader.ReadUInt32())
    _dateAccessed = DateConverter.FromWinDos(reader.ReadUInt32())

    ' Each offset is 16 bits wide; 0, or a value at or past the stream length, skips that string.
    Dim longNameOffset As UInteger = reader.ReadUInt16()
    Dim resourceOffset As UInteger = reader.ReadUInt16()

    Dim pos As Long

    pos = reader.BaseStream.Position

    ' Both offsets being under the length sets this flag even when they are 0; with both 0, the
    ' stream stays just after the offset fields and the Unicode read below starts there.
    Dim hasLongName As Boolean = (longNameOffset < reader.BaseStream.Length AndAlso resourceOffset < reader.BaseStream.Length)

    If longNameOffset > 0 AndAlso longNameOffset < reader.BaseStream.Length Then
      reader.BaseStream.Position = longNameOffset
      _longName = reader.ReadNullTerminatedUnicodeString()
    End If

    ' Resource name
    If resourceOffset > 0 AndAlso resourceOffset < reader.BaseStream.Length Then
      reader.BaseStream.Position = resourceOffset
      _resource = reader.ReadNullTerminatedAnsiString(_encoding)
    End If

    ' Try to read a Unicode resource name.
    ' Disable reading for non logical offsets.
    If hasLongName AndAlso reader.BytesLeft() > 2 Then
      ' This replaces any ANSI resource name read above, starting wherever the previous read
      ' stopped.
      _resource = reader.ReadNullTerminatedUnicodeString()
    End If

    Return True
  End Function

End Class
End Namespace

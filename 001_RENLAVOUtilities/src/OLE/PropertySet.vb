Imports System.Globalization
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports RENLAVO.Utilities.Serialization.PropertyStore
Imports RENLAVO.Utilities.Shell

Namespace OLE
''' <summary>
''' Represents a collection of properties.
''' </summary>
Public Class PropertySet
    Implements IBinaryReadable

    ''' <summary>
    ''' Absolute byte position of the section from the start of the stream; each property offset is
    ''' added to it.
    ''' </summary>
    Private ReadOnly m_Offset As Integer
    Private ReadOnly m_Properties As New SortedDictionary(Of Integer, PropertyValue)
    ''' <summary>
    ''' These system and culture defaults stay in effect unless the section holds PID_CODEPAGE or
    ''' PID_LOCALE.
    ''' </summary>
    Private m_codePage As Integer = System.Text.Encoding.Default.CodePage 'Use whatever the system uses if none provided.
    Private m_fmtid As Guid = Guid.Empty
    Private m_lcid As Integer = CultureInfo.CurrentCulture.LCID
    Private m_length As Integer

    ''' <summary>
    ''' Creates a new instance of a property set section.
    ''' </summary>
    ''' <param name="fmtId">The FMTID field. Each FMTID represents some property set defined by a standards body.</param>
    ''' <param name="offset">How many bytes from the beginning of the stream the section comes.</param>
    Public Sub New(fmtId As Guid, offset As Integer)
        m_fmtid = fmtId
        m_Offset = offset
    End Sub

    ''' <summary>
    ''' Gets the code page.
    ''' </summary>
    Public ReadOnly Property CodePage As Integer
        Get
            Return m_codePage
        End Get
    End Property

    ''' <summary>
    ''' Gets the name of the property set or an empty string.
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            Return GuidMap.GetDisplayName(FMTID)
        End Get
    End Property

    ''' <summary>
    ''' Gets the format ID.
    ''' </summary>
    Public ReadOnly Property FMTID As Guid
        Get
            Return m_fmtid
        End Get
    End Property

    ''' <summary>
    ''' Gets the locale ID.
    ''' </summary>
    Public ReadOnly Property LCID As Integer
        Get
            Return m_lcid
        End Get
    End Property

    ''' <summary>
    ''' Gets the length in bytes of the section.
    ''' </summary>
    Public ReadOnly Property Length As Integer
        Get
            Return m_length
        End Get
    End Property

    ''' <summary>
    ''' Gets the offset into the stream the section is. This field is not defined by the spec but an implementation detail.
    ''' </summary>
    Public ReadOnly Property Offset As Integer
        Get
            Return m_Offset
        End Get
    End Property

    ''' <summary>
    ''' Gets The properties within the section.
    ''' </summary>
    Public ReadOnly Property Properties As SortedDictionary(Of Integer, PropertyValue)
        Get
            Return m_Properties
        End Get
    End Property

    ''' <summary>
    ''' Reads a section from a stream. The stream must be positioned at the correct offset.
    ''' </summary>
    Public Sub ReadFrom(ByVal reader As BinaryReader) Implements IBinaryReadable.ReadFrom
        If reader Is Nothing Then Throw New ArgumentException(My.Resources.Expected_value_for_argument_)
        ' ReadSection seeks to the section offset itself, so the reader's current position does
        ' not matter.
        ReadSection(reader)
    End Sub

    ''' <summary>
    ''' Returns a string that represents the key bits of information of the property set.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim formatText As String = My.Resources.PropertySet_ToString
        Return String.Format(formatText, FMTID.ToString, m_Properties.Count)
    End Function

    ''' <summary>
    ''' Reads a single property.
    ''' </summary>
    Private Sub ReadProperty(ByVal reader As BinaryReader, ByVal entry As PropertyEntry)
        'Read the property.
        reader.BaseStream.Seek(m_Offset + entry.Offset, SeekOrigin.Begin)
        ' Each property is reached by seeking from the stream start, so padding left unread after
        ' an earlier value cannot shift it.
        Dim pv As New PropertyValue
        pv.Type = CType(reader.ReadInt32(), PropVariantType)
        Select Case pv.Type
            Case PropVariantType.VT_EMPTY
                pv.Data = Nothing

            Case PropVariantType.VT_NULL
                pv.Data = Nothing

            Case PropVariantType.VT_I2
                pv.Data = reader.ReadInt16()

            Case PropVariantType.VT_I4
                pv.Data = reader.ReadInt32()

            Case PropVariantType.VT_R4
                pv.Data = reader.ReadSingle()

            Case PropVariantType.VT_R8
                pv.Data = reader.ReadDouble()

            Case PropVariantType.VT_CY ' 8 byte signed int, in ten-thousandths
                pv.Data = Decimal.FromOACurrency(reader.ReadInt64())

            Case PropVariantType.VT_DATE
                Dim value = reader.ReadDouble()
                pv.Data = DateTime.FromOADate(value)

            Case PropVariantType.VT_BSTR

                ' The BSTR length is in bytes; the bytes after it up to the aligned size are
                ' skipped.
                Dim length = ReadCount(reader, 1)
                If length = 0 Then
                    pv.Data = String.Empty
                    Exit Select
                End If

                Dim nBytes = TypedPropertyValue.Get4ByteAlignedValue(length)
                Dim vector = reader.ReadBytes(length)
                reader.Skip(nBytes - length)
                pv.Data = Text.Encoding.GetEncoding(CodePage).GetString(vector).TrimEnd(Convert.ToChar(0))

            Case PropVariantType.VT_ERROR
                pv.Data = reader.ReadUInt32()

            Case PropVariantType.VT_BOOL
                ' VT_BOOL takes 2 bytes plus 2 padding bytes; only -1 (0xFFFF) is True, and any
                ' other value, including 1, reads as False.
                Dim value = reader.ReadInt16()
                reader.ReadInt16()
                pv.Data = (value = -1)

            Case PropVariantType.VT_VARIANT
                Dim innerType As PropVariantType = CType(reader.ReadInt32(), PropVariantType)
                ' Inner types that ReadVariant does not handle leave Data as Nothing inside the
                ' wrapper.
                pv.Data = New PropertyValue With {.Type = innerType, .Data = ReadVariant(reader, innerType)}

            Case PropVariantType.VT_UNKNOWN
                reader.ReadUInt32()
                pv.Data = Nothing

            Case PropVariantType.VT_DECIMAL
                ' Stored as reserved, scale and sign, then Hi32 and Lo64; the first four bytes without
                ' the reserved word are the .NET flags.
                Dim flags As Integer = reader.ReadInt32() And &HFFFF0000
                Dim hi As Integer = reader.ReadInt32()
                pv.Data = New Decimal({reader.ReadInt32(), reader.ReadInt32(), hi, flags})

            Case PropVariantType.VT_I1
                pv.Data = reader.ReadSByte()

            Case PropVariantType.VT_UI1
                pv.Data = reader.ReadByte()

            Case PropVariantType.VT_UI2
                pv.Data = reader.ReadUInt16()

            Case PropVariantType.VT_UI4
                pv.Data = reader.ReadUInt32()

            Case PropVariantType.VT_I8

                pv.Data = reader.ReadInt64()

            Case PropVariantType.VT_UI8
                pv.Data = reader.ReadUInt64()

            Case PropVariantType.VT_INT
                pv.Data = reader.ReadInt32()

            Case PropVariantType.VT_UINT
                pv.Data = reader.ReadUInt32()


            Case PropVariantType.VT_LPSTR

                Dim length = ReadCount(reader, 1)
                Dim bytes = reader.ReadBytes(length)
                ' Decoded with the code page known so far; properties are read in entry order, so
                ' a string stored before PID_CODEPAGE uses the default.
                pv.Data = Text.Encoding.GetEncoding(CodePage).GetString(bytes).TrimEnd(Convert.ToChar(0))

                Dim pos = TypedPropertyValue.Get4ByteAlignedValue(length)
                reader.Skip(pos - length)

            Case PropVariantType.VT_LPWSTR

                ' The count is in characters, so 5 characters are read as 10 bytes.
                Dim length = ReadCount(reader, 2)
                pv.Data = reader.ReadUnicodeString(length * 2).TrimEnd(Convert.ToChar(0))

            Case PropVariantType.VT_FILETIME
                Dim ft = reader.ReadInt64()
                pv.Data = DateConverter.FromFiletime(ft)


            Case PropVariantType.VT_BLOB, PropVariantType.VT_BLOB_OBJECT

                Dim length = ReadCount(reader, 1)
                Dim data = reader.ReadBytes(length)
                Dim pos = TypedPropertyValue.Get4ByteAlignedValue(length)
                reader.Skip(pos - length)
                pv.Data = data

            Case PropVariantType.VT_STREAM
                pv.Data = ReadStream(reader)

            Case PropVariantType.VT_STORAGE
                pv.Data = ReadStream(reader)

            Case PropVariantType.VT_STREAMED_OBJECT
                pv.Data = ReadStream(reader)

            Case PropVariantType.VT_STORED_OBJECT
                pv.Data = ReadStream(reader)

            Case PropVariantType.VT_CF
                pv.Data = ReadClipboardData(reader)

            Case PropVariantType.VT_CLSID
                pv.Data = New Guid(reader.ReadBytes(16))

            ' Each item needs at least its 4-byte type, which ReadCount checks; a count of 0 gives
            ' an empty array because Dim x(-1) has no elements.
            Case PropVariantType.VtVecHeadingPair
                Dim vecLength = ReadCount(reader, 4)
                Dim vecHeadingPairs(vecLength - 1) As Object
                For i = 0 To vecLength - 1
                    Dim itemType As PropVariantType = CType(reader.ReadInt32(), PropVariantType)
                    ' Item types other than VT_I4 and VT_LPSTR leave their slot as Nothing.
                    Select Case itemType
                        Case PropVariantType.VT_I4
                            Dim vecValue As Integer = reader.ReadInt32()
                            vecHeadingPairs(i) = vecValue
                        Case PropVariantType.VT_LPSTR
                            Dim cElements As Integer = ReadCount(reader, 1)
                            Dim rgb As String = reader.ReadAnsiString(cElements, CodePage)
                            vecHeadingPairs(i) = rgb
                    End Select
                Next
                pv.Data = vecHeadingPairs

            Case PropVariantType.VtVecUnalignedLpstr
                ' No alignment skip is made between items; each string is trimmed of trailing
                ' nulls.
                Dim vecLength = ReadCount(reader, 4)
                Dim vecLpstr(vecLength - 1) As String
                For i = 0 To vecLength - 1
                    Dim cElements As Integer = ReadCount(reader, 1) 'cElements
                    Dim cRgb As String = reader.ReadAnsiString(cElements, CodePage)
                    vecLpstr(i) = cRgb.TrimEnd(Convert.ToChar(0))
                Next
                pv.Data = vecLpstr
        End Select

        Select Case entry.Id
            ' Code page and locale change the section settings and are kept out of Properties.
            Case 1 'PID_CODEPAGE
                ' Data of Nothing, for example a VT_EMPTY code page, converts to 0. The VT_I2 value is
                ' unsigned, so 65001 read as -535 is taken back to 65001.
                m_codePage = CType(pv.Data, Integer) And &HFFFF
            ' &H80000000 is the Integer -2147483648, matching the signed ID read from the stream.
            Case &H80000000 'PID_LOCALE
                m_lcid = CType(pv.Data, Integer)
            Case Else
                ' Add throws ArgumentException if the section repeats a property ID.
                m_Properties.Add(entry.Id, pv)
        End Select
    End Sub

    ''' <summary>
    ''' Reads the entire section.
    ''' </summary>
    Private Sub ReadSection(ByVal reader As BinaryReader)
        'Seek to the start of the section
        reader.BaseStream.Seek(m_Offset, SeekOrigin.Begin)
        'read the property entries.
        Dim entries = New List(Of PropertyEntry)
        ' The stored section length is kept but does not bound the reads below.
        m_length = reader.ReadInt32()
        ' Each entry is an ID plus an offset, 8 bytes, so a count of 10 needs 80 remaining bytes.
        Dim numProperties = ReadCount(reader, 8)
        For i = 0 To numProperties - 1
            Dim entry As New PropertyEntry
            entry.Id = reader.ReadInt32()
            entry.Offset = reader.ReadInt32()
            entries.Add(entry)
        Next
        'Read the properties.
        For Each entry In entries
            ' All entries are collected before any value is read because reading a value moves the
            ' stream away from the entry table.
            ReadProperty(reader, entry)
        Next
    End Sub

    ''' <summary>
    ''' Parses a byte stream.
    ''' </summary>
    Private Function ReadClipboardData(ByVal reader As BinaryReader) As Object

        'https://docs.microsoft.com/en-us/previous-versions/windows/embedded/aa926567(v=msdn.10)
        'Standard Clipboard formats are:
        '============================
        'Value     Description
        '============================
        'CF_TEXT Header is DWORD 1 (specifying defined clipboard formats), Data is ASCII Text
        'CF_DIB Header is DWORD 8 (specifying DIB as being in the buffer), Data is DIB 
        'CF_WAVE Header is DWORD 12 (specifying wave as being in the buffer), Data is Wave Audio 
        'CF_UNICODETEXT Header is DWORD 13 (specifying unicode text as being in the buffer), Data is Unicode Text 
        'CF_ENHMETAFILE Header is DWORD 14 (specifying enhanced metafile as being in the buffer), Data is Enhanced Metafile 
        'CF_HDROP Header is DWORD 15 (specifying an HDROP / Drag-n-drop / filenames as being in the clipboard), Data is file list 
        'CF_LOCALE Header is DWORD 16 (specifying locale information is on the clipboard), Data is Locale Identifier

        Dim cbSize As Integer = ReadCount(reader, 1) 'Includes the size of the format field.
        ' cbSize counts this 4-byte format field, so a cbSize of 20 leaves 16 data bytes.
        Dim ulClipFmt As UInt32 = reader.ReadUInt32() 'This field can have several special formats that can affect the interpretation of the rgbData.
        'Length of rgbData is cbSize - 4 because field cbSize counts the size of ulClipFmt.

        Dim dataSize As Integer = cbSize - 4
        ' A cbSize below 4 makes dataSize negative, and ReadBytes then throws
        ' ArgumentOutOfRangeException.
        Dim data() As Byte = reader.ReadBytes(dataSize)
        ' Alignment is taken on cbSize, which already includes the format field, so format and
        ' data are padded together.
        Dim en4ByteAlignedPosition = TypedPropertyValue.Get4ByteAlignedValue(cbSize)
        reader.Skip(en4ByteAlignedPosition - cbSize)

        Return New ClipboardData With {.Format = ulClipFmt, .Data = data}
    End Function

    ''' <summary>
    ''' Reads a stream
    ''' </summary>
    Private Function ReadStream(ByVal reader As BinaryReader) As Object
        Dim vtStream As New VtStream
        ' A stream value that TryRead cannot parse is stored as Nothing instead of failing the
        ' section.
        If vtStream.TryRead(reader) Then Return vtStream
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a variant from a stream. The current position in the stream is assumed to be after the variant type flag
    ''' which has been read already.
    ''' </summary>
    Private Function ReadVariant(ByVal reader As BinaryReader, ty As PropVariantType) As Object
        ' Only the types below are decoded; any other returns Nothing without consuming its bytes.
        Select Case ty
            Case PropVariantType.VT_EMPTY
                Return Nothing
            Case PropVariantType.VT_NULL
                Return Nothing
            Case PropVariantType.VT_I2
                Return reader.ReadInt16()
            Case PropVariantType.VT_I4
                Return reader.ReadInt32()
            Case PropVariantType.VT_R4
                Return reader.ReadSingle()
            Case PropVariantType.VT_R8
                Return reader.ReadDouble()
            Case PropVariantType.VT_BOOL
                Dim value = reader.ReadInt16()
                reader.ReadInt16()
                Return value = -1
            Case PropVariantType.VT_UI4
                Return reader.ReadUInt32()
            Case PropVariantType.VT_I8
                Return reader.ReadInt64()
            Case PropVariantType.VT_UI8
                Return reader.ReadUInt64()
            Case PropVariantType.VT_INT
                Return reader.ReadInt32()
            Case PropVariantType.VT_LPWSTR
                ' ReadCount checks 2 bytes per character before the conversion, so 5 characters
                ' become 10 bytes.
                Dim length = ReadCount(reader, 2) * 2 'Character count to byte count.
                Dim n4ByteAlignedPosition = TypedPropertyValue.Get4ByteAlignedValue(length)
                Dim data = reader.ReadBytes(length)
                reader.Skip(n4ByteAlignedPosition - length)
                Return System.Text.Encoding.Unicode.GetString(data).TrimEnd(Convert.ToChar(0))
            Case Else
                'Not needed so far. Added when needed. Result might differ between standard and Microsoft impl.
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Reads a count and makes sure the remaining stream can hold that many elements of the given size.
    ''' </summary>
    Private Shared Function ReadCount(ByVal reader As BinaryReader, ByVal elementSize As Integer) As Integer
        ' Every count from the file goes through here, so a corrupt value throws before any large
        ' allocation or read past the end.
        Dim count = reader.ReadInt32()
        Dim remaining = reader.BaseStream.Length - reader.BaseStream.Position
        ' CLng keeps the product from overflowing: 300,000,000 elements of 8 bytes is 2.4 billion,
        ' beyond Int32. Negative counts also throw EndOfStreamException.
        If count < 0 OrElse CLng(count) * elementSize > remaining Then Throw New EndOfStreamException()
        Return count
    End Function
End Class

''' <summary>
''' The PropertySetStream format [https://msdn.microsoft.com/en-us/library/dd942421.aspx] is an array of bytes
'''     identical to a file stream.
''' </summary>
Public Class PropertySetStore
    Implements IBinaryReadable

    Private m_clsid As Guid = Guid.Empty
    Private m_formatVersionHi As Byte
    Private m_formatVersionLow As Byte
    Private ReadOnly m_propertySets As New List(Of PropertySet)
    Private m_systemIdentifier As Short
    Private m_version As Short

    ''' <summary>
    ''' Gets The class identifier assigned by the implementing system software when writing the property set stream.
    ''' </summary>
    Public ReadOnly Property CLSID As Guid
        Get
            Return m_clsid
        End Get
    End Property

    ''' <summary>
    ''' Gets the major version of the file format.
    ''' </summary>
    Public ReadOnly Property MajorVersion As Byte
        Get
            Return m_formatVersionHi
        End Get
    End Property

    ''' <summary>
    ''' Gets the minor version of the file format.
    ''' </summary>
    Public ReadOnly Property MinorVersion As Byte
        Get
            Return m_formatVersionLow
        End Get
    End Property

    ''' <summary>
    ''' Gets the PropertySet in the stream.
    ''' </summary>
    Public ReadOnly Property PropertySets As List(Of PropertySet)
        Get
            Return m_propertySets
        End Get
    End Property

    ''' <summary>
    ''' Gets The system that created the PropertySetStream.
    ''' </summary>
    ''' <remarks>System Identifier Values (based on the Lower 16 bits of
    ''' DWORD GetVersionEx()):
    '''  Value    Operating System
    ''' 0000H    Win16
    ''' 0001H    MacOS
    ''' 0002H    Win32
    ''' 
    ''' </remarks>
    Public ReadOnly Property SystemIdentifier As Short
        Get
            Return m_systemIdentifier
        End Get
    End Property

    ''' <summary>
    ''' Gets the PropertySetStream version number.
    ''' </summary>
    Public ReadOnly Property Version As Short
        Get
            Return m_version
        End Get
    End Property

    ''' <summary>
    ''' Reads a PropertySet from a buffer.
    ''' </summary>
    Public Sub ReadFrom(buffer As Byte())
        ' Null and empty buffers both throw ArgumentNullException.
        If buffer.IsNullOrEmpty Then Throw New ArgumentNullException(My.Resources.Expected_value_for_argument_)

        Using reader As New BinaryReader(buffer.ToMemoryStream())
            ' Load the entire buffer into a stream and wrap a reader around it.
            ' Call the reader overload.
            Me.ReadFrom(reader)
        End Using
    End Sub

    ''' <summary>
    ''' Reads a PropertySet from a stream.
    ''' </summary>
    Public Sub ReadFrom(reader As BinaryReader) Implements IBinaryReadable.ReadFrom
        If reader Is Nothing Then Throw New ArgumentNullException(My.Resources.Expected_value_for_argument_)
        ' The header always starts at byte 0 and section offsets are absolute, so the reader is
        ' rewound from any position.
        reader.BaseStream.Seek(0, SeekOrigin.Begin)
        ReadStream(reader)
    End Sub

    ''' <summary>
    ''' Reads a PropertySet from a stream.
    ''' </summary>
    Public Sub ReadFrom(stream As Stream)
        'Wrapper method for ease of access.
        If stream Is Nothing Then Throw New ArgumentNullException(My.Resources.Expected_value_for_argument_)
        stream.Seek(0, SeekOrigin.Begin)
        ' Disposing the BinaryReader also closes the stream passed in, so callers cannot reuse it
        ' after this call.
        Using reader As New BinaryReader(stream)
            'Call the reader overload.
            Me.ReadFrom(reader)
        End Using

        ' No overload for a file reader, this should be treated as a stream.
    End Sub

    ''' <summary>
    ''' Reads the PropertySet.
    ''' </summary>
    Private Sub ReadStream(ByVal reader As BinaryReader)
        Dim i As Integer
        'StdStreamOffset = 0 bytes (starts at the 1st byte of the stream)
        'First,  Parse the standard stream: RgbStdStreamSections
        Dim byteOrderMark As Short = reader.ReadInt16() ' ByteOrderMark = 0xFFFE (2bytes) fixed value.
        ' The mark is stored as bytes FE FF; read little-endian as an Int16 this is 0xFFFE, which
        ' is -2.
        If byteOrderMark <> -2 Then
            Throw New InvalidPropertySetExeception(String.Format(My.Resources.Invalid_BOM_marker__and_Property_Set_BOM_marker_is__0___it_must_be___fffe_, byteOrderMark))
        End If

        m_version = reader.ReadInt16() 'Depending on the version, software systems should or should not parse and interpret properties as defined within the Property Set Binary File Format. When changes are complete, this number may be changed to indicate newer versions. (Section 3.2)
        ' Only versions 0 and 1 are accepted; any other value throws before the remaining header
        ' fields are read.
        Select Case m_version
            Case 0 'PropertySetFormatVersion = 0
                'no changes?.
            Case 1
                'no changes
            Case Else
                Throw New InvalidPropertySetExeception(String.Format(My.Resources.Invalid_value_for_format_version_at_the_beginning_of_the_property_set_stream__0_, m_version))
        End Select

        m_formatVersionHi = reader.ReadByte() 'first format version value
        m_formatVersionLow = reader.ReadByte() 'second format version value
        m_systemIdentifier = reader.ReadInt16() 'not important in the property set format but indicates what system generated the stream (i.e.: Windows 32)
        m_clsid = New Guid(reader.ReadBytes(16)) 'This is a class identifier. Not assigned by any standards body, but stored for the benefit of software systems. These might be useful for distributed ownership of the property set stream data. 

        Dim propertyEntries = New List(Of PropertySetEntry)
        ' The header before this count is 28 bytes (2+2+1+1+2+16+4); each section entry after it
        ' is a 16-byte FMTID plus a 4-byte offset.
        Dim numPropertySets As Integer = reader.ReadInt32() 'number of property sets
        'if property sets are > 1 it means one of the are an extension so it would hold PidFirstPropertyInExt
        If numPropertySets <> 1 Then
            ' Only one or two sections are accepted, so a count of 0 also throws.
            If numPropertySets <> 2 Then Throw New InvalidPropertySetExeception(My.Resources.Invalid_number_of_property_sets) 'The operating system or other application can limit the number of sections. (Section 3.2)
        End If

        For i = 0 To numPropertySets - 1
            Dim prop As New PropertySetEntry
            prop.FMTID = New Guid(reader.ReadBytes(16))
            prop.Offset = reader.ReadInt32()
            propertyEntries.Add(prop)
        Next
        Dim section As PropertySet
        ' Sections are read in listed order, and each seeks to its own offset, so their physical
        ' order in the stream does not matter.
        For Each pse In propertyEntries
            section = New PropertySet(pse.FMTID, pse.Offset)
            section.ReadFrom(reader)
            m_propertySets.Add(section)
        Next
    End Sub

End Class
End Namespace

Imports System.IO
Imports RENLAVO.Utilities.Extensions

Namespace Serialization.PropertyStore
''' <summary>
''' <para>Src: https://learn.microsoft.com/en-us/windows/win32/stg/tag-ole-properties#vts_64-0x0040</para>
''' </summary>
Public Class TypedPropertyValue : Implements IBinaryTryReadable
	''' <summary>
	''' The code page is used only to decode VT_LPSTR text, including VT_LPSTR elements inside
	''' vectors and nested variants.
	''' </summary>
	Public Sub New(codepage As Integer)
		_encoding = System.Text.Encoding.GetEncoding(codepage)
	End Sub

	Private ReadOnly _encoding As System.Text.Encoding

	Private _type As PropVariantType
	''' <summary>
	''' The property type.
	''' </summary>
	Public ReadOnly Property Type As PropVariantType
		Get
			Return _type
		End Get
	End Property

	Private _name As String
	''' <summary>
	''' The property name.
	''' </summary>
	Public ReadOnly Property Name As String
		Get
			Return _name
		End Get
	End Property

	Private _value As Object
	''' <summary>
	''' The property value.
	''' </summary>
	Public ReadOnly Property Value As Object
		Get
			Return _value
		End Get
	End Property

	''' <summary>
	''' Reads the data of this <see cref="TypedPropertyValue"/>.
	''' </summary>
	''' <param name="reader">
	''' The <see cref="BinaryReader"/> that will be used to read the data.
	''' </param>
	''' <returns>
	''' True if the value could be read with <paramref name="reader"/>; otherwise, False.
	''' </returns>
	Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
		Try
			Dim rawType As UInt16 = reader.ReadUInt16
			' Type and Name keep the full raw value, including the vector and array modifier bits,
			' so they can differ from the base type used for decoding.
			Me._type = DirectCast(rawType, PropVariantType)

			Me._name = Me.Type.ToString

			' The low 12 bits are the base type and the high 4 bits are modifiers; e.g. 0x101F
			' gives base 0x001F (VT_LPWSTR) with modifier 0x1000 (VT_VECTOR).
			Dim dataType As PropVariantType = rawType And &HFFF
			Dim typeMod As PropVariantType = rawType And &HF000

			' The two bytes after the type must be zero padding; anything else rejects the value.
			Dim ignoredNulls As UInt16 = reader.ReadUInt16
			If ignoredNulls <> 0 Then
				Return False
			End If

			If (typeMod And &H1000) <> 0 Then
				Me._value = Me.ReadVectorOfVariants(reader, dataType)
			Else
				' VT_ARRAY (0x2000) is not decoded and rejects the value.
				If (typeMod And &H2000) <> 0 Then
					Return False
				End If

				Select Case dataType
					Case PropVariantType.VT_EMPTY, PropVariantType.VT_NULL, PropVariantType.VT_VOID
						Me._value = Nothing
					Case PropVariantType.VT_I1
						' One-byte values take a four-byte slot; the three padding bytes must be
						' zero.
						Me._value = reader.ReadSByte
						If Not reader.ReadBytes(3).ContainsOnlyNullBytes Then
							Return False
						End If
					Case PropVariantType.VT_UI1
						Me._value = reader.ReadByte
						If Not reader.ReadBytes(3).ContainsOnlyNullBytes Then
							Return False
						End If
					Case PropVariantType.VT_I2
						' Two-byte values take a four-byte slot; the two padding bytes must be
						' zero.
						Me._value = reader.ReadInt16
						If reader.ReadInt16 <> 0 Then
							Return False
						End If
					Case PropVariantType.VT_UI2
						Me._value = reader.ReadUInt16
						If reader.ReadInt16 <> 0 Then
							Return False
						End If
					Case PropVariantType.VT_I4, PropVariantType.VT_INT
						Me._value = reader.ReadInt32
					Case PropVariantType.VT_UI4, PropVariantType.VT_UINT
						Me._value = reader.ReadUInt32
					Case PropVariantType.VT_I8
						Me._value = reader.ReadInt64
					Case PropVariantType.VT_UI8
						Me._value = reader.ReadUInt64
					Case PropVariantType.VT_R4
						Me._value = reader.ReadSingle
					Case PropVariantType.VT_R8
						Me._value = reader.ReadDouble
					Case PropVariantType.VT_CY
						' A count of ten-thousandths.
						Me._value = Decimal.FromOACurrency(reader.ReadInt64)
					Case PropVariantType.VT_DATE
						' FromOADate throws for out-of-range doubles, which the Catch turns into
						' False.
						Me._value = DateTime.FromOADate(reader.ReadDouble)
					Case PropVariantType.VT_BSTR
						Me._value = Me.ReadBString(reader)
					Case PropVariantType.VT_LPSTR
						Me._value = Me.ReadLpstr(reader)
					Case PropVariantType.VT_LPWSTR
						Me._value = Me.ReadLpwstr(reader)
					Case PropVariantType.VT_BOOL
						Dim v As Short = reader.ReadInt16
						Dim zeros As Short = reader.ReadInt16
						' Only 0 and -1 are accepted; CBool(-1) is True and CBool(0) is False.
						If v <> -1 AndAlso v <> 0 Then
							Return False
						End If
						If zeros <> 0 Then
							Return False
						End If
						Me._value = CBool(v)
					Case PropVariantType.VT_UNKNOWN
						' Consumes four bytes and stores no value.
						Dim variantTypeHead As UInt32 = reader.ReadUInt32
						Me._value = Nothing
					Case PropVariantType.VT_DECIMAL
						' Stored as reserved, scale and sign, then Hi32 and Lo64; the first four bytes
						' without the reserved word are the .NET flags.
						Dim flags As Integer = reader.ReadInt32 And &HFFFF0000
						Dim hi As Integer = reader.ReadInt32
						Me._value = New Decimal({reader.ReadInt32, reader.ReadInt32, hi, flags})

					Case PropVariantType.VT_FILETIME
						Me._value = Me.ReadFiletime(reader)
					Case PropVariantType.VT_CF
						Me._value = Me.ReadClipboardFormatHeader(reader)
					Case PropVariantType.VT_CLSID
						' The Guid byte constructor reads the first three fields little-endian,
						' matching the on-disk CLSID layout.
						Me._value = New Guid(reader.ReadBytes(16))
					Case PropVariantType.VT_ERROR
						Me._value = reader.ReadUInt32
					Case PropVariantType.VT_STREAM, PropVariantType.VT_STORAGE, PropVariantType.VT_STREAMED_OBJECT, PropVariantType.VT_STORED_OBJECT, PropVariantType.VT_VERSIONED_STREAM
						Me._value = Me.ReadVtStream(reader)
					Case PropVariantType.VT_BLOB, PropVariantType.VT_BLOB_OBJECT
						Me._value = Me.ReadBlob(reader)
					Case PropVariantType.VT_VARIANT
						' The nested value is read with the same code page; only its Value is kept
						' and its own type is dropped.
						Dim [variant] As New TypedPropertyValue(Me._encoding.CodePage)
						If [variant].TryRead(reader) Then
							Me._value = [variant].Value
						Else
							Return False
						End If
					Case Else
						' The full raw type is kept, and no payload bytes are consumed for such
						' types, so the reader stays at the start of the payload.
						Me._value = New UnknownPropVariant(rawType)

				End Select
			End If

			Return True
		Catch
			Return False
		End Try
	End Function

	''' <summary>
	''' Gets the next offset divisible by four.
	''' </summary>
	''' <param name="value">The initial value.</param>
	''' <returns>The next offset divisible by four.</returns>
	Public Shared Function Get4ByteAlignedValue(value As Integer) As Integer
		' Rounds up to a multiple of four, e.g. 5 -> 8, 8 -> 8, 0 -> 0.
		Return value + ((4 - value Mod 4) Mod 4)
	End Function

	''' <summary>
	''' Reads a BLOB.
	''' </summary>
	''' <param name="reader">
	''' The binary reader to read the data.
	''' </param>
	Private Function ReadBlob(reader As BinaryReader) As Byte()
		Dim byteCount As Integer = reader.ReadInt32
		Dim alignedByteCount As Integer = Get4ByteAlignedValue(byteCount)

		' Example: a 5-byte blob reads 5 bytes and then skips 3 padding bytes, so the next value
		' starts four-byte aligned.
		Dim bytes As Byte() = reader.ReadBytes(byteCount) ' Padding bytes will be ignored
		reader.Skip(alignedByteCount - byteCount)

		Return bytes
	End Function
	''' <summary>
	''' Reads a string in Unicode format.
	''' </summary>
	''' <param name="reader">
	''' The binary reader to read the data.
	''' </param>
	Private Function ReadBString(reader As BinaryReader) As String
		Dim length As Integer = reader.ReadInt32
		Dim alignedLength As Integer = Get4ByteAlignedValue(length)

		' A zero or negative length consumes only the length field.
		If length <= 0 Then
			Return String.Empty
		End If

		Dim data As Byte() = reader.ReadBytes(alignedLength)

		' The length is a byte count; only those bytes are decoded, and NULs are trimmed from both
		' ends.
		Return System.Text.Encoding.Unicode.GetString(data, 0, length).Trim(System.Convert.ToChar(0))
	End Function
	''' <summary>
	''' Reads a clipboard format header.
	''' </summary>
	''' <param name="reader">
	''' The binary reader to read the data.
	''' </param>
	Private Function ReadClipboardFormatHeader(reader As BinaryReader) As Byte()
		Dim byteCount As Integer = reader.ReadInt32
		' The format tag is read only to advance past it and is not returned.
		Dim clipboardFormatTag As Integer = reader.ReadInt32
		Dim alignedByteCount As Integer = Get4ByteAlignedValue(byteCount)

		' The byte count includes the four-byte format tag.
		Dim bytes As Byte() = reader.ReadBytes(byteCount - 4) ' Padding bytes will be ignored
		reader.Skip(alignedByteCount - byteCount)

		Return bytes
	End Function
	''' <summary>
	''' Reads a <see cref="DateTime"/>.
	''' </summary>
	''' <param name="reader">
	''' The binary reader to read the data.
	''' </param>
	Private Function ReadFiletime(reader As BinaryReader) As DateTime
		Return DateConverter.FromFiletime(reader.ReadInt64)
	End Function
	''' <summary>
	''' Reads a Lpstr.
	''' </summary>
	''' <param name="reader">
	''' The binary reader to read the data.
	''' </param>
	Private Function ReadLpstr(reader As BinaryReader) As String
		Dim length As Integer = reader.ReadInt32
		Dim alignedLength As Integer = Get4ByteAlignedValue(length)

		' The length is a byte count in the constructor's code page, e.g. 6 reads 8 bytes and
		' decodes 6.
		If length = 0 Then
			Return String.Empty
		End If

		Dim data As Byte() = reader.ReadBytes(alignedLength)

		Return Me._encoding.GetString(data, 0, length).Trim(System.Convert.ToChar(0))
	End Function
	''' <summary>
	''' Reads a Lpwstr.
	''' </summary>
	''' <param name="reader">
	''' The binary reader to read the data.
	''' </param>
	Private Function ReadLpwstr(reader As BinaryReader) As String
		Dim length As Integer = reader.ReadInt32
		' The length counts UTF-16 characters, e.g. 3 -> 6 bytes, so 8 bytes are read.
		Dim byteCount As Integer = length * 2
		Dim alignedByteCount As Integer = Get4ByteAlignedValue(byteCount)

		If length = 0 Then
			Return String.Empty
		End If

		Dim data As Byte() = reader.ReadBytes(alignedByteCount)

		Return System.Text.Encoding.Unicode.GetString(data, 0, byteCount).Trim(System.Convert.ToChar(0))
	End Function
	''' <summary>
	''' Reads a <see cref="VtStream"/>.
	''' </summary>
	''' <param name="reader">
	''' The binary reader to read the data.
	''' </param>
	''' <returns>A <see cref="VtStream"/>, or Nothing if it could not have been read.</returns>
	Private Function ReadVtStream(reader As BinaryReader) As VtStream
		Dim vtStream As New VtStream

		' A failed packet becomes Nothing while the enclosing TryRead still returns True.
		If vtStream.TryRead(reader) Then
			Return vtStream
		End If

		Return Nothing
	End Function
	''' <summary>
	''' Reads a VectorOfLpwstrs.
	''' </summary>
	''' <param name="reader">
	''' The binary reader to read the data.
	''' </param>
	Private Function ReadVectorOfLpwstrs(reader As BinaryReader) As String()
		Dim count As UInt32 = reader.ReadUInt32

		' An empty vector yields Nothing rather than an empty array.
		If count = 0 Then
			Return Nothing
		End If

		Dim values As New List(Of String)

		For i As Long = 0 To count - 1
			values.Add(Me.ReadLpwstr(reader))
		Next

		Return values.ToArray
	End Function
	''' <summary>
	''' Reads a VectorOfVariants.
	''' </summary>
	''' <param name="reader">
	''' The binary reader to read the data.
	''' </param>
	''' <param name="type">
	''' The base type of the vector.
	''' </param>
	Private Function ReadVectorOfVariants(reader As BinaryReader, type As PropVariantType) As Object
		Dim count As UInt32 = reader.ReadUInt32

		' An empty vector yields Nothing; CInt throws for counts above Int32.MaxValue, which the
		' caller's Catch turns into False.
		If count = 0 Then
			Return Nothing
		End If

		Select Case type
			Case PropVariantType.VT_I1
				Dim values As New List(Of SByte)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(reader.ReadSByte)
				Next
				' Byte elements are padded to a multiple of four, e.g. 5 elements -> 3 padding
				' bytes.
				Dim paddingByteCount As Integer = Get4ByteAlignedValue(CInt(count)) - CInt(count)
				If paddingByteCount > 0 Then
					reader.Skip(paddingByteCount)
				End If
				Return values.ToArray
			Case PropVariantType.VT_UI1
				Dim values As New List(Of Byte)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(reader.ReadByte)
				Next
				Dim paddingByteCount As Integer = Get4ByteAlignedValue(CInt(count)) - CInt(count)
				If paddingByteCount > 0 Then
					reader.Skip(paddingByteCount)
				End If
				Return values.ToArray
			Case PropVariantType.VT_I2
				Dim values As New List(Of Short)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(reader.ReadInt16)
				Next
				' Example: 3 two-byte elements use 6 bytes, followed by 2 padding bytes.
				Dim paddingByteCount As Integer = Get4ByteAlignedValue(CInt(count) * 2) - CInt(count) * 2
				If paddingByteCount > 0 Then
					reader.Skip(paddingByteCount)
				End If
				Return values.ToArray
			Case PropVariantType.VT_UI2
				Dim values As New List(Of UInt16)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(reader.ReadUInt16)
				Next
				Dim paddingByteCount As Integer = Get4ByteAlignedValue(CInt(count) * 2) - CInt(count) * 2
				If paddingByteCount > 0 Then
					reader.Skip(paddingByteCount)
				End If
				Return values.ToArray
			' Four- and eight-byte elements need no padding.
			Case PropVariantType.VT_I4
				Dim values As New List(Of Integer)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(reader.ReadInt32)
				Next
				Return values.ToArray
			Case PropVariantType.VT_UI4
				Dim values As New List(Of UInt32)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(reader.ReadUInt32)
				Next
				Return values.ToArray
			Case PropVariantType.VT_I8
				Dim values As New List(Of Long)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(reader.ReadInt64)
				Next
				Return values.ToArray
			Case PropVariantType.VT_UI8
				Dim values As New List(Of UInt64)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(reader.ReadUInt64)
				Next
				Return values.ToArray
			Case PropVariantType.VT_R4
				Dim values As New List(Of Single)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(reader.ReadSingle)
				Next
				Return values.ToArray
			Case PropVariantType.VT_R8
				Dim values As New List(Of Double)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(reader.ReadDouble)
				Next
				Return values.ToArray
			Case PropVariantType.VT_CY
				Dim values As New List(Of Decimal)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(Decimal.FromOACurrency(reader.ReadInt64))
				Next
				Return values.ToArray
			Case PropVariantType.VT_DATE
				Dim values As New List(Of Date)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(Date.FromOADate(reader.ReadDouble))
				Next
				Return values.ToArray
			Case PropVariantType.VT_BSTR
				Dim values As New List(Of String)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(Me.ReadBString(reader))
				Next
				Return values.ToArray
			Case PropVariantType.VT_BOOL
				Dim values As New List(Of Boolean)
				For i As Integer = 0 To CInt(count) - 1
					' Each element consumes four bytes; only -1 maps to True, and a non-zero
					' second half makes the whole vector Nothing.
					Dim v As Short = reader.ReadInt16
					Dim zeros As Short = reader.ReadInt16
					values.Add(v = -1)
					If zeros <> 0 Then
						Return Nothing
					End If
				Next
				Return values.ToArray
			Case PropVariantType.VT_VARIANT
				Dim values As New List(Of Object)
				For i As Integer = 0 To CInt(count) - 1
					Dim [variant] As New TypedPropertyValue(Me._encoding.CodePage)
					If [variant].TryRead(reader) Then
						values.Add([variant].Value)
					Else
						' One failed element makes the whole vector Nothing, although the outer
						' TryRead still returns True.
						Return Nothing
					End If
				Next
				Return values.ToArray
			Case PropVariantType.VT_ERROR
				Dim values As New List(Of UInt32)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(reader.ReadUInt32)
				Next
				Return values.ToArray
			Case PropVariantType.VT_LPSTR
				Dim values As New List(Of String)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(Me.ReadLpstr(reader))
				Next
				Return values.ToArray
			Case PropVariantType.VT_LPWSTR
				Dim values As New List(Of String)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(Me.ReadLpwstr(reader))
				Next
				Return values.ToArray
			Case PropVariantType.VT_FILETIME
				Dim values As New List(Of DateTime)
				For i As Integer = 0 To CInt(count) - 1
					values.Add(Me.ReadFiletime(reader))
				Next
				Return values.ToArray
			Case PropVariantType.VT_CF
				Dim values As New List(Of Byte())
				For i As Integer = 0 To CInt(count) - 1
					values.Add(Me.ReadClipboardFormatHeader(reader))
				Next
				Return values.ToArray
			Case PropVariantType.VT_CLSID
				Dim values(CInt(count) - 1) As Guid
				For i As Integer = 0 To CInt(count) - 1
					values(i) = New Guid(reader.ReadBytes(16))
				Next
				Return values
			Case Else
				' Unsupported element types consume no element bytes.
				Return Nothing
		End Select
	End Function
End Class
End Namespace

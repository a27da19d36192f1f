Imports System.IO
Imports Newtonsoft.Json
Imports RENLAVO.Utilities.Extensions

Namespace Serialization.PropertyStore
''' <summary>
''' Represents a VtStream.
''' <para>Src: https://learn.microsoft.com/en-us/windows/win32/stg/format-of-the-vtstream-packet</para>
''' </summary>
Public Class VtStream : Implements IBinaryTryReadable
	Private _dataStream As SubStream
	''' <summary>
	''' The data of the instance as a <see cref="SubStream"/>.
	''' </summary>
	<JsonIgnore> Public ReadOnly Property DataStream As SubStream
		Get
			Return Me._dataStream
		End Get
	End Property

	Private _data As Byte()
	''' <summary>
	''' The data of the instance.
	''' </summary>
	Public ReadOnly Property Data As Byte()
		Get
			Return Me._data
		End Get
	End Property

	Private _name As String
	''' <summary>
	''' Gets the name.
	''' </summary>
	Public ReadOnly Property Name As String
		Get
			Return Me._name
		End Get
	End Property

	''' <summary>
	''' Reads the data of this <see cref="VtStream"/> from a <see cref="BinaryReader"/>.
	''' </summary>
	''' <param name="reader">
	''' The <see cref="BinaryReader"/> to read the data.
	''' </param>
	''' <returns>
	''' True if the data could be read with <paramref name="reader"/>; otherwise, False.
	''' </returns>
	Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
		Try
			' The name length is rounded up before reading, so the padding is consumed with the
			' name, e.g. 10 -> 12 bytes.
			Dim nameByteCount As Integer = TypedPropertyValue.Get4ByteAlignedValue(reader.ReadInt32)
			If Not reader.CanRead(nameByteCount) Then
				Return False
			End If

			Dim nameBytes As Byte() = reader.ReadBytes(nameByteCount)
			' The name is decoded as UTF-16, with NULs trimmed from both ends.
			Me._name = System.Text.Encoding.Unicode.GetString(nameBytes).Trim(System.Convert.ToChar(0))

			Dim streamSizeBytes As Integer = TypedPropertyValue.Get4ByteAlignedValue(reader.ReadInt32)
			' If the stream bytes are not available, Data and DataStream stay Nothing and TryRead
			' still returns True.
			If reader.CanRead(streamSizeBytes) Then
				' The substream starts at the current position and spans the rounded-up size, so
				' padding is included.
				Me._dataStream = New SubStream(reader.BaseStream, reader.BaseStream.Position, streamSizeBytes)
				Me._data = DataStream.ToArray
			End If
		Catch
			Return False
		End Try

		Return True
	End Function
End Class
End Namespace

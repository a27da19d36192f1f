Imports System.IO
Imports System.Runtime.CompilerServices
Imports RENLAVO.Utilities.Extensions

Namespace Shell
''' <summary>
''' <para>Src: https://github.com/libyal/libfwsi/blob/main/documentation/Shell%20Item%20format.asciidoc#drive_item_data</para>
''' </summary>
Public Class DriveItemData : Implements IBinaryTryReadable, IIDDrive
	''' <summary>
	''' This encoding decodes only the four-byte drive name.
	''' </summary>
	Public Sub New(encoding As System.Text.Encoding)
		Me._encoding = encoding
	End Sub

	Private ReadOnly _encoding As System.Text.Encoding
	''' <summary>
	''' Signature
	''' <para>Contains a 32-bit signature: 0x2f = root folder, 0xc3 network locations, 0xc5 = Floppy drive, 0xc7 = CDROM drive, 0xc8 = remote drive</para>
	''' <para>See also: <seealso cref="DriveItemData.Signature"/></para>
	''' </summary>
	Public Const DriveItemSignature As UInt32 = &HF5A6B710UI

	Private _flags As Byte
	''' <summary>
	''' [Drive_item_data].Flags
	''' </summary>
	Public ReadOnly Property Flags As Byte Implements IIDDrive.Flags
		Get
			Return Me._flags
		End Get
	End Property

	''' <summary>
	''' [Drive_item_data].Drive_name
	''' <para>
	''' e.g. C:\
	''' </para>
	''' </summary>
	Private _driveName As String
	''' <summary>
	''' [Drive_item_data].Drive_name
	''' <para>
	''' e.g. C:\
	''' </para>
	''' </summary>
	Public ReadOnly Property DriveName As String Implements IIDDrive.DriveName
		Get
			Return Me._driveName
		End Get
	End Property

	''' <summary>
	''' [Drive_item_data].Unknown2
	''' </summary>
	Private _size As UInt64
	''' <summary>
	''' [Drive_item_data].Unknown2
	''' </summary>
	Public ReadOnly Property Size As UInt64 Implements IIDDrive.Size
		Get
			Return Me._size
		End Get
	End Property

	''' <summary>
	''' [Drive_item_data].Unknown3
	''' </summary>
	Private _freeSpace As UInt64
	''' <summary>
	''' [Drive_item_data].Unknown3
	''' </summary>
	Public ReadOnly Property FreeSpace As UInt64 Implements IIDDrive.FreeSpace
		Get
			Return Me._freeSpace
		End Get
	End Property


	Private _signature As UInt16
	''' <summary>
	''' Signature
	''' <para>Contains a 32-bit signature: 0x2f = root folder, 0xc3 network locations, 0xc5 = Floppy drive, 0xc7 = CDROM drive, 0xc8 = remote drive</para>
	''' <para>See also: <seealso cref="DriveItemData.DriveItemSignature"/></para>
	''' </summary>
	Public ReadOnly Property Signature As UInt16 Implements IIDDrive.Signature
		Get
			Return Me._signature
		End Get
	End Property
	Private _clsId As Guid?
	''' <summary>
	''' The <see cref="Guid"/> associated with this instance, if any; otherwise, Nothing.
	''' </summary>
	Public ReadOnly Property ClsId As Guid? Implements IIDDrive.ClsId
		Get
			Return Me._clsId
		End Get
	End Property

	''' <summary>
	''' Reads the data of this <see cref="DriveItemData"/> from a <see cref="BinaryReader"/>.
	''' </summary>
	''' <param name="reader">
	''' The <see cref="BinaryReader"/> to read the data.
	''' </param>
	Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
		' The size is read outside the Try, so a failure here propagates to the caller.
		Dim size As UInt16 = reader.ReadUInt16()
		Dim offset As Long = reader.BaseStream.Position

		Try
			If Not reader.CanRead(size) Then
				Return False
			End If

			' Unknown2
			Dim unknown_1 As UInt32 = reader.ReadUInt32()

			' Unknown3
			Dim unknown_2 As UInt16 = reader.ReadUInt16()
			' Flags
			Me._flags = reader.ReadByte()
			' Drive_name
			Me._driveName = reader.ReadAnsiString(4, Me._encoding).TrimEnd(Convert.ToChar(0)) ' ("C:\")
			' Unknown2
			Me._size = reader.ReadUInt64()
			' Unknown3
			Me._freeSpace = reader.ReadUInt64()
			' Signature
			Me._signature = reader.ReadUInt16()
			' (Optional)
			If (Signature And &HFF00US) = &H100 AndAlso (Signature And &HFF) = &H1 Then
				' Only a signature of exactly 0x0101 carries a CLSID; otherwise ClsId stays
				' Nothing.
				Me._clsId = reader.ReadGuid()
			End If

			Return True
		Catch
			Return False
		Finally
			' Each record always consumes exactly the size bytes that follow the size field,
			' whether parsing succeeds, fails or stops early.
			reader.BaseStream.Position = offset + size
		End Try
	End Function

End Class
End Namespace

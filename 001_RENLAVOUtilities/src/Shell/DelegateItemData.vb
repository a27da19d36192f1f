Imports System.IO
Imports RENLAVO.Utilities.Extensions

Namespace Shell
Public Class DelegateItemData : Implements IBinaryTryReadable
	Private _offset As Long
	Public Sub New()
	End Sub

	Public Property Signature As GuidFolder

	Public Property ShellFolder As GuidFolder

	''' <summary>
	''' Reads the data from a <see cref="BinaryReader"/>.
	''' </summary>
	''' <param name="reader">
	''' The <see cref="BinaryReader"/> to read the data.
	''' </param>
	Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
		Try
			' The start position is stored so that Finally can always advance exactly 32 bytes.
			Me._offset = reader.BaseStream.Position
			If Not reader.CanRead(32) Then
				Return False
			End If

			' The two GUIDs of 16 bytes each make up the 32 bytes.
			Me.Signature = New GuidFolder(reader.ReadGuid())
			Me.ShellFolder = New GuidFolder(reader.ReadGuid())
			Return True
		Catch
			Return False
		Finally
			reader.BaseStream.Position = Me._offset + 32
		End Try
	End Function
End Class
End Namespace

' Holds the full 16-bit type tag that TypedPropertyValue stores as the value when no case matches
' its type.
Namespace Serialization.PropertyStore
Public Class UnknownPropVariant
	''' <summary>
	''' The tag arrives unmasked, so any modifier bits in its high nibble are kept.
	''' </summary>
	Public Sub New(rawType As UInt16)
		Me._rawType = rawType
	End Sub

	Private ReadOnly _rawType As UInt16
	''' <summary>
	''' The unknown raw type.
	''' </summary>
	Public ReadOnly Property RawType As UInt16
		Get
			Return Me._rawType
		End Get
	End Property
End Class
End Namespace

Imports RENLAVO.Utilities.Extensions

Namespace OLE
''' <summary>
''' Structure of a Variant
''' </summary>
Public Structure PropertyValue
    Public Type As Serialization.PropertyStore.PropVariantType
    Public Data As Object

    ''' <summary>
    ''' Returns a string that represents the current object.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim formatText As String = My.Resources.PropertyValue_ToString
        ' Nothing data prints as an empty string, so empty and null variants still format.
        Return String.Format(formatText, Type, If(Data Is Nothing, String.Empty, Data.ToString))
    End Function
End Structure
End Namespace

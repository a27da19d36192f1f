' Attribute that holds one settable display name string.
Namespace Attributes
Public Class DisplayNameAttribute
    Inherits Attribute
    Public Sub New(name As String)
        Me.Name = name
    End Sub
    Public Property Name As String
End Class
End Namespace

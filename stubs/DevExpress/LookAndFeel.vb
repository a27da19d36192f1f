' Stand-in for DevExpress WinForms (not available here): look-and-feel and skin colours. Skins are
' not rebuilt: the chosen palette name is kept, and the skin answers with the system
' colours for the names it knows and Color.Empty (the control's default) for the rest.

Namespace DevExpress.LookAndFeel

    Public Class UserLookAndFeel
        Private Shared ReadOnly _default As New UserLookAndFeel()

        ''' <summary>Raised when SetSkinStyle changes the skin or palette.</summary>
        Public Event StyleChanged As EventHandler

        Public Shared ReadOnly Property [Default] As UserLookAndFeel
            Get
                Return _default
            End Get
        End Property

        Public Property UseDefaultLookAndFeel As Boolean = True
        Public ReadOnly Property ActiveSvgPaletteName As String = String.Empty

        Public Sub SetSkinStyle(skinName As String, paletteName As String)
            _ActiveSvgPaletteName = paletteName
            RaiseEvent StyleChanged(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace

Namespace DevExpress.Skins

    Public Class SkinColors
        Private Shared ReadOnly _known As New Dictionary(Of String, Color) From {
            {"ControlText", SystemColors.ControlText},
            {"LabelText", SystemColors.ControlText}}

        Default Public ReadOnly Property Item(name As String) As Color
            Get
                Dim value As Color
                If name IsNot Nothing AndAlso _known.TryGetValue(name, value) Then Return value
                Return Color.Empty
            End Get
        End Property
    End Class

    Public Class SkinBorder
        Public ReadOnly Property All As Color = SystemColors.ControlDark
    End Class

    Public Class SkinElement
        Public ReadOnly Property Border As New SkinBorder
    End Class

    Public Class Skin
        Private ReadOnly _element As New SkinElement

        Public ReadOnly Property Colors As New SkinColors

        Default Public ReadOnly Property Item(elementName As String) As SkinElement
            Get
                Return _element
            End Get
        End Property
    End Class

    Public NotInheritable Class CommonSkins
        Public Const SkinTextBorder As String = "TextBorder"

        Private Shared ReadOnly _skin As New Skin

        Private Sub New()
        End Sub

        Public Shared Function GetSkin(lookAndFeel As LookAndFeel.UserLookAndFeel) As Skin
            Return _skin
        End Function
    End Class

End Namespace

' Draws a section heading: the inner L_Section label holds the text, and a one-pixel horizontal
' rule is painted across the full width just beneath it. The colours come from the current
' DevExpress skin through SetLook. SetLook runs once in the constructor and again from
' OnStyleChanged. The Text and Font properties forward straight to the label. Their backing fields
' are only mirrors of it.
Imports System.ComponentModel
Imports DevExpress.LookAndFeel
Imports DevExpress.Skins

Friend NotInheritable Class LabelSeparatorControl

#Region "Private fields"
    ''' <summary>
    ''' Gainsboro is only a starting value, because the constructor's SetLook call replaces it with
    ''' the skin's border colour before the first paint.
    ''' </summary>
    Private _borderColor As Color = Color.Gainsboro
    Private _sectionFont As Font
    Private _sectionText As String
    Private _sectionForeColor As Color
#End Region

#Region "Constructor"
    Public Sub New()
        InitializeComponent()

        ' Skin colours are reapplied whenever the default look-and-feel changes, until disposed.
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf OnStyleChanged
        SetLook(UserLookAndFeel.Default)

        L_Section.Location = New Point(0, 0)
        Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        TabStop = False
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Цвет текста
    ''' </summary>
    Public Function GetAccentColor() As Color
        Return _sectionForeColor
    End Function

    ''' <summary>
    ''' Цвет текста
    ''' </summary>
    Public Sub SetAccentColor(value As Color)
        _sectionForeColor = value
    End Sub

    <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Bindable(True)>
    Public Overrides Property Text As String
        Get
            ' The field is refreshed from the label on every read, so it stays correct even if
            ' L_Section.Text was set directly.
            _sectionText = L_Section.Text
            Return _sectionText
        End Get
        Set
            _sectionText = Value

            L_Section.Text = _sectionText
        End Set
    End Property

    Public Overrides Property Font As Font
        Get
            _sectionFont = L_Section.Font
            Return _sectionFont
        End Get
        Set
            _sectionFont = Value

            L_Section.Font = _sectionFont
        End Set
    End Property

#End Region

#Region "Look"
    Private Sub SetLook(look As UserLookAndFeel)
        Dim skin = CommonSkins.GetSkin(look)
        L_Section.ForeColor = skin.Colors("ControlText")
        SetAccentColor(skin.Colors("LabelText"))

        Dim inputSectionElement = skin(CommonSkins.SkinTextBorder)

        ' The rule uses the skin's text-box border colour. It is only read in Control_Paint, so a
        ' skin change shows up on the next repaint.
        _borderColor = inputSectionElement.Border.All
    End Sub

#End Region

    Private Sub OnStyleChanged(sender As Object, e As EventArgs)
        ' DirectCast throws if the event is ever raised with a sender that is not a
        ' UserLookAndFeel.
        Dim look = DirectCast(sender, UserLookAndFeel)
        SetLook(look)
    End Sub

    Private Sub Control_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' The static default look-and-feel would otherwise keep a reference to this control and
        ' keep calling SetLook on it after disposal.
        RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf OnStyleChanged
    End Sub

    Private Sub Control_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' The label sits at (0,0), so with a label Height of 13 the rule is drawn at y = 0 + 13 +
        ' 5 = 18, from x 0 to Width.
        Dim startY As Integer = L_Section.Top + L_Section.Height + 5
        Using pen As New Pen(_borderColor)
            e.Graphics.DrawLine(pen, New Point(0, startY), New Point(Width, startY))
        End Using
    End Sub
End Class

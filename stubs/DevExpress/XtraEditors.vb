' Stand-in for DevExpress WinForms (not available here): the DevExpress.XtraEditors forms and editors
' the program uses, each built on its System.Windows.Forms counterpart. Skins, SVG painting and
' animations are not rebuilt: those settings keep their values and change nothing else.
Imports System.ComponentModel
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    Public Enum FormShowMode
        [Default]
        AfterInitialization
    End Enum

    Public Enum AnimationMode
        [Default]
        EnableAll
        DisableAll
    End Enum

    Public Enum SvgImageSizeMode
        Clip
        Stretch
        Zoom
        Squeeze
    End Enum

    ''' <summary>Holds the look of the editors it is set on, such as a LayoutControl.</summary>
    Public Interface IStyleController
    End Interface

    Public NotInheritable Class WindowsFormsSettings
        Private Sub New()
        End Sub

        Public Shared Property UseAdvancedTextEdit As DefaultBoolean = DefaultBoolean.Default
        Public Shared Property AnimationMode As AnimationMode

        ''' <summary>
        ''' This does nothing here; in DevExpress it turns on skinned title bars and borders for
        ''' forms.
        ''' </summary>
        Public Shared Sub EnableFormSkins()
        End Sub
    End Class

    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        ''' <summary>Kept only: the system message box places its own buttons.</summary>
        Public Shared Property ButtonsAlignment As HorizontalAlignment = HorizontalAlignment.Center

        ''' <summary>
        ''' This shows the plain system message box, not the skinned DevExpress dialog.
        ''' </summary>
        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function

        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon,
                                    defaultButton As MessageBoxDefaultButton) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon, defaultButton)
        End Function
    End Class

    Public Class FormIconOptions
        Public Property SvgImage As Utils.Svg.SvgImage
    End Class

    Public Class XtraForm
        Inherits Form

        Public Sub New()
            Appearance = New AppearanceObject(Me)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject
        Public ReadOnly Property IconOptions As New FormIconOptions

        ''' <summary>When the form shows itself; kept only.</summary>
        Protected Overridable ReadOnly Property ShowMode As FormShowMode
            Get
                Return FormShowMode.Default
            End Get
        End Property
    End Class

    Public Class SimpleButton
        Inherits Button

        Public Property StyleController As IStyleController
    End Class

    Public Class LabelControl
        Inherits Label

        Public Sub New()
            Appearance = New AppearanceObject(Me)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject
        Public Property StyleController As IStyleController
    End Class

    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Private _borderStyle As BorderStyles

        Public Sub New()
            Appearance = New AppearanceObject(Me)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject
        Public ReadOnly Property LookAndFeel As New UserLookAndFeel

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value
                MyBase.BorderStyle = BorderMap.ToWinForms(value)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Holds an SVG image; the image is not painted.</summary>
    Public Class SvgImageBox
        Inherits Control
        Implements ISupportInitialize

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Public Property SvgImage As Utils.Svg.SvgImage
        Public Property SizeMode As SvgImageSizeMode
        Public ReadOnly Property LookAndFeel As New UserLookAndFeel

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class TextEdit
        Inherits TextBox

        Public Sub New()
            Properties = New RepositoryItemTextEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemTextEdit
        Public Property StyleController As IStyleController
        Public Property MenuManager As Object

        ''' <summary>The edited value: the text; Nothing clears it.</summary>
        Public Property EditValue As Object
            Get
                Return Text
            End Get
            Set(value As Object)
                ' Convert.ToString turns Nothing into an empty string, and the getter gives back
                ' Text, so a number set here reads back as a string, whereas DevExpress keeps the
                ' object that was set.
                Text = Convert.ToString(value)
            End Set
        End Property
    End Class

    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            Multiline = True
            ScrollBars = Global.System.Windows.Forms.ScrollBars.Vertical
        End Sub
    End Class

    ''' <summary>
    ''' Number editor. With MaxValue 0 it has no limits; a value out of the limits is clamped.
    ''' </summary>
    Public Class SpinEdit
        Inherits NumericUpDown

        Public Sub New()
            Minimum = Decimal.MinValue
            Maximum = Decimal.MaxValue
            Properties = New RepositoryItemSpinEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemSpinEdit

        Public Shadows Property Value As Decimal
            Get
                Return MyBase.Value
            End Get
            Set(value As Decimal)
                MyBase.Value = Math.Max(Minimum, Math.Min(Maximum, value))
            End Set
        End Property
    End Class

    Public Class TrackBarControl
        Inherits TrackBar

        Public Sub New()
            Properties = New RepositoryItemTrackBar(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemTrackBar
    End Class

    ''' <summary>Drop-down list of ImageComboBoxItem; EditValue is the chosen item's Value.</summary>
    Public Class ImageComboBoxEdit
        Inherits ComboBox

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            Properties = New RepositoryItemImageComboBox(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemImageComboBox

        ''' <summary>
        ''' This is read-only here, so a choice can only be made through the combo box's own
        ''' selection; in DevExpress EditValue can also be set to pick the matching item.
        ''' </summary>
        Public ReadOnly Property EditValue As Object
            Get
                Dim item As ImageComboBoxItem = TryCast(SelectedItem, ImageComboBoxItem)
                Return If(item Is Nothing, Nothing, item.Value)
            End Get
        End Property
    End Class

    Public Class ProgressBarControl
        Inherits ProgressBar

        ''' <summary>The bar's value, clamped to its range.</summary>
        Public Property Position As Integer
            Get
                Return Value
            End Get
            Set(value As Integer)
                Me.Value = Math.Max(Minimum, Math.Min(Maximum, value))
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        [Default]
        NoBorder
        Simple
        Style3D
    End Enum

    Friend Module BorderMap
        Function ToWinForms(style As BorderStyles) As BorderStyle
            Select Case style
                Case BorderStyles.NoBorder
                    Return BorderStyle.None
                Case BorderStyles.Simple
                    Return BorderStyle.FixedSingle
                ' Default and Style3D both map to Fixed3D; in DevExpress Default follows the look
                ' and feel.
                Case Else
                    Return BorderStyle.Fixed3D
            End Select
        End Function
    End Module

    Public Class ImageComboBoxItem
        Public Sub New(description As String, value As Object)
            Me.New(description, value, -1)
        End Sub

        Public Sub New(description As String, value As Object, imageIndex As Integer)
            Me.Description = description
            Me.Value = value
            Me.ImageIndex = imageIndex
        End Sub

        Public Property Description As String
        Public Property Value As Object
        Public Property ImageIndex As Integer

        Public Overrides Function ToString() As String
            Return Description
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>The settings of an editor (its Properties).</summary>
    Public Class RepositoryItem
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Private ReadOnly _owner As TextBox
        Private _borderStyle As BorderStyles
        Private _useReadOnlyAppearance As Boolean = True

        Friend Sub New(owner As TextBox)
            _owner = owner
            Appearance = New AppearanceObject(owner)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject

        ''' <summary>False keeps a read-only editor on the window colour.</summary>
        Public Property UseReadOnlyAppearance As Boolean
            Get
                Return _useReadOnlyAppearance
            End Get
            Set(value As Boolean)
                _useReadOnlyAppearance = value
                ' Setting it back to True leaves the window colour in place in this stub, whereas
                ' DevExpress gives the read-only editor its read-only look again.
                If Not value Then _owner.BackColor = SystemColors.Window
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return _owner.ReadOnly
            End Get
            Set(value As Boolean)
                _owner.ReadOnly = value
            End Set
        End Property

        Public Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value
                _owner.BorderStyle = BorderMap.ToWinForms(value)
            End Set
        End Property
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItem

        Private ReadOnly _owner As NumericUpDown
        Private _maxValue As Decimal

        Friend Sub New(owner As NumericUpDown)
            _owner = owner
        End Sub

        ''' <summary>Upper limit, with 0 as the lower one; 0 lifts both limits.</summary>
        Public Property MaxValue As Decimal
            Get
                Return _maxValue
            End Get
            Set(value As Decimal)
                _maxValue = value
                _owner.Maximum = If(value = 0D, Decimal.MaxValue, value)
                _owner.Minimum = If(value = 0D, Decimal.MinValue, 0D)
            End Set
        End Property
    End Class

    Public Class RepositoryItemTrackBar
        Inherits RepositoryItem

        Private ReadOnly _owner As TrackBar

        Friend Sub New(owner As TrackBar)
            _owner = owner
        End Sub

        Public Property Maximum As Integer
            Get
                Return _owner.Maximum
            End Get
            Set(value As Integer)
                ' Mono paints every tick, so a wide range keeps at most a hundred of them.
                _owner.TickFrequency = Math.Max(_owner.TickFrequency, value \ 100)
                _owner.Maximum = value
            End Set
        End Property

        Public Property TickFrequency As Integer
            Get
                Return _owner.TickFrequency
            End Get
            Set(value As Integer)
                _owner.TickFrequency = value
            End Set
        End Property
    End Class

    Public Class RepositoryItemImageComboBox
        Inherits RepositoryItem

        Private ReadOnly _owner As ComboBox

        Friend Sub New(owner As ComboBox)
            _owner = owner
        End Sub

        ''' <summary>The list's items: ImageComboBoxItem objects.</summary>
        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Return _owner.Items
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.DXErrorProvider

    Public Class DXErrorProvider
        Inherits ErrorProvider

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Sub ClearErrors()
            Clear()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraWaitForm

    ''' <summary>Shows the caption of a running job; the wait animation is not rebuilt.</summary>
    Public Class ProgressPanel
        Inherits Control

        Private _caption As String = String.Empty

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using bold As New Font(Font, FontStyle.Bold)
                TextRenderer.DrawText(e.Graphics, _caption, bold, New Point(4, 4), ForeColor)
            End Using
        End Sub
    End Class

End Namespace

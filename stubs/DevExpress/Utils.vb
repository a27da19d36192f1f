' Stand-in for DevExpress WinForms (not available here): the DevExpress.Utils types the program uses.
' SVG images are held, never painted, and the taskbar assistant keeps its values only.
Imports System.ComponentModel

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseBackColor As Boolean
        Public Property UseTextOptions As Boolean
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
    End Class

    ''' <summary>
    ''' Font and back colour of a control; a value set here is handed on to the owning control.
    ''' </summary>
    Public Class AppearanceObject
        Private ReadOnly _owner As Control
        Private _font As Font
        Private _backColor As Color

        Friend Sub New(owner As Control)
            _owner = owner
        End Sub

        Public ReadOnly Property Options As New AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions

        Public Property Font As Font
            Get
                Return _font
            End Get
            Set(value As Font)
                _font = value
                If _owner IsNot Nothing Then _owner.Font = value
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value
                If _owner IsNot Nothing Then _owner.BackColor = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Named SVG images (or names of built-in ones); kept in order so an index picks one.
    ''' </summary>
    Public Class SvgImageCollection
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly _names As New List(Of String)
        Private ReadOnly _images As New List(Of Object)

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property ImageSize As Size

        Public Sub Add(name As String, image As Svg.SvgImage)
            _names.Add(name)
            _images.Add(image)
        End Sub

        Public Sub Add(name As String, builtInName As String)
            _names.Add(name)
            _images.Add(builtInName)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace DevExpress.Utils.Svg

    ''' <summary>An SVG image; it is held by the controls but not drawn.</summary>
    Public Class SvgImage
    End Class

End Namespace

Namespace DevExpress.Utils.Taskbar

    ''' <summary>
    ''' Progress shown on the window's taskbar button. There is no taskbar here, so the values are
    ''' only kept.
    ''' </summary>
    Public Class TaskbarAssistant
        Inherits Component

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property ParentControl As Control
        Public Property ProgressMode As Core.TaskbarButtonProgressMode
        Public Property ProgressCurrentValue As Integer
    End Class

End Namespace

Namespace DevExpress.Utils.Taskbar.Core

    Public Enum TaskbarButtonProgressMode
        NoProgress
        Indeterminate
        Normal
        [Error]
        Paused
    End Enum

End Namespace

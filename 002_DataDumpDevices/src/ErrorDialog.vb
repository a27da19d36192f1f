' Shows an error report in a dialog and lets the user save it as a text file. On load, a header
' with the time, product name and version, and OS details goes into the shared buildHeader
' builder, and the report body is appended after it. The memo shows only the body. SetReportText
' must be called before the form loads, because Load reads the body once. OK and Cancel close the
' dialog with OK or Abort.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports RENLAVO.Utilities
Imports DevExpress.XtraEditors

Friend Class ErrorDialog

    Public Sub New()
        MyBase.New()
        Me._reportBodyText = String.Empty
        InitializeComponent()
    End Sub

    Public Function GetReportText() As String
        Return Me._reportBodyText
    End Function

    Public Sub SetReportText(reportText As String)
        Me._reportBodyText = reportText
    End Sub

    Private Sub ErrorDialog_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated
        ' Takes half the primary screen in each dimension, so 1920x1080 gives 960x540, and then
        ' centers the dialog.
        Me.Size = New Size(CInt((Screen.PrimaryScreen.Bounds.Width) / 2.0), CInt((Screen.PrimaryScreen.Bounds.Height) / 2.0))
        Me.CenterToScreen()
    End Sub

    Private Sub ErrorDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.BarManager.AllowCustomization = False
        Me.BarManager.AllowQuickCustomization = False
        Me.buildHeader = New System.Text.StringBuilder
        Me.buildReportHeader(Me.buildHeader)
        ' addIssue rewrites _reportBodyText, so the memo assignment must come after it to show the
        ' stripped body.
        Me.addIssue(Me.buildHeader)
        Me.ReportMemo.Text = Me._reportBodyText
    End Sub

    Private Sub CancelDialogButton_Click(sender As Object, e As EventArgs) Handles CancelDialogButton.Click
        Me.DialogResult = DialogResult.Abort
        Me.Close()
    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Try
            Using saveFileDialog As New SaveFileDialog()
                saveFileDialog.Reset()
                saveFileDialog.Filter = LabelResources.GetResourceString13()
                saveFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                saveFileDialog.FileName = Me.makeReportFileName()
                saveFileDialog.OverwritePrompt = True
                If saveFileDialog.ShowDialog() = DialogResult.OK Then
                    ' Writes the header and body built at load, not the memo's current text, and
                    ' only after the user confirms a path; any exception shows in the message box
                    ' below.
                    File.WriteAllText(saveFileDialog.FileName, Me.buildHeader.ToString())
                End If
            End Using
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, MessageResources2.GetMessage50(), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub HeaderPanel_Paint(sender As Object, e As PaintEventArgs) Handles HeaderPanel.Paint

        Dim closeColor As Color = Color.FromArgb(255, 255, 0, 0)
        Dim maroonColor As Color = Color.Maroon

        Dim pnt0 As Point = New Point(0, 0)
        Dim pnt1 As Point = New Point(Me.HeaderPanel.Width, Me.HeaderPanel.Height)

        ' The gradient runs along the panel's diagonal, from maroon at the top-left corner to pure
        ' red at the bottom-right.
        Using lgb As LinearGradientBrush = New LinearGradientBrush(pnt0, pnt1, maroonColor, closeColor)
            e.Graphics.FillRectangle(lgb, 0, 0, Me.HeaderPanel.Width, Me.HeaderPanel.Height)
        End Using
    End Sub

    Private Sub buildReportHeader(CachedErrorText As System.Text.StringBuilder)
        CachedErrorText.AppendFormat(My.Resources.ErrorReportTitle + " ", Date.Now.ToString(My.Resources.ErrTimeFormat)).AppendLine()
        CachedErrorText.AppendFormat(My.Resources.ErrorReportTitle2 + " ", Application.ProductName, Application.ProductVersion).AppendLine()
        ' The second AppendLine leaves a blank line between the header and the report body.
        CachedErrorText.AppendFormat(My.Resources.ErrorReportTitle3, My.Computer.Info.OSFullName.Trim(), EnvironmentHelper.GetArchitectureInfo(), My.Computer.Info.OSVersion.ToString()).AppendLine().AppendLine()
    End Sub

    Private Sub addIssue(CachedErrorText As System.Text.StringBuilder)
        ' Removes every occurrence of the ErrIssueDescription resource text; the body must not be
        ' Nothing here.
        Me._reportBodyText = Me._reportBodyText.Replace(My.Resources.ErrIssueDescription, String.Empty)
        CachedErrorText.AppendLine(Me._reportBodyText)
    End Sub

    Private Function makeReportFileName() As String
        ' The file name comes from a caption format string filled with the current time in
        ' ErrLogTimeFormat.
        Return String.Format(CaptionResources.GetCaption(), Date.Now.ToString(My.Resources.ErrLogTimeFormat))
    End Function

    Protected Overrides ReadOnly Property ShowMode As FormShowMode
        Get
            Return FormShowMode.AfterInitialization
        End Get
    End Property

    Private _reportBodyText As String
    Private buildHeader As System.Text.StringBuilder
End Class

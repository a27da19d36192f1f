' Builds the application's about dialog. On load it centers itself and titles the window from a
' resource format string and the product name. It then locks layout and bar customization and
' fills a memo with resource text plus the current year. Next it styles the info tree and fills it
' with a fully expanded two-level hierarchy of product, assembly and OS details. The OK button
' closes with an OK result, and double-clicking the logo copies debug info about the executing
' assembly to the clipboard.
Imports System.Text
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports RENLAVO.Utilities
Imports DevExpress.Utils

Friend NotInheritable Class AboutDialog
    Protected Overrides ReadOnly Property ShowMode() As FormShowMode
        Get
            Return DevExpress.XtraEditors.FormShowMode.AfterInitialization
        End Get
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub

#Region "Event Handlers"
    Private Sub aboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterToParent()

        Text = String.Format(ResourceStrings.GetResourceString01(), ProductName)

        MainLayout.AllowCustomization = False

        BarManager.AllowCustomization = False
        BarManager.AllowQuickCustomization = False

        Dim sbInfo As New StringBuilder()
        sbInfo.AppendLine(ResourceStrings.GetResourceString38())
        sbInfo.AppendLine(ResourceStrings.GetResourceString20())
        ' AppendFormat is used here instead of AppendLine, so the memo text ends without a
        ' trailing newline; the resource format string receives the four-digit current year.
        sbInfo.AppendFormat(ResourceStrings.GetResourceString05(), Date.Now.ToString("yyyy"))

        InfoMemo.Text = sbInfo.ToString()

        ' Styling runs before UpdateTree so rows are added to an already configured tree; the
        ' state image indexes set in UpdateTree depend on the image list assigned in
        ' InitializeUIControls.
        InitializeUIControls()
        UpdateTree()
    End Sub

    Private Sub frmAbout_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The default cursor is restored once the form is first shown, after all load work has
        ' finished.
        Cursor = Cursors.Default
    End Sub

    Private Sub picLogo_DoubleClick(sender As Object, e As EventArgs) Handles LogoPictureBox.DoubleClick
        ' Any failure while building the debug info or writing to the clipboard is swallowed, so
        ' the double-click never surfaces an error.
        Try
            Dim debugInfo = EnvironmentHelper.GetDebugAppInfo(Reflection.Assembly.GetExecutingAssembly())
            Clipboard.SetText(debugInfo)
        Catch ex As Exception
            'Discard exception
        End Try
    End Sub
#End Region

    Private Sub InitializeUIControls()
        Try
            ' BeginUpdate and EndUpdate batch the option changes, and Finally ensures EndUpdate
            ' runs even if a setting throws, so the tree is not left in update mode.
            InfoTree.BeginUpdate()

            ' Setting MinWidth and Width to 160 with FixedWidth keeps the name column at 160
            ' pixels when the tree adjusts its column widths.
            NameColumn.MinWidth = 160
            NameColumn.Width = 160
            NameColumn.OptionsColumn.AllowSize = True
            NameColumn.OptionsColumn.FixedWidth = True

            InfoTree.OptionsBehavior.Editable = False
            InfoTree.OptionsBehavior.ReadOnly = True

            InfoTree.ColumnPanelRowHeight = 22

            InfoTree.OptionsView.ShowFilterPanelMode = DevExpress.XtraTreeList.ShowFilterPanelMode.Never

            ValueColumn.OptionsFilter.AllowFilter = False

            InfoTree.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.None
            InfoTree.OptionsSelection.EnableAppearanceFocusedCell = False

            InfoTree.OptionsView.ShowHorzLines = False
            InfoTree.OptionsView.ShowIndentAsRowStyle = True
            InfoTree.OptionsView.ShowIndicator = False
            InfoTree.OptionsView.ShowVertLines = False

            InfoTree.RowHeight = 21

            ' This supplies the images behind StateImageIndex in UpdateTree: index 0 marks the
            ' root and index 1 the OS row.
            InfoTree.StateImageList = SvgImages
        Finally
            InfoTree.EndUpdate()
        End Try
    End Sub

    Private Sub UpdateTree()
        ' Clearing first makes the method rebuild from scratch, so calling it again does not
        ' duplicate rows.
        InfoTree.Nodes.Clear()

        ' rootBranch is the single root; childBranch is reused for each child row.
        Dim rootBranch As TreeListNode = Nothing
        Dim childBranch As TreeListNode = Nothing

        'Aplication version
        rootBranch = InfoTree.AppendNode(Nothing, Nothing)

        rootBranch.SetValue(NameColumn, ResourceStrings.GetResourceString37())
        rootBranch.SetValue(ValueColumn, String.Empty)

        rootBranch.StateImageIndex = 0


        ' Product
        childBranch = InfoTree.AppendNode(Nothing, rootBranch)

        childBranch.SetValue(NameColumn, ResourceStrings.GetResourceString45())
        childBranch.SetValue(ValueColumn, AppStrings.ProductNameWithVersion)


        ' Assembly version
        childBranch = InfoTree.AppendNode(Nothing, rootBranch)

        childBranch.SetValue(NameColumn, ResourceStrings.GetResourceString02())
        childBranch.SetValue(ValueColumn, Application.ProductVersion)

        'Windows
        childBranch = InfoTree.AppendNode(Nothing, rootBranch)

        childBranch.SetValue(NameColumn, ResourceStrings.GetResourceString35())
        ' The value joins the trimmed OS name and the architecture text with a single space.
        childBranch.SetValue(ValueColumn, String.Format("{0} {1}", My.Computer.Info.OSFullName.Trim(), EnvironmentHelper.GetArchitectureInfo()))

        childBranch.StateImageIndex = 1

        ' By this point childBranch holds the OS node, so the OS version row nests under it. Keep
        ' this after the OS node is created.
        Dim osVerBranch As TreeListNode = InfoTree.AppendNode(Nothing, childBranch)

        osVerBranch.SetValue(NameColumn, ResourceStrings.GetResourceString53())
        osVerBranch.SetValue(ValueColumn, My.Computer.Info.OSVersion.ToString())

        ' Expanding runs after every append so both levels, including the nested OS version row,
        ' are visible.
        InfoTree.ExpandAll()
    End Sub

End Class

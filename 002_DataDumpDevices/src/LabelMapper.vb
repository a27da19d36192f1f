''' <summary>
''' Maps each of nine LabelKind values to a display string from its own MessageResources accessor.
''' Any other value, including an undefined enum number, falls to Case Else and yields String.Empty
''' rather than Nothing, so callers can use the result directly. Nothing is cached here: every call
''' asks the resource accessor again.
''' </summary>
Friend NotInheritable Class LabelMapper

    Public Shared Function GetLabel(type As LabelKind) As String
        Dim name As String
        Select Case type
            Case LabelKind.Address
                name = MessageResources.GetResourceString01()
            Case LabelKind.File
                name = MessageResources.GetResourceString02()
            Case LabelKind.ActiveTask
                name = MessageResources.GetResourceString03()
            Case LabelKind.Baseline
                name = MessageResources.GetResourceString04()

            Case LabelKind.Database
                name = MessageResources.GetResourceString05()
            Case LabelKind.Script
                name = MessageResources.GetResourceString06()
            Case LabelKind.Folder
                name = MessageResources.GetResourceString07()
            Case LabelKind.Registry
                name = MessageResources.GetResourceString08()
            Case LabelKind.Service
                name = MessageResources.GetResourceString09()

            Case Else
                name = String.Empty
        End Select

        Return name
    End Function
End Class

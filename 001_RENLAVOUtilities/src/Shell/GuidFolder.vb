' Pairs a Guid with a display name looked up through GuidMap.GetDisplayName when the object is
' built.
Namespace Shell
  <System.Diagnostics.DebuggerDisplay("Description = {Description}, ClsId = {ClsId}")>
  Public Class GuidFolder
    Private _clsId As Guid
    Private _description As String
    Public Sub New(id As Guid)
      ClsId = id
      ' Runs only in the constructor, so assigning ClsId later leaves Description unchanged.
      Description = GuidMap.GetDisplayName(id)
    End Sub
    Public Property ClsId As Guid
      Get
        Return _clsId
      End Get
      Set(value As Guid)
        _clsId = value
      End Set
    End Property

    Public Property Description As String
      Get
        Return _description
      End Get
      Set(value As String)
        _description = value
      End Set
    End Property
  End Class
End Namespace

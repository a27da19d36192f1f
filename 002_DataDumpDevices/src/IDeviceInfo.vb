''' <summary>
''' Read-only view of a device: IDs including a parent ID, drive, type, format, size and readiness,
''' with Bytes the only settable property.
''' </summary>
Friend Interface IDeviceInfo
    ReadOnly Property ID As Integer
    ReadOnly Property ParentID As Integer
    ReadOnly Property Drive As String
    ReadOnly Property Identity As String
    ReadOnly Property Type As String
    ReadOnly Property Format As String
    Property Bytes As Long
    ReadOnly Property Size As String
    ReadOnly Property DeviceID As String
    ReadOnly Property DeviceSortBy As String
    ReadOnly Property DeviceType As DeviceKind
    ReadOnly Property IsReady As Boolean
End Interface

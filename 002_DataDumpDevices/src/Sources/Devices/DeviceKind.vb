Namespace Global.DD.Sources.Devices

    ''' <summary>
    ''' The kind of a listed device. Its value is the index of its icon in DeviceDialog's image
    ''' collection.
    ''' </summary>
    Friend Enum DeviceKind
        Unknown
        Disk
        IdeDisk
        Volume
    End Enum

End Namespace

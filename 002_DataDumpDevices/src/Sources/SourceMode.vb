Namespace Global.DD.Sources

    ''' <summary>
    ''' States of a source, reported by SourceLoader and handled by the main form. The loader sends
    ''' Opening and Completed, the form handles Loading and Loaded, so each pair holds one value.
    ''' </summary>
    Friend Enum SourceMode As Integer
        Opening = 0
        Loading = Opening
        Completed = 1
        Loaded = Completed
        DeviceOpened = 2
        PathChanged = 3
        Failed = 4
    End Enum

End Namespace

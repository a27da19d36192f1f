Namespace Global.DD.Sources

    ''' <summary>
    ''' Kinds of data source. None = 0 is what an unset field of this type holds.
    ''' </summary>
    Friend Enum SourceType As Integer
        None = 0
        Unknown = 1
        ''' <summary>A plain disk image (.dd, .raw).</summary>
        Raw = 2
        ''' <summary>A raw image split in numbered files (.001, .002, ...).</summary>
        SplitRaw = 3
        ''' <summary>A plain image file of a volume or disc (.img, .iso).</summary>
        Image = 4
        ''' <summary>An EnCase (EWF, E01) image.</summary>
        EnCase = 5
        ''' <summary>An EnCase Ex01 (EWF2) image.</summary>
        Expert = 6
        ''' <summary>A zip archive holding an image.</summary>
        Archive = 7
        PhysicalDrive = 8
        BigFile = 9
    End Enum

End Namespace

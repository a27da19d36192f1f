''' <summary>
''' Gives the font family of the device dialog. The program ships no font file of its own, so
''' this is the system's sans-serif family.
''' </summary>
Friend NotInheritable Class FontsLoader

    Friend Shared Function GetEinfont() As FontFamily
        Return FontFamily.GenericSansSerif
    End Function

End Class

Namespace Global.DD.Sources

    ''' <summary>
    ''' The header of a section of an EWF segment file.
    ''' </summary>
    Friend Structure EvfSection
        ''' <summary>The section type, such as "header", "volume", "sectors" or "table".</summary>
        Public Name As String
        ''' <summary>Where the next section starts, from the start of the segment file.</summary>
        Public NextOffset As Long
        ''' <summary>The size of the section, its 76-byte header included.</summary>
        Public Length As Long
    End Structure

    ''' <summary>
    ''' The sections that end a walk through the segment files of an EWF image, as
    ''' EvfStream.GetEvfSectionType tells them by name. Other = 0 is every other section.
    ''' </summary>
    Friend Enum EvfSectionType As Integer
        Other = 0
        ''' <summary>
        ''' "next": the last section of every segment file but the last. The chunk tables of the
        ''' file are complete and the image goes on in the next segment file.
        ''' </summary>
        Table = 1
        ''' <summary>"hash": the MD5 of the media, just before "done".</summary>
        Hash = 2
        ''' <summary>"done": the last section of the last segment file.</summary>
        EvF = 3
    End Enum

End Namespace

Namespace Global.DD.Sources

    ''' <summary>
    ''' Naming schemes of the segment files of an image.
    ''' </summary>
    Friend Enum ImageType As Integer
        ''' <summary>EWF segments: .E01 to .E99, then .EAA to .EZZ, .FAA and on.</summary>
        Evf = 0
        ''' <summary>EWF segments still being written; named as Evf.</summary>
        EvfTemp = 1
        ''' <summary>EWF2 segments: .Ex01 to .Ex99, then .ExAA to .ExZZ, .EyAA and on.</summary>
        Ex01 = 2
        ''' <summary>EWF2 logical segments: .Lx01 to .Lx99, then .LxAA and on.</summary>
        L01 = 3
    End Enum

    Friend NotInheritable Class ExtensionHelper

        ''' <summary>
        ''' Returns the extension, with its dot, of segment file number segment (1 for the first).
        ''' From segment 100 on, the last two characters count from AA to ZZ, and each full round
        ''' moves the character before them on by one. For example, segment 101 of an Evf image is
        ''' .EAB and segment 776 is .FAA.
        ''' </summary>
        Public Shared Function GetFileExtension(segment As Integer, kind As ImageType) As String
            Dim prefix As String
            Select Case kind
                Case ImageType.Ex01 : prefix = "Ex"
                Case ImageType.L01 : prefix = "Lx"
                Case Else : prefix = "E"
            End Select

            If segment < 100 Then Return "." & prefix & segment.ToString("00")

            Dim index As Integer = segment - 100
            Dim lead As Char = ChrW(AscW(prefix(prefix.Length - 1)) + index \ 676)
            Return "." & prefix.Substring(0, prefix.Length - 1) & lead & ChrW(65 + (index \ 26) Mod 26) & ChrW(65 + index Mod 26)
        End Function

    End Class

End Namespace

Imports DD.Sources

''' <summary>
''' Module fields initialise in textual order on first use, so a value that reads another field must
''' be declared after it.
''' </summary>
Friend Module AppStrings

    ''' <summary>
    ''' Parts join in this fixed order, with 03 placed between 11 and 12.
    ''' </summary>
    Friend Banner As String = LabelResources.GetResourceString01() & LabelResources.GetResourceString02() & LabelResources.GetResourceString04() & LabelResources.GetResourceString05() & LabelResources.GetResourceString06() & LabelResources.GetResourceString07() & LabelResources.GetResourceString08() & LabelResources.GetResourceString09() & LabelResources.GetResourceString10() & LabelResources.GetResourceString11() & LabelResources.GetResourceString03() & LabelResources.GetResourceString12()

    ''' <summary>
    ''' String.Join places the decoded separator between Major and Minor only, so Build and Revision
    ''' never appear; version 3.7 gives "3", separator, "7".
    ''' </summary>
    Friend VersionText As String = String.Join(StringDecoder.Decode(1691303775), My.Application.Info.Version.Major, My.Application.Info.Version.Minor)

    ''' <summary>
    ''' This reads VersionText, so it must stay below that field; moved above it, the joined version
    ''' would come out empty.
    ''' </summary>
    Friend ProductNameWithVersion As String = Application.ProductName & StringDecoder.Decode(1691303767) & VersionText

    ''' <summary>
    ''' Application.ProductVersion supplies the full version string rather than the Major and Minor
    ''' pair.
    ''' </summary>
    Friend ProductNameWithFullVersion As String = Application.ProductName & StringDecoder.Decode(1691303767) & Application.ProductVersion

    ''' <summary>
    ''' The alpha of 255 makes both greys fully opaque; 150 per channel is the lighter and 64 the
    ''' darker.
    ''' </summary>
    Friend LightGrayColor As Color = Color.FromArgb(255, 150, 150, 150)

    Friend DarkGrayColor As Color = Color.FromArgb(255, 64, 64, 64)
End Module

Friend NotInheritable Class FileNameHelper
    ''' <summary>
    ''' BigFile sources keep the whole name with three decoded texts removed; every other kind is
    ''' reduced to a bare file name.
    ''' </summary>
    Friend Shared Function GetDisplayName(ByVal fileName As String, ByVal kind As SourceType, ByVal offset As Long, ByVal length As Long) As String
        If kind = SourceType.BigFile Then
            ' fileName must not be Nothing here. Each Replace removes every occurrence; the second
            ' text removed is the VersionText separator.
            Return fileName.Replace(StringDecoder.Decode(1691303300), String.Empty).Replace(StringDecoder.Decode(1691303775), String.Empty).Replace(StringDecoder.Decode(1691303324), String.Empty)
        Else
            ' The folder and only the last extension are dropped, so "C:\data\dump.tar.gz" gives
            ' "dump.tar".
            Return IO.Path.GetFileNameWithoutExtension(fileName)
        End If
    End Function
End Class

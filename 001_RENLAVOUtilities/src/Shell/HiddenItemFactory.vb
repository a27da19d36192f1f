Imports RENLAVO.Utilities.Shell
Imports System.Text

Namespace Shell
    ''' <summary>
    ''' Maps a hidden block ID to the class that decodes it. It has only shared members, so the
    ''' constructor is private.
    ''' </summary>
    Public NotInheritable Class HiddenItemFactory
        ''' <summary>
        ''' Turns a hidden block's ID into a decoder object. GetHiddenItem reads the ID once, picks
        ''' a HiddenItem subclass in a single Select Case, and constructs it with the same ID object
        ''' and encoding the caller passed. Nothing is kept between calls, so call order does not
        ''' matter and each call returns a new object.
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <summary>
        ''' Every decoder receives the same encoding, which is used where ANSI strings are read. IDs
        ''' without a case get HiddenItemUnknown, so an unlisted block still yields an object.
        ''' </summary>
        Public Shared Function GetHiddenItem(hiddenItemId As HiddenItemId, encoding As Encoding) As HiddenItem

            ' Only the Id value picks the branch, but the whole hiddenItemId is handed to the
            ' chosen constructor. Neither argument is checked here, so an encoding of Nothing
            ' reaches the decoder unchanged.
            Select Case hiddenItemId.Id
                Case HiddenId.Empty : Return New HiddenItemEmpty(hiddenItemId, encoding)
                Case HiddenId.UrlFragment : Return New HiddenItemUrlFragment(hiddenItemId, encoding)
                Case HiddenId.UrlQuery : Return New HiddenItemUrlQuery(hiddenItemId, encoding)
                Case HiddenId.Juntion : Return New HiddenItemJunction(hiddenItemId, encoding)
                Case HiddenId.IdFolderEx : Return New HiddenItemFolderEx(hiddenItemId, encoding)
                Case HiddenId.DocFindData : Return New HiddenItemDocFindData(hiddenItemId, encoding)
                Case HiddenId.Personalized : Return New HiddenItemPersonalized(hiddenItemId, encoding)
                ' The member Recycle2 goes to HiddenItemRecycle, while RecycleBinData and
                ' RecycleBinOriginal each have their own class. A new enum member needs its own
                ' Case here, or it falls to the Else branch.
                Case HiddenId.Recycle2 : Return New HiddenItemRecycle(hiddenItemId, encoding)
                Case HiddenId.RecycleBinData : Return New HiddenItemRecycleBinData(hiddenItemId, encoding)
                Case HiddenId.RecycleBinOriginal : Return New HiddenItemRecycleBinOriginal(hiddenItemId, encoding)
                Case HiddenId.ParentFolder : Return New HiddenItemParentFolder(hiddenItemId, encoding)
                Case HiddenId.StartPaneData : Return New HiddenItemStartPaneData(hiddenItemId, encoding)
                Case HiddenId.NavigateMarker : Return New HiddenItemNavigateMarker(hiddenItemId, encoding)
                ' Members named BeefXXXX map to classes named by the last two hex digits of the
                ' member name. For example, Beef000E maps to HiddenItem0E and Beef002C to
                ' HiddenItem2C. Uri and FileAttributes sit in this run with descriptive class
                ' names.
                Case HiddenId.Beef000E : Return New HiddenItem0E(hiddenItemId, encoding)
                Case HiddenId.Beef0010 : Return New HiddenItem10(hiddenItemId, encoding)
                Case HiddenId.Beef0013 : Return New HiddenItem13(hiddenItemId, encoding)
                Case HiddenId.Uri : Return New HiddenItemUri(hiddenItemId, encoding)
                Case HiddenId.Beef0016 : Return New HiddenItem16(hiddenItemId, encoding)
                Case HiddenId.Beef0017 : Return New HiddenItem17(hiddenItemId, encoding)
                Case HiddenId.Beef0019 : Return New HiddenItem19(hiddenItemId, encoding)
                Case HiddenId.Beef001A : Return New HiddenItem1A(hiddenItemId, encoding)
                Case HiddenId.Beef001B : Return New HiddenItem1B(hiddenItemId, encoding)
                Case HiddenId.Beef001D : Return New HiddenItem1D(hiddenItemId, encoding)
                Case HiddenId.Beef001E : Return New HiddenItem1E(hiddenItemId, encoding)
                Case HiddenId.Beef0021 : Return New HiddenItem21(hiddenItemId, encoding)
                Case HiddenId.Beef0024 : Return New HiddenItem24(hiddenItemId, encoding)
                Case HiddenId.Beef0025 : Return New HiddenItem25(hiddenItemId, encoding)
                Case HiddenId.Beef0026 : Return New HiddenItem26(hiddenItemId, encoding)
                Case HiddenId.Beef0027 : Return New HiddenItem27(hiddenItemId, encoding)
                Case HiddenId.FileAttributes : Return New HiddenItemFileAttributes(hiddenItemId, encoding)
                Case HiddenId.Beef002B : Return New HiddenItem2B(hiddenItemId, encoding)
                Case HiddenId.Beef002C : Return New HiddenItem2C(hiddenItemId, encoding)
                ' This branch catches every remaining value, including values outside the listed
                ' members, so each path that completes returns an object rather than Nothing.
                Case Else
                    Return New HiddenItemUnknown(hiddenItemId, encoding)
            End Select

            Return Nothing
        End Function
    End Class
End Namespace

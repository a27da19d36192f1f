' Defines untyped enumeration contracts and typed ones layered on them, plus a change callback and
' a storage entry that is read from a stream.
Imports System.Runtime.CompilerServices

Friend Interface IItemNotifier
    Sub OnItemChanged()
End Interface

Friend Interface IEnumerableHost
    Function GetEnumeratorObject() As IEnumeratorBase
End Interface

Friend Interface IEnumeratorBase
    Function MoveNext() As Boolean
    Function CurrentObject() As Object
    Sub ResetEnumerator()
End Interface

Friend Interface IItemEnumerator(Of T)
    Inherits IEnumeratorBase, IItemNotifier

    ''' <summary>
    ''' Shadows replaces the untyped CurrentObject with a T result of the same name. SpecialName
    ''' sets the specialname metadata flag on it.
    ''' </summary>
    <SpecialName>
    Shadows Function CurrentObject() As T
End Interface

Friend Interface IItemEnumerable(Of T)
    Inherits IEnumerableHost

    ''' <summary>
    ''' The typed enumerator also carries OnItemChanged through IItemNotifier, alongside the untyped
    ''' GetEnumeratorObject inherited from IEnumerableHost.
    ''' </summary>
    Function GetEnumerator() As IItemEnumerator(Of T)
End Interface

Friend Interface IStorageEntry
    ReadOnly Property ChildID As Integer
    ReadOnly Property CLSID As Guid
    ReadOnly Property ColorFlag As RENLAVO.Utilities.OLE.DEColor
    ReadOnly Property DateCreated As DateTime
    ReadOnly Property DateModified As DateTime
    ReadOnly Property IsPropertySet As Boolean
    ReadOnly Property LeftSiblingID As Integer
    ReadOnly Property Name As String
    ReadOnly Property RightSiblingID As Integer
    ReadOnly Property SectorID As Integer
    ReadOnly Property State As Integer
    ReadOnly Property StreamLength As Long
    Sub Read(stream As IO.Stream)
    Function GetPropertySetName() As String
End Interface

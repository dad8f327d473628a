' Contract for a view that a host loads, refreshes, shows or hides and unloads, and that reports
' user clicks back through events.
Imports System.Windows

Public Interface ISelection
    Event ClickClose()
    Event ClickEdit()
    Event ClickItemListUrl(url As List(Of String))
    Event ClickItemUrl(url As String)
    Event ClickItem(parentiD As Guid)
    Event ClickItemLong(parentiD As Long)
    Property Hidden As Boolean
    Property UniqueIdentifier As Guid
    Sub Load()
    Sub Refresh()
    Sub SetFocusText()
    Sub SetVisibility(VisState As Visibility)

    Sub Unload()


End Interface

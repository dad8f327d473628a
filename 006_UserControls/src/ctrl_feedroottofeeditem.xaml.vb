' Shows feed roots and their items as a master-detail pair of grids. The constructor binds both
' grids and selects the first root; each root selection refilters the item grid to that root, and
' link clicks from either grid are re-raised as this control's NavigateClick.
Imports System.Data.SqlClient
Imports Crm
Imports FeedDesigner

Partial Public Class MasterDetail_RssFeedRoot
    Property IdealHeight As Integer
    Property IdealWidht As Integer


    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BindData()


    End Sub
    Sub BindData()

        Dim Record As New ClsRssFeedRoot

        DataGridRssFeedRoot.RssFeedRoot = Record
        DataGridRssFeedRoot.BindData()


        Dim RecordItem As New ClsRssFeedItem

        DataGridRssFeedItem.RssFeedItem = RecordItem
        DataGridRssFeedItem.BindData()
        DataGridRssFeedRoot.SelectFirstRow()

    End Sub

    ''' <summary>
    ''' Clears the item list before filtering so only the selected root's items show, and stores the
    ''' root id as the item grid's default RssFeedRootID value.
    ''' </summary>
    Private Sub DataGridRssFeedRoot_SelectionChanged(RssFeedRootID As Long) Handles DataGridRssFeedRoot.SelectionChanged
        DataGridRssFeedItem.RssFeedItem.ResetList()
        DataGridRssFeedItem.BindDataFilter("RssFeedRootID = '" & Trim(RssFeedRootID.ToString) & "'")
        DataGridRssFeedItem.DefaulValues("RssFeedRootID") = RssFeedRootID

    End Sub

    Private Sub MasterDetail_Contacts_SizeChanged(sender As System.Object, e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

        Try


        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Carries link clicks from both grids to the host unchanged.
    ''' </summary>
    Event NavigateClick(url As String, name As String, uniqueIdentifier As String, Parent As String, confirmation As Boolean)

    Public Sub clickUrl(url As String, name As String, uniqueIdentifier As String, Parent As String, confirmation As Boolean) Handles DataGridRssFeedItem.NavigateClick
        RaiseEvent NavigateClick(url, name, uniqueIdentifier, Parent, confirmation)
    End Sub


    Public Sub clickUrl2(url As String, name As String, uniqueIdentifier As String, Parent As String, confirmation As Boolean) Handles DataGridRssFeedRoot.NavigateClick
        RaiseEvent NavigateClick(url, name, uniqueIdentifier, Parent, confirmation)
    End Sub

End Class

''' <summary>
''' List of the feed builder roots to pick from (ScrRssFeedRootSelection). Its key is a number,
''' so a pick raises ClickItemLong.
''' </summary>
Public Class CtrlRssFeedRootSelection
    Inherits CtrlSelectionList

    Public Sub New()
        MyBase.New("RssFeedRootID", "title", "Feed", False)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsRssFeedRoot
        If ConnectionString <> "" Then
            Records.ConnectionStringDatabase = ConnectionString
        End If
        Return Records.GetListRssFeedRoot(Criteria)
    End Function

    ''' <summary>
    ''' The key of the selected row, or 0 when none is selected.
    ''' </summary>
    Public Function GetRssFeedRootID() As Long
        If IsItemSelected() Then
            Return CLng(SelectedID())
        End If
        Return 0
    End Function
End Class

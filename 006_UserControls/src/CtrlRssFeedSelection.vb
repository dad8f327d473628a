''' <summary>
''' List of the RSS feeds to pick from (ScrRssFeedSelection).
''' </summary>
Public Class CtrlRssFeedSelection
    Inherits CtrlSelectionList

    Public Sub New()
        MyBase.New("RssFeedID", "Name", "Feed", True)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsRssFeed
        If ConnectionString <> "" Then
            Records.ConnectionStringDatabase = ConnectionString
        End If
        Return Records.GetListRssFeed(Criteria)
    End Function

    ''' <summary>
    ''' The key of the selected row, or Guid.Empty when none is selected.
    ''' </summary>
    Public Function GetRssFeedID() As System.Guid
        If IsItemSelected() Then
            Return CType(SelectedID(), System.Guid)
        End If
        Return System.Guid.Empty
    End Function
End Class

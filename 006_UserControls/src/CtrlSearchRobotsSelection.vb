''' <summary>
''' Side panel and list of the search robots to pick from (ScrSearchRobotsSelection).
''' </summary>
Public Class CtrlSearchRobotsSelection
    Inherits CtrlSelectionList

    Public Sub New()
        MyBase.New("SearchRobotsID", "Name", "Search", True)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsSearchRobots
        If ConnectionString <> "" Then
            Records.ConnectionStringDatabase = ConnectionString
        End If
        Return Records.GetListSearchRobots(Criteria)
    End Function

    ''' <summary>
    ''' The key of the selected row, or Guid.Empty when none is selected.
    ''' </summary>
    Public Function GetSearchRobotsID() As System.Guid
        If IsItemSelected() Then
            Return CType(SelectedID(), System.Guid)
        End If
        Return System.Guid.Empty
    End Function
End Class

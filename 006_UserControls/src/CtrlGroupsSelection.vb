''' <summary>
''' List of the groups to pick from (ScrGroupsSelection).
''' </summary>
Public Class CtrlGroupsSelection
    Inherits CtrlSelectionList

    Public Sub New()
        MyBase.New("GroupID", "GroupName", "Group", False)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsGroups
        If ConnectionString <> "" Then
            Records.ConnectionStringDatabase = ConnectionString
        End If
        Return Records.GetListGroups(Criteria)
    End Function

    ''' <summary>
    ''' The key of the selected row, or Guid.Empty when none is selected.
    ''' </summary>
    Public Function GetGroupID() As System.Guid
        If IsItemSelected() Then
            Return CType(SelectedID(), System.Guid)
        End If
        Return System.Guid.Empty
    End Function
End Class

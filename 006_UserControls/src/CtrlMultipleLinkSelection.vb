''' <summary>
''' Side panel and list of the favourite groups (multiple links) to pick from
''' (ScrMultipleLinkSelection).
''' </summary>
Public Class CtrlMultipleLinkSelection
    Inherits CtrlSelectionList

    Public Sub New()
        MyBase.New("MutipleLinkID", "Name", "Group", False)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsMultipleLink
        If ConnectionString <> "" Then
            Records.ConnectionStringDatabase = ConnectionString
        End If
        Return Records.GetListMultipleLink(Criteria)
    End Function

    ''' <summary>
    ''' The key of the selected row, or Guid.Empty when none is selected.
    ''' </summary>
    Public Function GetMutipleLinkID() As System.Guid
        If IsItemSelected() Then
            Return CType(SelectedID(), System.Guid)
        End If
        Return System.Guid.Empty
    End Function
End Class

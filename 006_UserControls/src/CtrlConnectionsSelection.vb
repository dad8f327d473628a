''' <summary>
''' List of the database connections to pick from (ScrConnectionsSelection).
''' </summary>
Public Class CtrlConnectionsSelection
    Inherits CtrlSelectionList

    Public Sub New()
        MyBase.New("ConnectionID", "Name", "Connection", False)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsConnections
        If ConnectionString <> "" Then
            Records.ConnectionStringDatabase = ConnectionString
        End If
        Return Records.GetListConnections(Criteria)
    End Function

    ''' <summary>
    ''' The key of the selected row, or Guid.Empty when none is selected.
    ''' </summary>
    Public Function GetConnectionID() As System.Guid
        If IsItemSelected() Then
            Return CType(SelectedID(), System.Guid)
        End If
        Return System.Guid.Empty
    End Function
End Class

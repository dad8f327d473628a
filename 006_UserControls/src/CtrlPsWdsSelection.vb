''' <summary>
''' List of the stored passwords to pick from (ScrPsWdsSelection).
''' </summary>
Public Class CtrlPsWdsSelection
    Inherits CtrlSelectionList

    Public Sub New()
        MyBase.New("PsWdID", "PassWordName", "Password", False)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsPsWds
        If ConnectionString <> "" Then
            Records.ConnectionStringDatabase = ConnectionString
        End If
        Return Records.GetListPsWds(Criteria)
    End Function

    ''' <summary>
    ''' The key of the selected row, or Guid.Empty when none is selected.
    ''' </summary>
    Public Function GetPsWdID() As System.Guid
        If IsItemSelected() Then
            Return CType(SelectedID(), System.Guid)
        End If
        Return System.Guid.Empty
    End Function
End Class

''' <summary>
''' List of the browsers to pick from (ScrBrowsersSelection).
''' </summary>
Public Class CtrlBrowsersSelection
    Inherits CtrlSelectionList

    Public Sub New()
        MyBase.New("BrowserID", "BrowserName", "Browser", False)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsBrowsers(ConnectionString)
        Return Records.GetListBrowsers(Criteria)
    End Function

    ''' <summary>
    ''' The key of the selected row, or Guid.Empty when none is selected.
    ''' </summary>
    Public Function GetBrowserID() As System.Guid
        If IsItemSelected() Then
            Return CType(SelectedID(), System.Guid)
        End If
        Return System.Guid.Empty
    End Function
End Class

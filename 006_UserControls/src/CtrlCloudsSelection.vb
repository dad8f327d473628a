''' <summary>
''' Side panel and list of the clouds to pick from (ScrCloudsSelection).
''' </summary>
Public Class CtrlCloudsSelection
    Inherits CtrlSelectionList

    Public Sub New()
        MyBase.New("CloudID", "Name", "Clouds", True)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsClouds
        If ConnectionString <> "" Then
            Records.ConnectionStringDatabase = ConnectionString
        End If
        Return Records.GetListClouds(Criteria)
    End Function

    ''' <summary>
    ''' The key of the selected row, or Guid.Empty when none is selected.
    ''' </summary>
    Public Function GetCloudID() As System.Guid
        If IsItemSelected() Then
            Return CType(SelectedID(), System.Guid)
        End If
        Return System.Guid.Empty
    End Function
End Class

''' <summary>
''' Side panel of the maps.
''' </summary>
Public Class CtrlMapSelection
    Inherits CtrlSelectionList

    ''' <summary>
    ''' Map is the key column, Name is shown and sorted on, and True lets the base class filter out
    ''' rows marked Hidden.
    ''' </summary>
    Public Sub New()
        MyBase.New("MapID", "Name", "Map", True)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsMap
        ' Only a non-empty ConnectionString replaces the connection that ClsMap was created with.
        If ConnectionString <> "" Then
            Records.ConnectionStringDatabase = ConnectionString
        End If
        Return Records.GetListMap(Criteria)
    End Function
End Class

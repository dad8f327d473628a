''' <summary>
''' Side panel of the favourites.
''' </summary>
Public Class CtrlFavoritesSelection
    Inherits CtrlSelectionList

    Public Sub New()
        MyBase.New("FavoriteID", "Name", "Favorite", True)
    End Sub

    ''' <summary>
    ''' Builds the favourites list through a new Crm.ClsFavorites, passing Criteria on unchanged.
    ''' </summary>
    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsFavorites
        ' An empty ConnectionString leaves Records on the connection it was created with.
        If ConnectionString <> "" Then
            Records.ConnectionStringDatabase = ConnectionString
        End If
        Return Records.GetListFavorites(Criteria)
    End Function
End Class

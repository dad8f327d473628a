' Window that wraps the FavoritesDetail control to create or edit one favorite, reporting the
' result through Tag and FavoriteID. The caller supplies Favorites, plus DefaulValues for new
' records, then calls StatusAddNew or StatusUpdate to put the control in that mode. When the
' control raises its OK or cancel event the window hides itself, with Tag set to "OK" or "CANCEL";
' Escape counts as cancel.
Imports System.Windows

Partial Public Class ScrFavoritesDetail
    Inherits Window
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    Public DefaulValues As New Hashtable
    Private _ConnectionString As String
    Private _Favorites As Crm.ClsFavorites
    Private status As mode
    Private _FavoriteID As System.Guid = Nothing

    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        setscreen()
    End Sub
    ''' <summary>
    ''' Derives the window size from the control's size, so 500 by 300 becomes 515 by 325; it is
    ''' called from the constructor once InitializeComponent has created the control.
    ''' </summary>
    Public Sub setscreen()
        Me.Width = FavoritesDetail.Width + 15
        Me.Height = FavoritesDetail.Height + 25

    End Sub
    Public Property Favorites() As Crm.ClsFavorites
        Get
            Return _Favorites
        End Get
        Set(ByVal value As Crm.ClsFavorites)
            _Favorites = value
        End Set
    End Property
    ''' <summary>
    ''' The update path passes only Favorites, not DefaulValues, before ShowForUpdate is given the
    ''' ID.
    ''' </summary>
    Public Sub StatusUpdate(ByVal FavoriteID As Guid)
        FavoritesDetail.Favorites = _Favorites
        FavoritesDetail.ShowForUpdate(FavoriteID)
    End Sub
    Public Sub StatusAddNew()
        status = mode.Addnew
        FavoritesDetail.Favorites = _Favorites
        FavoritesDetail.DefaulValues = DefaulValues
        FavoritesDetail.ShowForAddNew()
    End Sub
    Private Enum mode
        Update = 1
        Addnew = 2
    End Enum
    Public Property FavoriteID() As Guid
        Get
            Return _FavoriteID
        End Get
        Set(ByVal value As Guid)
            _FavoriteID = value
        End Set
    End Property
    ''' <summary>
    ''' The reported ID is stored before Tag and Hide, so it is ready once the caller sees "OK".
    ''' </summary>
    Private Sub FavoritesDetail_HideScreenOk(ByVal FavoriteID As System.Guid) Handles FavoritesDetail.HideScreenOk
        _FavoriteID = FavoriteID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub FavoritesDetail_HideScreenCancel() Handles FavoritesDetail.HideScreenCancel
        CancelClick()
    End Sub
    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub
    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                FavoritesDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                FavoritesDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property
    ''' <summary>
    ''' Only Escape leads to an action, and it is treated the same as the control's cancel.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Input.Key.Escape Then
            CancelClick()
        End If
        If e.Key = Input.Key.Escape Then

        End If
    End Sub
End Class

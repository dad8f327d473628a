' Hosts the SearchFeedDetail editor for a single search feed and passes the caller's data to it. A
' caller sets SearchFeed, and for new records DefaulValues, then calls StatusUpdate or
' StatusAddNew, which give the object to the inner control before it shows its form. When the
' inner control raises its OK event, the returned ID is stored in SearchFeedID and Tag becomes
' "OK". The inner control's cancel event and Escape set Tag to "CANCEL" instead. In both cases the
' host then hides itself, and the caller reads Tag and SearchFeedID.
Partial Public Class ScrSearchFeedDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Handed to the inner control only in StatusAddNew, as the same Hashtable object, so entries
    ''' must be added before that call.
    ''' </summary>
    Public DefaulValues As New Hashtable

    Private _ConnectionString As String
    Private _SearchFeed As Crm.ClsSearchFeed
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As ScrSearchFeedDetail.Mode

    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        setscreen()

    End Sub
    ''' <summary>
    ''' Uses the inner control's set Width and Height, not its rendered size, e.g. 600 by 400 gives
    ''' 615 by 425.
    ''' </summary>
    Public Sub setscreen()
        Me.Width = SearchFeedDetail.Width + 15
        Me.Height = SearchFeedDetail.Height + 25

    End Sub

    Public Property SearchFeed() As Crm.ClsSearchFeed
        Get
            Return _SearchFeed
        End Get
        Set(ByVal Value As Crm.ClsSearchFeed)
            _SearchFeed = Value
        End Set
    End Property

    ''' <summary>
    ''' SearchFeed must already be set, because it is copied to the inner control before
    ''' ShowForUpdate loads the given ID.
    ''' </summary>
    Public Sub StatusUpdate(ByVal SearchFeedID As System.Guid)
        SearchFeedDetail.SearchFeed = SearchFeed
        SearchFeedDetail.ShowForUpdate(SearchFeedID)
    End Sub

    ''' <summary>
    ''' Unlike StatusUpdate, this also passes DefaulValues to the inner control.
    ''' </summary>
    Public Sub StatusAddNew()
        status = Mode.Addnew
        SearchFeedDetail.SearchFeed = SearchFeed
        SearchFeedDetail.DefaulValues = DefaulValues
        SearchFeedDetail.ShowForAddNew()

    End Sub
    Private _SearchFeedID As New System.Guid
    Public Property SearchFeedID() As System.Guid
        Get
            Return _SearchFeedID
        End Get
        Set(ByVal Value As System.Guid)
            _SearchFeedID = Value
        End Set
    End Property

    ''' <summary>
    ''' The ID arrives from the inner control and is kept so the caller can read it after the hide,
    ''' together with Tag "OK".
    ''' </summary>
    Private Sub SearchFeedDetail_HideScreenOk(ByVal SearchFeedID As System.Guid) Handles SearchFeedDetail.HideScreenOk
        _SearchFeedID = SearchFeedID
        Me.Tag = "OK"
        Hide()
    End Sub
    Private Sub SearchFeedDetail_HideScreenCancel() Handles SearchFeedDetail.HideScreenCancel
        CancelClick()
    End Sub

    ''' <summary>
    ''' Leaves SearchFeedID as it was, so callers should test Tag before reading the ID.
    ''' </summary>
    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Hide()
    End Sub
    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal Value As Boolean)
            ' The inner BtnNew changes right away; Hidden keeps its layout space.
            If Value Then
                SearchFeedDetail.BtnNew.Visibility = Visibility.Hidden
            Else
                SearchFeedDetail.BtnNew.Visibility = Visibility.Visible
            End If
            _HideSaveAndNew = Value
        End Set
    End Property
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        If e.Key = Input.Key.Escape Then
            CancelClick()
        End If
        If e.Key = Input.Key.Escape Then

        End If
    End Sub
End Class

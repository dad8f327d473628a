' Hosts the SearchRobotsDetail editor for a single search-robots record and passes the caller's
' data to it. A caller sets SearchRobots, and for new records DefaulValues, then calls
' StatusUpdate or StatusAddNew, which give the object to the inner control before it shows its
' form. When the inner control raises its OK event, the returned ID is stored in SearchRobotsID
' and Tag becomes "OK". The inner control's cancel event and the Escape key set Tag to "CANCEL".
' In both cases the host then hides itself, and the caller reads Tag and SearchRobotsID.
Partial Public Class ScrSearchRobotsDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    ''' <summary>
    ''' The same Hashtable object goes to the inner control, and only in StatusAddNew, so fill it
    ''' before that call.
    ''' </summary>
    Public DefaulValues As New Hashtable

    Private _ConnectionString As String
    Private _SearchRobots As Crm.ClsSearchRobots
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As ScrSearchRobotsDetail.Mode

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
    ''' Sized once from the inner control's set Width and Height plus 15 and 25, e.g. 500 by 300
    ''' gives 515 by 325.
    ''' </summary>
    Public Sub setscreen()
        Me.Width = SearchRobotsDetail.Width + 15
        Me.Height = SearchRobotsDetail.Height + 25

    End Sub

    Public Property SearchRobots() As Crm.ClsSearchRobots
        Get
            Return _SearchRobots
        End Get
        Set(ByVal Value As Crm.ClsSearchRobots)
            _SearchRobots = Value
        End Set
    End Property

    ''' <summary>
    ''' SearchRobots must be set beforehand; it is copied to the inner control before ShowForUpdate
    ''' loads the given ID.
    ''' </summary>
    Public Sub StatusUpdate(ByVal SearchRobotsID As System.Guid)
        SearchRobotsDetail.SearchRobots = SearchRobots
        SearchRobotsDetail.ShowForUpdate(SearchRobotsID)
    End Sub

    ''' <summary>
    ''' Also passes DefaulValues, which StatusUpdate does not.
    ''' </summary>
    Public Sub StatusAddNew()
        status = Mode.Addnew
        SearchRobotsDetail.SearchRobots = SearchRobots
        SearchRobotsDetail.DefaulValues = DefaulValues
        SearchRobotsDetail.ShowForAddNew()

    End Sub
    Private _SearchRobotsID As New System.Guid
    Public Property SearchRobotsID() As System.Guid
        Get
            Return _SearchRobotsID
        End Get
        Set(ByVal Value As System.Guid)
            _SearchRobotsID = Value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the inner control's ID for the caller, who reads it after the hide together with Tag
    ''' "OK".
    ''' </summary>
    Private Sub SearchRobotsDetail_HideScreenOk(ByVal SearchRobotsID As System.Guid) Handles SearchRobotsDetail.HideScreenOk
        _SearchRobotsID = SearchRobotsID
        Me.Tag = "OK"
        Hide()
    End Sub
    Private Sub SearchRobotsDetail_HideScreenCancel() Handles SearchRobotsDetail.HideScreenCancel
        CancelClick()
    End Sub

    ''' <summary>
    ''' SearchRobotsID is not cleared here, so the Tag value decides whether the ID is meaningful.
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
            ' Applied to the inner BtnNew at once; Hidden keeps its layout space.
            If Value Then
                SearchRobotsDetail.BtnNew.Visibility = Visibility.Hidden
            Else
                SearchRobotsDetail.BtnNew.Visibility = Visibility.Visible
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

''' <summary>
''' Dialog around CtrlRssFeedItemDetail. Assign RssFeedItem (and DefaulValues for a new record),
''' call StatusAddNew or StatusUpdate, then ShowDialog. Afterwards Tag is "OK" or "CANCEL", and
''' RssFeedItemID holds the saved record's key after "OK". The window is hidden, not closed, so
''' these stay readable.
''' </summary>
Partial Public Class ScrRssFeedItemDetail
    Inherits System.Windows.Window

    Public DefaulValues As New Hashtable

    Private _RssFeedItem As Crm.ClsRssFeedItem
    Public Property RssFeedItem() As Crm.ClsRssFeedItem
        Get
            Return _RssFeedItem
        End Get
        Set(ByVal value As Crm.ClsRssFeedItem)
            _RssFeedItem = value
        End Set
    End Property

    ''' <summary>
    ''' RssFeedItem must be assigned first, because it is handed to the control here.
    ''' </summary>
    Public Sub StatusUpdate(ByVal RssFeedItemID As Long)
        RssFeedItemDetail.RssFeedItem = RssFeedItem
        RssFeedItemDetail.ShowForUpdate(RssFeedItemID)
    End Sub

    Public Sub StatusAddNew()
        RssFeedItemDetail.RssFeedItem = RssFeedItem
        ' Default values are passed on only when adding a new record.
        RssFeedItemDetail.DefaulValues = DefaulValues
        RssFeedItemDetail.ShowForAddNew()
    End Sub

    Private _RssFeedItemID As Long
    Public Property RssFeedItemID() As Long
        Get
            Return _RssFeedItemID
        End Get
        Set(ByVal value As Long)
            _RssFeedItemID = value
        End Set
    End Property

    Private Sub RssFeedItemDetail_HideScreenOk(ByVal RssFeedItemID As Long) Handles RssFeedItemDetail.HideScreenOk
        _RssFeedItemID = RssFeedItemID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub RssFeedItemDetail_HideScreenCancel() Handles RssFeedItemDetail.HideScreenCancel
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
            ' Hidden, not Collapsed, so the button keeps its place in the layout.
            If value = True Then
                RssFeedItemDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                RssFeedItemDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    ''' <summary>
    ''' Escape cancels the same way as the control's own cancel.
    ''' </summary>
    Private Sub Window_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If
    End Sub

End Class

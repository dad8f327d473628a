''' <summary>
''' Dialog around CtrlRssFeedDetail. Assign RssFeed (and DefaulValues for a new record), call
''' StatusAddNew or StatusUpdate, then ShowDialog. Afterwards Tag is "OK" or "CANCEL", and RssFeedID
''' holds the saved record's key after "OK". The window is hidden, not closed, so these stay
''' readable.
''' </summary>
Partial Public Class ScrRssFeedDetail
    Inherits System.Windows.Window

    Public DefaulValues As New Hashtable

    Private _RssFeed As Crm.ClsRssFeed
    Public Property RssFeed() As Crm.ClsRssFeed
        Get
            Return _RssFeed
        End Get
        Set(ByVal value As Crm.ClsRssFeed)
            _RssFeed = value
        End Set
    End Property

    ''' <summary>
    ''' RssFeed must be assigned first, because it is handed to the control here.
    ''' </summary>
    Public Sub StatusUpdate(ByVal RssFeedID As Guid)
        RssFeedDetail.RssFeed = RssFeed
        RssFeedDetail.ShowForUpdate(RssFeedID)
    End Sub

    Public Sub StatusAddNew()
        RssFeedDetail.RssFeed = RssFeed
        ' Default values are passed on only when adding a new record.
        RssFeedDetail.DefaulValues = DefaulValues
        RssFeedDetail.ShowForAddNew()
    End Sub

    Private _RssFeedID As Guid
    Public Property RssFeedID() As Guid
        Get
            Return _RssFeedID
        End Get
        Set(ByVal value As Guid)
            _RssFeedID = value
        End Set
    End Property

    Private Sub RssFeedDetail_HideScreenOk(ByVal RssFeedID As Guid) Handles RssFeedDetail.HideScreenOk
        _RssFeedID = RssFeedID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub RssFeedDetail_HideScreenCancel() Handles RssFeedDetail.HideScreenCancel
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
                RssFeedDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                RssFeedDetail.BtnNew.Visibility = Windows.Visibility.Visible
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

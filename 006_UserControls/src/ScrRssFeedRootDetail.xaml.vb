''' <summary>
''' Dialog around CtrlRssFeedRootDetail. Assign RssFeedRoot (and DefaulValues for a new record),
''' call StatusAddNew or StatusUpdate, then ShowDialog. Afterwards Tag is "OK" or "CANCEL", and
''' RssFeedRootID holds the saved record's key after "OK". The window is hidden, not closed, so
''' these stay readable.
''' </summary>
Partial Public Class ScrRssFeedRootDetail
    Inherits System.Windows.Window

    Public DefaulValues As New Hashtable

    Private _RssFeedRoot As Crm.ClsRssFeedRoot
    Public Property RssFeedRoot() As Crm.ClsRssFeedRoot
        Get
            Return _RssFeedRoot
        End Get
        Set(ByVal value As Crm.ClsRssFeedRoot)
            _RssFeedRoot = value
        End Set
    End Property

    ''' <summary>
    ''' RssFeedRoot must be assigned first, because it is handed to the control here.
    ''' </summary>
    Public Sub StatusUpdate(ByVal RssFeedRootID As Long)
        RssFeedRootDetail.RssFeedRoot = RssFeedRoot
        RssFeedRootDetail.ShowForUpdate(RssFeedRootID)
    End Sub

    Public Sub StatusAddNew()
        RssFeedRootDetail.RssFeedRoot = RssFeedRoot
        ' Default values are passed on only when adding a new record.
        RssFeedRootDetail.DefaulValues = DefaulValues
        RssFeedRootDetail.ShowForAddNew()
    End Sub

    Private _RssFeedRootID As Long
    Public Property RssFeedRootID() As Long
        Get
            Return _RssFeedRootID
        End Get
        Set(ByVal value As Long)
            _RssFeedRootID = value
        End Set
    End Property

    Private Sub RssFeedRootDetail_HideScreenOk(ByVal RssFeedRootID As Long) Handles RssFeedRootDetail.HideScreenOk
        _RssFeedRootID = RssFeedRootID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub RssFeedRootDetail_HideScreenCancel() Handles RssFeedRootDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Escape cancels the same way as the control's own cancel.
    ''' </summary>
    Private Sub Window_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If
    End Sub

End Class

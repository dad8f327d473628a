''' <summary>
''' Dialog around CtrlMultipleLinkDetail. Assign MultipleLink (and DefaulValues for a new record),
''' call StatusAddNew or StatusUpdate, then ShowDialog. Afterwards Tag is "OK" or "CANCEL". The
''' window is hidden, not closed, so Tag stays readable.
''' </summary>
Partial Public Class ScrMultipleLinkDetail
    Inherits System.Windows.Window

    Public DefaulValues As New Hashtable

    Private _MultipleLink As Crm.ClsMultipleLink
    Public Property MultipleLink() As Crm.ClsMultipleLink
        Get
            Return _MultipleLink
        End Get
        Set(ByVal value As Crm.ClsMultipleLink)
            _MultipleLink = value
        End Set
    End Property

    ''' <summary>
    ''' MultipleLink must be assigned first, because it is handed to the control here.
    ''' </summary>
    Public Sub StatusUpdate(ByVal MutipleLinkID As Guid)
        MultipleLinkDetail.MultipleLink = MultipleLink
        MultipleLinkDetail.ShowForUpdate(MutipleLinkID)
    End Sub

    Public Sub StatusAddNew()
        MultipleLinkDetail.MultipleLink = MultipleLink
        ' Default values are passed on only when adding a new record.
        MultipleLinkDetail.DefaulValues = DefaulValues
        MultipleLinkDetail.ShowForAddNew()
    End Sub

    Private Sub MultipleLinkDetail_HideScreenOk(ByVal MutipleLinkID As Guid) Handles MultipleLinkDetail.HideScreenOk
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub MultipleLinkDetail_HideScreenCancel() Handles MultipleLinkDetail.HideScreenCancel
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

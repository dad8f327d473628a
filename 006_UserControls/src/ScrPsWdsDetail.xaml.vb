''' <summary>
''' Dialog around CtrlPsWdsDetail. Assign PsWds (and DefaulValues for a new record), call
''' StatusAddNew or StatusUpdate, then ShowDialog. Afterwards Tag is "OK" or "CANCEL". The window
''' is hidden, not closed, so Tag stays readable.
''' </summary>
Partial Public Class ScrPsWdsDetail
    Inherits System.Windows.Window

    Public DefaulValues As New Hashtable

    Private _PsWds As Crm.ClsPsWds
    Public Property PsWds() As Crm.ClsPsWds
        Get
            Return _PsWds
        End Get
        Set(ByVal value As Crm.ClsPsWds)
            _PsWds = value
        End Set
    End Property

    ''' <summary>
    ''' PsWds must be assigned first, because it is handed to the control here.
    ''' </summary>
    Public Sub StatusUpdate(ByVal PsWdID As Guid)
        PsWdsDetail.PsWds = PsWds
        PsWdsDetail.ShowForUpdate(PsWdID)
    End Sub

    Public Sub StatusAddNew()
        PsWdsDetail.PsWds = PsWds
        ' Default values are passed on only when adding a new record.
        PsWdsDetail.DefaulValues = DefaulValues
        PsWdsDetail.ShowForAddNew()
    End Sub

    Private Sub PsWdsDetail_HideScreenOk(ByVal PsWdID As Guid) Handles PsWdsDetail.HideScreenOk
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub PsWdsDetail_HideScreenCancel() Handles PsWdsDetail.HideScreenCancel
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

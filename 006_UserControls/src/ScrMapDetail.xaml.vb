''' <summary>
''' Dialog around CtrlMapDetail. Assign Map (and DefaulValues for a new
''' record), call StatusAddNew or StatusUpdate, then ShowDialog. Afterwards Tag is "OK" or "CANCEL".
''' The window is hidden, not closed, so Tag stays readable.
''' </summary>
Partial Public Class ScrMapDetail
    Inherits System.Windows.Window

    Public DefaulValues As New Hashtable

    Private _Map As Crm.ClsMap
    Public Property Map() As Crm.ClsMap
        Get
            Return _Map
        End Get
        Set(ByVal value As Crm.ClsMap)
            _Map = value
        End Set
    End Property

    ''' <summary>
    ''' Map must be assigned first, because it is handed to the control here.
    ''' </summary>
    Public Sub StatusUpdate(ByVal MapID As Guid)
        MapDetail.Map = Map
        MapDetail.ShowForUpdate(MapID)
    End Sub

    Public Sub StatusAddNew()
        MapDetail.Map = Map
        ' Default values are passed on only when adding a new record.
        MapDetail.DefaulValues = DefaulValues
        MapDetail.ShowForAddNew()
    End Sub

    Private Sub MapDetail_HideScreenOk(ByVal MapID As Guid) Handles MapDetail.HideScreenOk
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub MapDetail_HideScreenCancel() Handles MapDetail.HideScreenCancel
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

''' <summary>
''' Dialog around CtrlWebsiteDetail. Assign Website (and DefaulValues for a new record), call
''' StatusAddNew or StatusUpdate, then ShowDialog. Afterwards Tag is "OK" or "CANCEL", and WebsiteID
''' holds the saved record's key after "OK". The window is hidden, not closed, so these stay
''' readable.
''' </summary>
Partial Public Class ScrWebsiteDetail
    Inherits System.Windows.Window

    Public DefaulValues As New Hashtable

    Private _Website As Crm.ClsWebsite
    Public Property Website() As Crm.ClsWebsite
        Get
            Return _Website
        End Get
        Set(ByVal value As Crm.ClsWebsite)
            _Website = value
        End Set
    End Property

    ''' <summary>
    ''' Website must be assigned first, because it is handed to the control here.
    ''' </summary>
    Public Sub StatusUpdate(ByVal WebsiteID As Guid)
        WebsiteDetail.Website = Website
        WebsiteDetail.ShowForUpdate(WebsiteID)
    End Sub

    Public Sub StatusAddNew()
        WebsiteDetail.Website = Website
        ' Default values are passed on only when adding a new record.
        WebsiteDetail.DefaulValues = DefaulValues
        WebsiteDetail.ShowForAddNew()
    End Sub

    Private _WebsiteID As Guid
    Public Property WebsiteID() As Guid
        Get
            Return _WebsiteID
        End Get
        Set(ByVal value As Guid)
            _WebsiteID = value
        End Set
    End Property

    Private Sub WebsiteDetail_HideScreenOk(ByVal WebsiteID As Guid) Handles WebsiteDetail.HideScreenOk
        _WebsiteID = WebsiteID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub WebsiteDetail_HideScreenCancel() Handles WebsiteDetail.HideScreenCancel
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

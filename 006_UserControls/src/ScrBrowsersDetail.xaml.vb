' Wraps the BrowsersDetail control in a window for editing or adding one Browsers record.
' Browsers, and DefaulValues for a new record, are set first; StatusUpdate or StatusAddNew then
' passes them to the inner control and asks it to show the record. When the inner control reports
' OK or cancel, the window puts "OK" or "CANCEL" in Tag, keeps the returned ID in BrowserID on OK,
' and hides itself.
Imports Crm.ClsBrowsers
Partial Public Class ScrBrowsersDetail
    Inherits System.Windows.Window

    Public Event HideScreenOk()

    Public Event HideScreenCancel()
    Public DefaulValues As New Hashtable
    Public Property ConnectionString As String

    Private _Browsers As Crm.ClsBrowsers

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        setscreen()
    End Sub

    ''' <summary>
    ''' The window size is the inner control's designed size plus room for the frame, so a 600 by
    ''' 400 control gives a 615 by 425 window.
    ''' </summary>
    Sub setscreen()
        Width = BrowsersDetail.Width + 15
        Height = BrowsersDetail.Height + 25
    End Sub
    Public Property Browsers() As Crm.ClsBrowsers
        Get
            Return _Browsers
        End Get
        Set(ByVal value As Crm.ClsBrowsers)
            _Browsers = value

        End Set
    End Property

    Private status As Mode

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Public Sub StatusUpdate(ByVal BrowserID As Guid)
        BrowsersDetail.Browsers = Browsers
        BrowsersDetail.ShowForUpdate(BrowserID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew

        ' These are the same Browsers and DefaulValues objects, so entries placed in the table
        ' beforehand reach the inner control before ShowForAddNew runs.
        BrowsersDetail.Browsers = Browsers
        BrowsersDetail.DefaulValues = DefaulValues
        BrowsersDetail.ShowForAddNew()

    End Sub
    Private _BrowserID As New Guid

    Public Property BrowserID() As Guid
        Get
            Return _BrowserID
        End Get
        Set(ByVal value As Guid)
            _BrowserID = value
        End Set
    End Property

    ''' <summary>
    ''' Hide instead of Close keeps this instance alive, so Tag and BrowserID can still be read
    ''' after the window disappears.
    ''' </summary>
    Private Sub BrowsersDetail_HideScreenOk(BrowserID As System.Guid) Handles BrowsersDetail.HideScreenOk
        _BrowserID = BrowserID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub BrowsersDetail_HideScreenCancel() Handles BrowsersDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Me.Tag = "CANCEL"

        Me.Hide()
    End Sub
    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(value As Boolean)
            ' Hidden keeps the button's layout space, so the other controls do not shift.
            If value = True Then
                BrowsersDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                BrowsersDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set


    End Property

    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If


        If e.Key = System.Windows.Input.Key.Escape Then


        End If

    End Sub

End Class

' Wraps the ClickRegistrationDetail control in a window for editing or adding one click
' registration. ClickRegistration, and DefaulValues for a new record, are set first; StatusUpdate
' with a record ID or StatusAddNew then passes them to the inner control and asks it to show the
' record. When the inner control reports OK or cancel, the window puts "OK" or "CANCEL" in Tag,
' keeps the returned ID on OK, and hides itself so those values stay readable.
Imports Crm.ClsClickRegistration
Partial Public Class ScrClickRegistrationDetail
    Inherits System.Windows.Window

    Public Event HideScreenOk()

    Public Event HideScreenCancel()
    Public DefaulValues As New Hashtable
    Public Property ConnectionString As String

    Private _ClickRegistration As Crm.ClsClickRegistration

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        setscreen()
    End Sub

    ''' <summary>
    ''' The window size is the inner control's designed size plus room for the frame: a 600 by 400
    ''' control gives a 615 by 425 window.
    ''' </summary>
    Sub setscreen()
        Width = ClickRegistrationDetail.Width + 15
        Height = ClickRegistrationDetail.Height + 25
    End Sub
    Public Property ClickRegistration() As Crm.ClsClickRegistration
        Get
            Return _ClickRegistration
        End Get
        Set(ByVal value As Crm.ClsClickRegistration)
            _ClickRegistration = value

        End Set
    End Property

    Private status As Mode

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Public Sub StatusUpdate(ByVal ClickRegestrationID As Int64)
        ClickRegistrationDetail.ClickRegistration = ClickRegistration
        ClickRegistrationDetail.ShowForUpdate(ClickRegestrationID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew

        ' The same objects are handed over, so entries placed in DefaulValues beforehand reach the
        ' inner control.
        ClickRegistrationDetail.ClickRegistration = ClickRegistration
        ClickRegistrationDetail.DefaulValues = DefaulValues
        ClickRegistrationDetail.ShowForAddNew()

    End Sub
    ''' <summary>
    ''' IDs arrive as Int64 from the inner control but are stored here as Integer.
    ''' </summary>
    Private _ClickRegestrationID As Integer

    Public Property ClickRegestrationID() As Integer
        Get
            Return _ClickRegestrationID
        End Get
        Set(ByVal value As Integer)
            _ClickRegestrationID = value
        End Set
    End Property

    ''' <summary>
    ''' CInt throws OverflowException for an ID outside the Integer range, so an ID of 3000000000,
    ''' above 2147483647, fails here before Tag is set and the window stays visible.
    ''' </summary>
    Private Sub ClickRegistrationDetail_HideScreenOk(ClickRegestrationID As Int64) Handles ClickRegistrationDetail.HideScreenOk
        _ClickRegestrationID = CInt(ClickRegestrationID)
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub ClickRegistrationDetail_HideScreenCancel() Handles ClickRegistrationDetail.HideScreenCancel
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
                ClickRegistrationDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                ClickRegistrationDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set


    End Property

    ''' <summary>
    ''' Escape takes the same path as the inner control's cancel.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If


        If e.Key = System.Windows.Input.Key.Escape Then


        End If

    End Sub

End Class

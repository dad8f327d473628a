' Wraps the CloudsDetail control in a window for editing or adding one Clouds record. Clouds, and
' DefaulValues for a new record, are set first; StatusUpdate or StatusAddNew then passes them to
' the inner control and asks it to show the record. When the inner control reports OK or cancel,
' the window puts "OK" or "CANCEL" in Tag, keeps the returned ID in CloudID on OK, and hides
' itself.
Imports Crm.ClsClouds
Partial Public Class ScrCloudsDetail
    Inherits System.Windows.Window

    Public Event HideScreenOk()

    Public Event HideScreenCancel()
    Public DefaulValues As New Hashtable
    Public Property ConnectionString As String

    Private _Clouds As Crm.ClsClouds

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        setscreen()
    End Sub

    ''' <summary>
    ''' A 600 by 400 inner control gives a 615 by 425 window, leaving room for the frame.
    ''' </summary>
    Sub setscreen()
        Width = CloudsDetail.Width + 15
        Height = CloudsDetail.Height + 25
    End Sub
    Public Property Clouds() As Crm.ClsClouds
        Get
            Return _Clouds
        End Get
        Set(ByVal value As Crm.ClsClouds)
            _Clouds = value

        End Set
    End Property

    Private status As Mode

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Public Sub StatusUpdate(ByVal CloudID As Guid)
        CloudsDetail.Clouds = Clouds
        CloudsDetail.ShowForUpdate(CloudID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew

        ' Passing the same DefaulValues table means entries placed there beforehand reach the
        ' inner control.
        CloudsDetail.Clouds = Clouds
        CloudsDetail.DefaulValues = DefaulValues
        CloudsDetail.ShowForAddNew()

    End Sub
    Private _CloudID As New Guid

    Public Property CloudID() As Guid
        Get
            Return _CloudID
        End Get
        Set(ByVal value As Guid)
            _CloudID = value
        End Set
    End Property

    ''' <summary>
    ''' Hide instead of Close keeps this instance, so Tag and CloudID remain readable.
    ''' </summary>
    Private Sub CloudsDetail_HideScreenOk(CloudID As System.Guid) Handles CloudsDetail.HideScreenOk
        _CloudID = CloudID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub CloudsDetail_HideScreenCancel() Handles CloudsDetail.HideScreenCancel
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
                CloudsDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                CloudsDetail.BtnNew.Visibility = Windows.Visibility.Visible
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

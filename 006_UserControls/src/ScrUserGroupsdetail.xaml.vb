' Places a user-group detail control in a window that edits an existing group or creates a new
' one. Before calling StatusUpdate or StatusAddNew, the caller assigns UserGroups, and
' DefaulValues for a new group; these are forwarded to the inner control, which is then shown in
' that mode. When the inner control raises HideScreenOk, the window keeps the returned Guid in
' UserGroupID and sets Tag to "OK". When it raises HideScreenCancel, the window sets Tag to
' "CANCEL". Either way the window hides, and the caller reads Tag and UserGroupID.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports APTextBox
Partial Public Class ScrUserGroupsDetail
    Inherits System.Windows.Window
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Defaults for a new group's fields, passed on only by StatusAddNew.
    ''' </summary>
    Public DefaulValues As New Hashtable
    Private _ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        setscreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub setscreen()
        ' Adds 15 to the inner control's declared Width and 25 to its declared Height. For
        ' example, 500 by 300 gives a window 515 by 325.
        Width = UserGroupsDetail.Width + 15
        Height = UserGroupsDetail.Height + 25

    End Sub
    Private _UserGroups As Crm.ClsUserGroups
    Public Property UserGroups() As Crm.ClsUserGroups
        Get
            Return _UserGroups
        End Get
        Set(ByVal value As Crm.ClsUserGroups)
            _UserGroups = value
        End Set
    End Property

    Private status As Mode
    Private Enum Mode As Integer
        Update = 1
        Addnew = 2
    End Enum

    Sub StatusUpdate(ByVal UserGroupID As Guid)
        ' UserGroups must be set first, because it is copied into the inner control before edit
        ' mode opens for the given ID.
        UserGroupsDetail.UserGroups = UserGroups
        UserGroupsDetail.ShowForUpdate(UserGroupID)

    End Sub
    Sub StatusAddNew()
        status = Mode.Addnew
        UserGroupsDetail.UserGroups = UserGroups
        ' Fill DefaulValues before this call; the inner control receives the same Hashtable.
        UserGroupsDetail.DefaulValues = DefaulValues
        UserGroupsDetail.ShowForAddNew()

    End Sub
    Private _UserGroupID As Guid = Nothing
    Public Property UserGroupID() As Guid
        Get
            Return _UserGroupID
        End Get
        Set(ByVal value As Guid)
            _UserGroupID = value
        End Set
    End Property
    Private Sub UserGroupsDetail_HideScreenOk(ByVal UserGroupID As System.Guid) Handles UserGroupsDetail.HideScreenOk
        ' Stores the Guid in the backing field, then sets Tag and hides the window.
        _UserGroupID = UserGroupID
        Tag = "OK"
        Me.Hide()

    End Sub
    Private Sub UserGroupsDetail_HideScreenCancel() Handles UserGroupsDetail.HideScreenCancel
        CancelClick()

    End Sub
    Sub CancelClick()
        ' Leaves UserGroupID unchanged, so Tag is what tells a cancel from a save.
        Tag = "CANCEL"
        Me.Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' Hidden keeps the space where BtnNew sits, whereas Collapsed would remove it. The
            ' inner button is switched before the field is stored.
            If value = True Then
                Me.UserGroupsDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                Me.UserGroupsDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Escape behaves like the inner control's cancel: Tag becomes "CANCEL" and the window
        ' hides.
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Escape Then
        End If
    End Sub

End Class

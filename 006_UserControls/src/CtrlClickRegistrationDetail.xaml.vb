' A WPF user control that edits one click registration record, either adding a new one or updating
' one fetched by its ID. Callers assign ClickRegistration, then ConnectionString, optionally fill
' DefaulValues, and call ShowForAddNew or ShowForUpdate; these set the mode, load the object and
' copy its fields into the text boxes. OK writes the text boxes back through save and raises
' HideScreenOk with the record's ID. New saves, remembers that ID and resets the form, so a later
' Cancel still reports the last saved record.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports NorviTia
Imports APVariables.Settings
Imports Microsoft.VisualBasic

Partial Public Class CtrlClickRegistrationDetail
    Inherits System.Windows.Controls.UserControl
    ''' <summary>
    ''' Raised with the ID of the record just saved, or, on Cancel after New, the last record saved
    ''' in this session.
    ''' </summary>
    Public Event HideScreenOk(ByVal ClickRegestrationID As Long)
    Public Event HideScreenCancel()

    Public Sub New()

        ' This call is required by the Window Designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Decides whether save calls Update or AddNew on the object.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode
    ''' <summary>
    ''' Inserted into the title, e.g. "Add new " &amp; WordObject.
    ''' </summary>
    Public WordObject As String = ""

    Private _ClickRegistration As Crm.ClsClickRegistration
    Public Property ClickRegistration() As Crm.ClsClickRegistration
        Get
            Return _ClickRegistration
        End Get
        Set(ByVal value As Crm.ClsClickRegistration)
            _ClickRegistration = value
        End Set
    End Property

    Private _ClickRegestrationID As Long
    Public Property ClickRegestrationID() As Long
        Get
            Return _ClickRegestrationID
        End Get
        Set(ByVal value As Long)
            _ClickRegestrationID = value
        End Set
    End Property
    ''' <summary>
    ''' Keys must match the exact names tested in Correction; a missing key leaves that field as
    ''' Clear set it.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Copies each present default onto the object, with late-bound assignment of the stored
    ''' values.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("ClickRegestrationID") Then
            ClickRegistration.ClickRegestrationID = DefaulValues("ClickRegestrationID")
        End If
        If DefaulValues.ContainsKey("RegisterKey") Then
            ClickRegistration.RegisterKey = DefaulValues("RegisterKey")
        End If
        If DefaulValues.ContainsKey("ItemName") Then
            ClickRegistration.ItemName = DefaulValues("ItemName")
        End If
        If DefaulValues.ContainsKey("Url") Then
            ClickRegistration.Url = DefaulValues("Url")
        End If
        If DefaulValues.ContainsKey("DateClick") Then
            ClickRegistration.DateClick = DefaulValues("DateClick")
        End If
        If DefaulValues.ContainsKey("ItemType") Then
            ClickRegistration.ItemType = DefaulValues("ItemType")
        End If
        If DefaulValues.ContainsKey("UserGuid") Then
            ClickRegistration.UserGuid = DefaulValues("UserGuid")
        End If
    End Sub

    Sub ShowForAddNew()
        status = Mode.Addnew

        ' Clear runs before Correction so the defaults overwrite the cleared values rather than
        ' being wiped by them.
        ClickRegistration.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub
    Sub ShowForUpdate(ByVal ClickRegestrationID As Long)
        status = Mode.Update
        _ClickRegestrationID = ClickRegestrationID

        ' Fetched before the title is built so the title shows the stored RegisterKey.
        ClickRegistration.Fetch(ClickRegestrationID)
        txtTitleForm.Text = "Update " & WordObject & " " & ClickRegistration.RegisterKey
        PutInformationOnTheSreen()
    End Sub

    Public Sub PutInformationOnTheSreen()
        Me.TxtRegisterKey.Text = ClickRegistration.RegisterKey
        TxtRegisterKey.Focus()
        Me.TxtItemName.Text = ClickRegistration.ItemName
        Me.TxtUrl.Text = ClickRegistration.Url
        Me.TxtItemType.Text = ClickRegistration.ItemType
        Me.TxtUserGuid.Text = ClickRegistration.UserGuid
    End Sub

    ''' <summary>
    ''' Returns False when CheckInput fails, as the function result is never set on that path, or
    ''' when Update or AddNew reports an error.
    ''' </summary>
    Function save() As Boolean
        If CheckInput() = False Then
            Exit Function
        End If
        ' The refresh flag is set before the write, so it stays set even if Update or AddNew then
        ' fails.
        Refresh.Refresh_ClickRegistration = True
        save = True
        If status = Mode.Update Then
            ' Reloads the stored record so fields not shown on screen, such as DateClick, come
            ' from the database and not from whatever the object last held.
            ClickRegistration.Fetch(_ClickRegestrationID)
        End If
        ClickRegistration.RegisterKey = Me.TxtRegisterKey.Text
        ClickRegistration.ItemName = Me.TxtItemName.Text
        ClickRegistration.Url = Me.TxtUrl.Text
        ClickRegistration.ItemType = Me.TxtItemType.Text
        ClickRegistration.UserGuid = Me.TxtUserGuid.Text
        Select Case status
            Case Mode.Update
                If ClickRegistration.Update = False Then
                    MsgBox(ClickRegistration.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    save = False
                    Exit Function
                End If
            Case Mode.Addnew
                If ClickRegistration.AddNew = False Then
                    MsgBox(ClickRegistration.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    save = False
                    Exit Function
                End If
        End Select
        ' Reached only after Update or AddNew succeeded.
        ClickRegistration.SaveAll()
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If save() = False Then Exit Sub
        ' Reports the ID held by the object after the save.
        RaiseEvent HideScreenOk(ClickRegistration.ClickRegestrationID)
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' MultipeAdd becomes True once New has saved a record, so Cancel then raises HideScreenOk
        ' with that record's ID and not HideScreenCancel.
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(LastSavedClickRegestrationID)
        End If
    End Sub

    ''' <summary>
    ''' A non-empty ErrorMessage is shown in a message box only when sound is off, and it is passed
    ''' to Speaker in every case.
    ''' </summary>
    Function CheckInput() As Boolean
        CheckInput = True
        Dim EndLine As String = ""
        If options.Sound = False Then
            EndLine = Chr(13) & Chr(10)
        End If
        Dim ErrorMessage As String
        If status = Mode.Addnew Then
        End If

        If ErrorMessage <> "" Then
            If options.Sound = False Then
                clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            End If
            Speaker.Speak("" & ErrorMessage)
        End If
    End Function
    Private _MultipeAdd As Boolean
    Private LastSavedClickRegestrationID As Long
    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal value As Boolean)
            _MultipeAdd = value
        End Set
    End Property

    ''' <summary>
    ''' The ID is captured before ShowForAddNew, because that call clears the object.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If save() = False Then Exit Sub
        LastSavedClickRegestrationID = ClickRegistration.ClickRegestrationID
        MultipeAdd = True
        ShowForAddNew()
    End Sub
    ''' <summary>
    ''' Each text box calls ClossPopups when it gains focus.
    ''' </summary>
    Private Sub TxtRegisterKey_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtRegisterKey.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtItemName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtItemName.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtUrl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUrl.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtItemType_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtItemType.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtUserGuid_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUserGuid.GotFocus
        ClossPopups()
    End Sub

    Sub ClossPopups()
        Try


        Catch
        End Try
    End Sub

    Private _connectionstring As String

    ''' <summary>
    ''' The setter writes to ClickRegistration first, so ClickRegistration must be assigned before
    ''' this property.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            ClickRegistration.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property
End Class

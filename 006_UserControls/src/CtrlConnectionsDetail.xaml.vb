''' <summary>
''' Editor for one Connections row (Crm.ClsConnections: a database the program can open), hosted
''' by ScrConnectionsDetail. A connection is an Access file, a connection string or an encrypted
''' database; the program takes them in that order.
''' </summary>
Partial Public Class CtrlConnectionsDetail

    ''' <summary>
    ''' Raised with the saved record's ConnectionID, or by Cancel after Save and New was used.
    ''' </summary>
    Public Event HideScreenOk(ByVal ConnectionID As Guid)
    Public Event HideScreenCancel()

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode

    Public WordObject As String = "Connection"

    ''' <summary>
    ''' Must be assigned by the host before ShowForAddNew or ShowForUpdate.
    ''' </summary>
    Private _Connections As Crm.ClsConnections
    Property Connections() As Crm.ClsConnections
        Get
            Return _Connections
        End Get
        Set(ByVal Value As Crm.ClsConnections)
            _Connections = Value
        End Set
    End Property

    Private _ConnectionID As Guid

    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Overlays preset values from DefaulValues onto the record. Keys are the property names.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("Name") Then Connections.Name = CStr(DefaulValues("Name"))
        If DefaulValues.ContainsKey("AccesDatabase") Then Connections.AccesDatabase = CStr(DefaulValues("AccesDatabase"))
        If DefaulValues.ContainsKey("ConnectionString") Then Connections.ConnectionString = CStr(DefaulValues("ConnectionString"))
        If DefaulValues.ContainsKey("Encryption") Then Connections.Encryption = CStr(DefaulValues("Encryption"))
        If DefaulValues.ContainsKey("DefaultValue") Then Connections.DefaultValue = CBool(DefaulValues("DefaultValue"))
    End Sub

    Sub ShowForAddNew()
        status = Mode.Addnew
        ' Correction runs after Clear, or the preset values would be wiped.
        Connections.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Sub ShowForUpdate(ByVal ConnectionID As Guid)
        status = Mode.Update
        ' Kept so that save can fetch this record again before writing.
        _ConnectionID = ConnectionID
        Connections.Fetch(ConnectionID)
        txtTitleForm.Text = "Update " & WordObject & " " & Connections.Name
        PutInformationOnTheSreen()
    End Sub

    Sub PutInformationOnTheSreen()
        TxtName.Text = Connections.Name
        TxtName.Focus()
        TxtAccesDatabase.Text = Connections.AccesDatabase
        TxtConnectionString.Text = Connections.ConnectionString
        TxtEncryption.Text = Connections.Encryption
        ChkDefaultValue.IsChecked = Connections.DefaultValue
    End Sub

    ''' <summary>
    ''' False when the input check or the write fails; the form then stays open.
    ''' </summary>
    Function save() As Boolean
        If Not CheckInput() Then Return False
        save = True
        If status = Mode.Update Then Connections.Fetch(_ConnectionID)

        Connections.Name = TxtName.Text
        Connections.AccesDatabase = TxtAccesDatabase.Text
        Connections.ConnectionString = TxtConnectionString.Text
        Connections.Encryption = TxtEncryption.Text
        Connections.DefaultValue = CBool(ChkDefaultValue.IsChecked)

        Select Case status
            Case Mode.Update
                If Not Connections.Update() Then
                    MsgBox(Connections.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Not Connections.AddNew() Then
                    MsgBox(Connections.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(Connections.ConnectionID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After Save and New at least one record is written, so Cancel still reports OK.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(LastSavedConnectionID)
        End If
    End Sub

    Function CheckInput() As Boolean
        CheckInput = True
        Dim ss As String = ""
        ' Line breaks only when sound is off: the text is then shown in a box, else only spoken.
        If Not options.Sound Then ss = vbCrLf
        Dim ErrorMessage As String = ""

        If TxtName.Text = "" Then
            ErrorMessage += "Name is a required field. " & ss
            TxtName.Focus()
            CheckInput = False
        End If
        ' The program opens the first of the three that is filled in, so one is needed.
        If TxtAccesDatabase.Text = "" AndAlso TxtConnectionString.Text = "" AndAlso TxtEncryption.Text = "" Then
            ErrorMessage += "Database file, connection string or encrypted database is required. " & ss
            TxtConnectionString.Focus()
            CheckInput = False
        End If
        If ErrorMessage <> "" Then
            If Not options.Sound Then NorviTia.clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & ErrorMessage)
        End If
    End Function

    Private Property MultipeAdd As Boolean
    Private LastSavedConnectionID As Guid

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        LastSavedConnectionID = Connections.ConnectionID
        MultipeAdd = True
        ShowForAddNew()
    End Sub

End Class

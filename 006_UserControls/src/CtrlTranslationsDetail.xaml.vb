' Edits one translations record in a WPF panel, either creating a new one or updating an existing
' one. The host must assign Translations first, because ConnectionString, the Show methods and
' save all work through that object. ShowForAddNew or ShowForUpdate sets the mode and fills the
' text boxes from the record. save validates with CheckInput, copies the boxes back, calls AddNew
' or Update, and then calls SaveAll. The OK, New and Cancel buttons end by raising HideScreenOk or
' HideScreenCancel, so the host can close the panel and act on the saved record's ID.
Imports Crm
Imports DataAccess
Imports System.String
Imports APConverter
Imports APLanguage

Partial Public Class CtrlTranslationsDetail
    Inherits System.Windows.Controls.UserControl
    ''' <summary>
    ''' Set by the Show methods; save reads it to choose between AddNew and Update.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    ''' <summary>
    ''' Carries the ID of the record the host should treat as current: the one just saved by OK, or
    ''' the last one saved through New when Cancel follows.
    ''' </summary>
    Public Event HideScreenOk(TranslationsID As Guid)
        Public Event HideScreenCancel()
        ''' <summary>
        ''' Holds zero, matching neither member, until ShowForAddNew or ShowForUpdate runs, so one
        ''' of them must be called before save.
        ''' </summary>
        Dim status As Mode
        ''' <summary>
        ''' Noun inserted into the form title; with "language", for example, the add title reads
        ''' "Add new language".
        ''' </summary>
        Public WordObject As String = ""

        ''' <summary>
        ''' Supplied by the host, since the control never creates it; every member that touches
        ''' Translations, and the ConnectionString setter, needs it set first.
        ''' </summary>
        Private _Translations As ClsTranslations
    Public Property Translations() As ClsTranslations
        Get
            Return _Translations
        End Get
        Set(ByVal value As ClsTranslations)
            _Translations = value
        End Set
    End Property
    ''' <summary>
    ''' Stored by ShowForUpdate so that save can reload the same record before writing the edited
    ''' fields.
    ''' </summary>
    Private _TranslationsID As Guid
    Public Property TranslationsID() As Guid
        Get
            Return _TranslationsID
        End Get
        Set(ByVal value As Guid)
            _TranslationsID = value
        End Set
    End Property
        ''' <summary>
        ''' Keyed by field name. Correction applies only the keys that are present, and with the
        ''' default Hashtable comparer the keys match case-sensitively.
        ''' </summary>
        Public DefaulValues As New Hashtable
        ''' <summary>
        ''' Runs after Clear in ShowForAddNew, so a new record starts with the host's preset values;
        ''' for example, DefaulValues("Name") = "English" makes TxtName show English. TranslationsID
        ''' goes through ToString and the Guid constructor, so a Guid or its string form both work,
        ''' while a malformed string throws. Other values are assigned as stored and converted
        ''' implicitly.
        ''' </summary>
        Public Sub Correction()
            If DefaulValues.ContainsKey("TranslationsID") Then Translations.TranslationsID = New Guid(DefaulValues("TranslationsID").ToString())
            If DefaulValues.ContainsKey("Name") Then Translations.Name = DefaulValues("Name")
            If DefaulValues.ContainsKey("TransNext") Then Translations.TransNext = DefaulValues("TransNext")
            If DefaulValues.ContainsKey("TransRefresh") Then Translations.TransRefresh = DefaulValues("TransRefresh")
            If DefaulValues.ContainsKey("TransAllRead") Then Translations.TransAllRead = DefaulValues("TransAllRead")
            If DefaulValues.ContainsKey("TransOpen") Then Translations.TransOpen = DefaulValues("TransOpen")
            If DefaulValues.ContainsKey("TransClose") Then Translations.TransClose = DefaulValues("TransClose")
            If DefaulValues.ContainsKey("TransOrigninal") Then Translations.TransOrigninal = DefaulValues("TransOrigninal")
            If DefaulValues.ContainsKey("TransRead") Then Translations.TransRead = DefaulValues("TransRead")
            If DefaulValues.ContainsKey("TransSearch") Then Translations.TransSearch = DefaulValues("TransSearch")
            If DefaulValues.ContainsKey("TransBack") Then Translations.TransBack = DefaulValues("TransBack")
            If DefaulValues.ContainsKey("TransBigger") Then Translations.TransBigger = DefaulValues("TransBigger")
            If DefaulValues.ContainsKey("TransSmaller") Then Translations.TransSmaller = DefaulValues("TransSmaller")
            If DefaulValues.ContainsKey("TransHome") Then Translations.TransHome = DefaulValues("TransHome")
            If DefaulValues.ContainsKey("TransFind") Then Translations.TransFind = DefaulValues("TransFind")
            If DefaulValues.ContainsKey("TransAllReadMessage") Then Translations.TransAllReadMessage = DefaulValues("TransAllReadMessage")
            If DefaulValues.ContainsKey("TransAddToReader") Then Translations.TransAddToReader = DefaulValues("TransAddToReader")
            If DefaulValues.ContainsKey("TransNextRss") Then Translations.TransNextRss = DefaulValues("TransNextRss")
            If DefaulValues.ContainsKey("TransPreviousRss") Then Translations.TransPreviousRss = DefaulValues("TransPreviousRss")
            If DefaulValues.ContainsKey("TransNextTen") Then Translations.TransNextTen = DefaulValues("TransNextTen")
        End Sub
        ''' <summary>
        ''' The order matters: Clear wipes the previous record, Correction then applies the
        ''' defaults, and only after that are the boxes filled. MultipeAdd is reset here, which is
        ''' why BtnNew_Click sets it afterwards.
        ''' </summary>
        Public Sub ShowForAddNew()
            status = Mode.Addnew
            MultipeAdd = False
            Translations.Clear()
            Correction()
            PutInformationOnTheSreen()
            txtTitleForm.Text = "Add new " & WordObject
        End Sub
        ''' <summary>
        ''' The record is fetched before the title is built, so the title shows the stored name.
        ''' </summary>
        Public Sub ShowForUpdate(TranslationsID As Guid)
            status = Mode.Update
            MultipeAdd = False
            _TranslationsID = TranslationsID
            Translations.Fetch(TranslationsID)
            txtTitleForm.Text = "Update " & WordObject & " " & Translations.Name
            PutInformationOnTheSreen()
        End Sub
        ''' <summary>
        ''' Copies each field into its text box, matching the assignments in save one-to-one; a new
        ''' field needs a line here, in save and in Correction. Focus goes to the name box, the only
        ''' field CheckInput requires.
        ''' </summary>
        Public Sub PutInformationOnTheSreen()
            TxtName.Text = Translations.Name
            TxtName.Focus()
            TxtTransNext.Text = Translations.TransNext
            TxtTransRefresh.Text = Translations.TransRefresh
            TxtTransAllRead.Text = Translations.TransAllRead
            TxtTransOpen.Text = Translations.TransOpen
            TxtTransClose.Text = Translations.TransClose
            TxtTransOrigninal.Text = Translations.TransOrigninal
            TxtTransRead.Text = Translations.TransRead
            TxtTransSearch.Text = Translations.TransSearch
            TxtTransBack.Text = Translations.TransBack
            TxtTransBigger.Text = Translations.TransBigger
            TxtTransSmaller.Text = Translations.TransSmaller
            TxtTransHome.Text = Translations.TransHome
            TxtTransFind.Text = Translations.TransFind
            TxtTransAllReadMessage.Text = Translations.TransAllReadMessage
            TxtTransAddToReader.Text = Translations.TransAddToReader
            TxtTransNextRss.Text = Translations.TransNextRss
            TxtTransPreviousRss.Text = Translations.TransPreviousRss
            TxtTransNextTen.Text = Translations.TransNextTen
        End Sub
        ''' <summary>
        ''' Returns False without writing when CheckInput fails, because the function value is never
        ''' set on that path. It also returns False when AddNew or Update fails, after showing the
        ''' error. In update mode the record is fetched again, so the edits land on the stored copy.
        ''' Refresh_Translations is set before the write, so it stays set even if the write fails.
        ''' SaveAll runs only after the add or update succeeds.
        ''' </summary>
        Public Function save() As Boolean
            If Not CheckInput() Then Exit Function
            Refresh.Refresh_Translations = True
            save = True
            If status = Mode.Update Then Translations.Fetch(_TranslationsID)
            Translations.Name = TxtName.Text
            Translations.TransNext = TxtTransNext.Text
            Translations.TransRefresh = TxtTransRefresh.Text
            Translations.TransAllRead = TxtTransAllRead.Text
            Translations.TransOpen = TxtTransOpen.Text
            Translations.TransClose = TxtTransClose.Text
            Translations.TransOrigninal = TxtTransOrigninal.Text
            Translations.TransRead = TxtTransRead.Text
            Translations.TransSearch = TxtTransSearch.Text
            Translations.TransBack = TxtTransBack.Text
            Translations.TransBigger = TxtTransBigger.Text
            Translations.TransSmaller = TxtTransSmaller.Text
            Translations.TransHome = TxtTransHome.Text
            Translations.TransFind = TxtTransFind.Text
            Translations.TransAllReadMessage = TxtTransAllReadMessage.Text
            Translations.TransAddToReader = TxtTransAddToReader.Text
            Translations.TransNextRss = TxtTransNextRss.Text
            Translations.TransPreviousRss = TxtTransPreviousRss.Text
            Translations.TransNextTen = TxtTransNextTen.Text
            Select Case status
                Case Mode.Update
                    If Not Translations.Update() Then
                        MsgBox(Translations.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                        Return False
                    End If
                Case Mode.Addnew
                    If Not Translations.AddNew() Then
                        MsgBox(Translations.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                        Return False
                    End If
            End Select
            Translations.SaveAll()
        End Function

        ''' <summary>
        ''' The host is told to close only after a successful save; if the save fails, the panel
        ''' stays open with the user's input intact.
        ''' </summary>
        Private Sub BtnOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
            If Not save() Then Exit Sub
            RaiseEvent HideScreenOk(Translations.TranslationsID)
        End Sub

        ''' <summary>
        ''' After one or more saves through New, leaving is reported as success with the last saved
        ''' ID, so the host still learns that records were added.
        ''' </summary>
        Private Sub BtnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
            If Not MultipeAdd Then
                    RaiseEvent HideScreenCancel()
                Else
                    RaiseEvent HideScreenOk(LastSavedTranslationsID)
                End If
        End Sub
        ''' <summary>
        ''' Builds one message from every failed rule; only the name is checked. When options.Sound
        ''' is False, each message gets a trailing line break and is shown in a box owned by this
        ''' control's window. Speaker.Speak receives the text in either case. messagebox starts as
        ''' Nothing, and VB treats Nothing as equal to "", so nothing is shown or spoken when all
        ''' input passes.
        ''' </summary>
        Public Function CheckInput() As Boolean
            CheckInput = True
            Dim message As String = ""
            If Not options.Sound Then
                message = vbCrLf
            End If
            If status = Mode.Addnew Then
            End If
            Dim messagebox As String
            If TxtName.Text = "" Then
                messagebox = messagebox & "Language is a required field. " & message
                TxtName.Focus()
                TxtName.Tag = "1"
                TxtName.Tag = "2"

                CheckInput = False
            End If
            If Not messagebox = "" Then
                If Not options.Sound Then
                    NorviTia.clsMessageBox.MessageBoxOK(messagebox, "Input Error", Window.GetWindow(Me))
                End If
                Speaker.Speak("" & messagebox)
            End If
        End Function
        ''' <summary>
        ''' Set only by BtnNew_Click after a successful save, and cleared by each Show method;
        ''' BtnCancel_Click reads it to choose which event to raise.
        ''' </summary>
        Private _MultipeAdd As Boolean
        ''' <summary>
        ''' ID of the record most recently saved through New; Cancel passes it on when MultipeAdd is
        ''' True.
        ''' </summary>
        Private LastSavedTranslationsID As Guid
        Private Property MultipeAdd() As Boolean
            Get
                Return _MultipeAdd
            End Get
            Set(ByVal value As Boolean)
                _MultipeAdd = value
            End Set
        End Property

        ''' <summary>
        ''' Saves, remembers the saved ID, then clears the form for another entry. MultipeAdd must
        ''' be set after ShowForAddNew, because that call resets it to False.
        ''' </summary>
        Private Sub BtnNew_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
            If Not save() Then Exit Sub
            LastSavedTranslationsID = Translations.TranslationsID
            ShowForAddNew()
            MultipeAdd = True
        End Sub

        ''' <summary>
        ''' Each text box's GotFocus handler, here and below, routes to ClossPopups.
        ''' </summary>
        Private Sub TxtName_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransNext_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransNext.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransRefresh_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransRefresh.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransAllRead_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransAllRead.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransOpen_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransOpen.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransClose_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransClose.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransOrigninal_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransOrigninal.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransRead_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransRead.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransSearch_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransSearch.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransBack_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransBack.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransBigger_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransBigger.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransSmaller_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransSmaller.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransHome_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransHome.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransFind_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransFind.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransAllReadMessage_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransAllReadMessage.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransAddToReader_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransAddToReader.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransNextRss_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransNextRss.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransPreviousRss_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransPreviousRss.GotFocus
            ClossPopups()
        End Sub

        Private Sub TxtTransNextTen_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtTransNextTen.GotFocus
            ClossPopups()
        End Sub

    Public Sub ClossPopups()
        Try

        Catch
        End Try
    End Sub

    Private _connectionstring As String
    ''' <summary>
    ''' The setter writes to _Translations first, so assigning ConnectionString before Translations
    ''' is set throws a NullReferenceException.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal Value As String)
            _Translations.ConnectionStringDatabase = Value
            _connectionstring = Value
        End Set
    End Property
End Class

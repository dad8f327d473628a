' Edits one website record (Crm.ClsWebsite) in a WPF form, either as a new record or as an update
' of an existing one. A host first assigns Website, and can then set ConnectionString, WordObject
' and DefaulValues. It opens the form with ShowForAddNew or ShowForUpdate, both of which end in
' PutInformationOnTheSreen to copy the record into the controls. save runs CheckInput, copies the
' controls back into the same Website object and persists it. The host is then told through
' HideScreenOk or HideScreenCancel. BtnNew chains several adds, and LastSavedWebsiteID carries the
' last saved id through to Cancel.
#Region " Imports "

Imports Crm
Imports NorviTia
Imports System
Imports System.IO
Imports System.Data
Imports System.Xml
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports UserControls.ScreenList.lists

#End Region

Partial Public Class CtrlWebsiteDetail
    Inherits System.Windows.Controls.UserControl

#Region " Declarations "
    ''' <summary>
    ''' Raised with the id of the saved record, both by OK and by Cancel after one or more records
    ''' were saved through BtnNew.
    ''' </summary>
    Public Event HideScreenOk(ByVal WebsiteID As Guid)
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Chosen by the Show methods; save uses it to decide whether to re-fetch and whether to call
    ''' Update or AddNew.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
#End Region

#Region " Variables and props   "

    ''' <summary>
    ''' Stays 0, matching neither Update nor Addnew, until ShowForAddNew or ShowForUpdate has run.
    ''' </summary>
    Private status As Mode
    ''' <summary>
    ''' Noun spliced into the form heading, e.g. WordObject "Website" gives "Add new Website" or
    ''' "Update Website Home" for a record titled Home.
    ''' </summary>
    Public WordObject As String = ""
    ''' <summary>
    ''' No instance is created here, so Website must be assigned before the Show methods, save or
    ''' the ConnectionString setter touch it.
    ''' </summary>
    Private _Website As Crm.ClsWebsite
    Private _WebsiteID As Guid

    Property Website() As Crm.ClsWebsite
        Get
            Return _Website
        End Get

        Set(ByVal value As Crm.ClsWebsite)
            _Website = value
        End Set
    End Property

    Property WebsiteID() As Guid
        Get
            Return _WebsiteID
        End Get

        Set(ByVal value As Guid)
            _WebsiteID = value
        End Set
    End Property

    ''' <summary>
    ''' Keys are Website property names; Correction applies each present key to a freshly cleared
    ''' record.
    ''' </summary>
    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Only keys present in DefaulValues overwrite the cleared record, so a table holding just
    ''' Title = "News" sets Title and leaves every other property as Clear left it. The three Guid
    ''' keys go through New Guid(value.ToString), so they accept either a Guid or its string form.
    ''' The rest rely on late-bound conversion to the property type.
    ''' </summary>
    Public Sub Correction()

        If DefaulValues.ContainsKey("WebsiteID") Then Website.WebsiteID = New Guid(DefaulValues("WebsiteID").ToString)
        If DefaulValues.ContainsKey("Title") Then Website.Title = DefaulValues("Title")
        If DefaulValues.ContainsKey("GroupID") Then Website.GroupID = New Guid(DefaulValues("GroupID").ToString)
        If DefaulValues.ContainsKey("HtmlPage") Then Website.HtmlPage = DefaulValues("HtmlPage")
        If DefaulValues.ContainsKey("ConfigurationXML") Then Website.ConfigurationXML = DefaulValues("ConfigurationXML")
        If DefaulValues.ContainsKey("UrlWebsite") Then Website.UrlWebsite = DefaulValues("UrlWebsite")
        If DefaulValues.ContainsKey("StartPage") Then Website.StartPage = DefaulValues("StartPage")
        If DefaulValues.ContainsKey("WidthMenu") Then Website.WidthMenu = DefaulValues("WidthMenu")
        If DefaulValues.ContainsKey("ClickRegistration") Then Website.ClickRegistration = DefaulValues("ClickRegistration")
        If DefaulValues.ContainsKey("Database") Then Website.Database = DefaulValues("Database")
        If DefaulValues.ContainsKey("FitToPage") Then Website.FitToPage = DefaulValues("FitToPage")
        If DefaulValues.ContainsKey("TranslationsID") Then Website.TranslationsID = New Guid(DefaulValues("TranslationsID").ToString)
        If DefaulValues.ContainsKey("TopBackGround") Then Website.TopBackGround = DefaulValues("TopBackGround")
        If DefaulValues.ContainsKey("TopForeGround") Then Website.TopForeGround = DefaulValues("TopForeGround")
        If DefaulValues.ContainsKey("FrameBackground") Then Website.FrameBackground = DefaulValues("FrameBackground")
        If DefaulValues.ContainsKey("PathSilverLight") Then Website.PathSilverLight = DefaulValues("PathSilverLight")
        If DefaulValues.ContainsKey("BorderRssFeedColor") Then Website.BorderRssFeedColor = DefaulValues("BorderRssFeedColor")
        If DefaulValues.ContainsKey("StartPicturue") Then Website.StartPicturue = DefaulValues("StartPicturue")
        If DefaulValues.ContainsKey("StartPicturueUrl") Then Website.StartPicturueUrl = DefaulValues("StartPicturueUrl")
    End Sub

#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Clear must come before Correction so the defaults are not wiped, and both must come before
    ''' the screen fill so the defaults appear in the controls.
    ''' </summary>
    Public Sub ShowForAddNew()
        status = Mode.Addnew

        Website.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    ''' <summary>
    ''' The id is kept in _WebsiteID so that save can fetch the same record again; the heading is
    ''' built after Fetch so it shows the stored title.
    ''' </summary>
    Public Sub ShowForUpdate(ByVal WebsiteID As Guid)
        status = Mode.Update
        _WebsiteID = WebsiteID

        Website.Fetch(WebsiteID)
        txtTitleForm.Text = "Update " & WordObject & " " & Website.Title
        PutInformationOnTheSreen()
    End Sub
    ''' <summary>
    ''' Copies every record field into its control, rebuilding both combo lists from fresh ClsGroups
    ''' and ClsTranslations views with the record's id preselected, and leaves focus in the title
    ''' box.
    ''' </summary>
    Public Sub PutInformationOnTheSreen()
        'Get Title
        TxtTitle.Text = Website.Title
        TxtTitle.Focus()

        'Get GroupID
        Dim Groups As New Crm.ClsGroups
        ' Init takes the source view, the display column, the value column and the value to
        ' select.
        CmbGroupID.Init(Groups.DvwGroups, "GroupName", "GroupId", Website.GroupID)

        'Get HtmlPage
        TxtHtmlPage.Text = Website.HtmlPage

        'Get ConfigurationXML
        TxtConfigurationXML.Text = Website.ConfigurationXML

        'Get UrlWebsite
        TxtUrlWebsite.Text = Website.UrlWebsite

        'Get StartPage
        TxtStartPage.Text = Website.StartPage

        'Get WidthMenu
        TxtWidthMenu.Text = Website.WidthMenu

        'Get ClickRegistration
        ChkClickRegistration.IsChecked = Website.ClickRegistration

        'Get Database
        TxtDatabase.Text = Website.Database

        'Get FitToPage
        ChkFitToPage.IsChecked = Website.FitToPage

        'Get TranslationsID
        Dim Translations As New Crm.ClsTranslations
        ' Same pattern as the group list, with the translation's Name shown and its TranslationsID
        ' as the value.
        CmbTranslationsID.Init(Translations.DvwTranslations, "Name", "TranslationsID", Website.TranslationsID)

        'Get TopBackGround
        TxtTopBackGround.SelectedValue = Website.TopBackGround

        'Get TopForeGround
        TxtTopForeGround.SelectedValue = Website.TopForeGround

        'Get FrameBackground
        TxtFrameBackground.SelectedValue = Website.FrameBackground

        'Get PathSilverLight
        TxtPathSilverLight.Text = Website.PathSilverLight

        'Get BorderRssFeedColor
        TxtBorderRssFeedColor.SelectedValue = Website.BorderRssFeedColor

        'Get StartPicturue
        TxtStartPicturue.Text = Website.StartPicturue

        'Get StartPicturueUrl
        TxtStartPicturueUrl.Text = Website.StartPicturueUrl

    End Sub
    ''' <summary>
    '''  save method
    ''' </summary>
    Public Function save() As Boolean
        ' Return Nothing in a Boolean function yields False, so callers see a validation failure
        ' the same way as a failed save.
        If CheckInput() = False Then Return Nothing
        ' Set as soon as input passes, before persisting, so it stays set even when Update or
        ' AddNew fails below.
        Refresh.Refresh_Website = True
        ' Assigning to the function name makes True the result unless a later Return Nothing exits
        ' first.
        save = True

        ' In update mode the record is reloaded and then overwritten field by field from the
        ' screen, so anything the form does not set keeps its stored value. When a combo has no
        ' selection, GroupID or TranslationsID keeps whatever the record already held, whether
        ' fetched or defaulted.
        If status = Mode.Update Then
            Website.Fetch(_WebsiteID)
        End If

        'Set Title
        Website.Title = TxtTitle.Text

        'Set GroupID
        If CmbGroupID.SelectedValue <> "" Then Website.GroupID = New Guid(CmbGroupID.SelectedValue)

        'Set HtmlPage
        Website.HtmlPage = TxtHtmlPage.Text

        'Set ConfigurationXML
        Website.ConfigurationXML = TxtConfigurationXML.Text

        'Set UrlWebsite
        Website.UrlWebsite = TxtUrlWebsite.Text

        'Set StartPage
        Website.StartPage = TxtStartPage.Text

        'Set WidthMenu
        Website.WidthMenu = TxtWidthMenu.Text

        'Set ClickRegistration
        Website.ClickRegistration = ChkClickRegistration.IsChecked

        'Set Database
        Website.Database = TxtDatabase.Text

        'Set FitToPage
        Website.FitToPage = ChkFitToPage.IsChecked

        'Set TranslationsID
        If CmbTranslationsID.SelectedValue <> "" Then Website.TranslationsID = New Guid(CmbTranslationsID.SelectedValue)

        'Set TopBackGround
        Website.TopBackGround = TxtTopBackGround.SelectedValue

        'Set TopForeGround
        Website.TopForeGround = TxtTopForeGround.SelectedValue

        'Set FrameBackground
        Website.FrameBackground = TxtFrameBackground.SelectedValue

        'Set PathSilverLight
        Website.PathSilverLight = TxtPathSilverLight.Text

        'Set BorderRssFeedColor
        Website.BorderRssFeedColor = TxtBorderRssFeedColor.SelectedValue

        'Set StartPicturue
        Website.StartPicturue = TxtStartPicturue.Text

        'Set StartPicturueUrl
        Website.StartPicturueUrl = TxtStartPicturueUrl.Text

        ' On a failed Update or AddNew the record's ErrorMessage is shown and False returned, so
        ' SaveAll only runs after a successful write.
        Select Case status
            Case Mode.Update
                'Problem, dont save
                If Website.Update = False Then
                    MsgBox(Website.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return Nothing
                End If
            Case Mode.Addnew
                If Website.AddNew = False Then
                    MsgBox(Website.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return Nothing
                End If
        End Select


        ' The result of SaveAll is not checked, so save still returns True after this call.
        Website.SaveAll()
    End Function

    ''' <summary>
    ''' Only after a successful save is the multiple-add flag cleared and the host given the
    ''' record's WebsiteID as it stands after saving.
    ''' </summary>
    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If save() = False Then Exit Sub
        MultipeAdd = False
        RaiseEvent HideScreenOk(Website.WebsiteID)
    End Sub


    ''' <summary>
    ''' When BtnNew has already saved records, Cancel reports the last of them through HideScreenOk
    ''' rather than HideScreenCancel, so the host still learns of the saved work.
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            MultipeAdd = False
            RaiseEvent HideScreenOk(LastSavedWebsiteID)
        End If

    End Sub

    ''' <summary>
    ''' Each of the six required text fields that is empty appends its message and makes the result
    ''' False. Every failing field calls Focus, so the last failing one in order keeps focus: with
    ''' Title and Start Page both empty, Start Page ends focused. The collected message is shown or
    ''' spoken once at the end.
    ''' </summary>
    Public Function CheckInput() As Boolean
        CheckInput = True
        Dim NewRow As String = ""
        Dim Message As String = ""

        ' Line breaks are used only for the on-screen box; when sound is on, the messages run
        ' together for speaking.
        If options.Sound = False Then
            NewRow = Chr(13) & Chr(10)
        End If


        If status = Mode.Addnew Then

        End If


        'intCheckType = 1 being checked for saving
        'intCheckType = 2 being checked for validation / speaking

        If TxtTitle.Text = "" Then
            Message = Message & "Title is a required field. " & NewRow
            TxtTitle.Focus()
            ' The Tag ends as "2" because the "1" is overwritten straight away; the same pair
            ' appears for every required field.
            TxtTitle.Tag = "1"
            TxtTitle.Tag = "2"
            CheckInput = False
        End If

        If TxtHtmlPage.Text = "" Then
            Message = Message & "HTML Page is a required field. " & NewRow
            TxtHtmlPage.Focus()
            TxtHtmlPage.Tag = "1"
            TxtHtmlPage.Tag = "2"
            CheckInput = False
        End If

        If TxtConfigurationXML.Text = "" Then
            Message = Message & "XML File is a required field. " & NewRow
            TxtConfigurationXML.Focus()
            TxtConfigurationXML.Tag = "1"
            TxtConfigurationXML.Tag = "2"
            CheckInput = False
        End If

        If TxtUrlWebsite.Text = "" Then
            Message = Message & "Url WebSite is a required field. " & NewRow
            TxtUrlWebsite.Focus()
            TxtUrlWebsite.Tag = "1"
            TxtUrlWebsite.Tag = "2"
            CheckInput = False
        End If

        If TxtStartPage.Text = "" Then
            Message = Message & "Start Page is a required field. " & NewRow
            TxtStartPage.Focus()
            TxtStartPage.Tag = "1"
            TxtStartPage.Tag = "2"
            CheckInput = False
        End If


        If TxtPathSilverLight.Text = "" Then
            Message = Message & "Path Control is a required field. " & NewRow
            TxtPathSilverLight.Focus()
            TxtPathSilverLight.Tag = "1"
            TxtPathSilverLight.Tag = "2"
            CheckInput = False
        End If

        ' The dialog appears only when sound is off, while the speaker is called in both cases.
        If Message <> "" Then
            If options.Sound = False Then
                clsMessageBox.MessageBoxOK(Message, "Input Error", Window.GetWindow(Me))
            End If

            speaker.Speak("" & Message)
        End If
    End Function

    ''' <summary>
    ''' True from the moment BtnNew saves a record until OK or Cancel reports it.
    ''' </summary>
    Private Property MultipeAdd As Boolean
    Private LastSavedWebsiteID As Guid


    ''' <summary>
    ''' The id is captured before ShowForAddNew, because that call clears Website; status stays
    ''' Addnew for the next record.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If save() = False Then Exit Sub

        LastSavedWebsiteID = Website.WebsiteID
        MultipeAdd = True
        ShowForAddNew()
    End Sub

#End Region

#Region " txt title "
    ''' <summary>
    ''' Every field's GotFocus handler in the regions below does nothing but call ClossPopups, so
    ''' focusing any field goes through that one method.
    ''' </summary>
    Private Sub TxtTitle_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtTitle.GotFocus
        ClossPopups()
    End Sub
#End Region

#Region " cmb Groups "
    Private Sub CmbGroupID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbGroupID.GotFocus
        ClossPopups()
    End Sub

#End Region

#Region " txt Html Page "
    Private Sub TxtHtmlPage_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtHtmlPage.GotFocus
        ClossPopups()
    End Sub
#End Region

#Region " txt Config file "
    Private Sub TxtConfigurationXML_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtConfigurationXML.GotFocus
        ClossPopups()
    End Sub
#End Region

#Region " txt Url Website "
    Private Sub TxtUrlWebsite_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUrlWebsite.GotFocus
        ClossPopups()
    End Sub
#End Region

#Region " txt Start Page "
    Private Sub TxtStartPage_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtStartPage.GotFocus
        ClossPopups()
    End Sub
#End Region

#Region " txt Width Menu "
    Private Sub TxtWidthMenu_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtWidthMenu.GotFocus
        ClossPopups()
    End Sub
#End Region

#Region " Mobile Support "
    Private Sub ChkClickRegistration_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkClickRegistration.GotFocus
        ClossPopups()
    End Sub
#End Region

#Region " txt Database "
    Private Sub TxtDatabase_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDatabase.GotFocus
        ClossPopups()
    End Sub
#End Region

#Region " Display Popupmenu "
    Private Sub ChkFitToPage_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkFitToPage.GotFocus
        ClossPopups()
    End Sub
#End Region

#Region " Cmb Translations "
    Private Sub CmbTranslationsID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbTranslationsID.GotFocus
        ClossPopups()
    End Sub
#End Region

#Region " cmb colors "
    Private Sub TxtTopBackGround_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtTopBackGround.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtTopForeGround_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtTopForeGround.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtFrameBackground_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFrameBackground.GotFocus
        ClossPopups()
    End Sub


    Private Sub TxtPathSilverLight_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPathSilverLight.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtBorderRssFeedColor_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtBorderRssFeedColor.GotFocus
        ClossPopups()
    End Sub

#End Region

#Region " Startpicturue Url "
    Private Sub TxtStartPicturue_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtStartPicturue.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtStartPicturueUrl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtStartPicturueUrl.GotFocus
        ClossPopups()
    End Sub
#End Region


#Region " Close Popups of Dropdown Boxes "
    Public Sub ClossPopups()
        Try

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Only administrators get the groups dialog; everyone else sees a rights message and the combo
    ''' is left unchanged.
    ''' </summary>
    Public Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        If user.Administrator = True Then
            Dim scrGroupsGrid As New ScrGroupsGrid2
            ' The current pick is read before the dialog opens, falling back to the record's
            ' GroupID when the combo is empty, so the choice survives the reload.
            Dim GroupsID As Guid = Website.GroupID
            If CmbGroupID.SelectedValue <> "" Then GroupsID = New Guid(CmbGroupID.SelectedValue)
            scrGroupsGrid.Owner = Window.GetWindow(Me)
            ' ShowDialog blocks until the groups grid closes, so the reload below sees any groups
            ' added there.
            scrGroupsGrid.ShowDialog()
            Dim Groups As New Crm.ClsGroups
            ' The list is reloaded after the dialog so new groups show up; it selects the entry
            ' picked on screen, or the record's GroupID when none was picked.
            CmbGroupID.Init(Groups.DvwGroups, "GroupName", "GroupId", GroupsID)
        Else
            NorviTia.clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
        End If
    End Sub
#End Region

#Region " Connection String "
    Private _connectionstring As String

    ''' <summary>
    ''' The setter forwards the value to Website.ConnectionStringDatabase before storing its own
    ''' copy, which the getter returns.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            Website.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Runs on each group change. The group-based prefill happens only while HtmlPage is empty, so
    ''' fields typed or filled earlier are not overwritten. The Silverlight path and menu width
    ''' defaults at the end apply whenever those boxes are empty.
    ''' </summary>
    Public Sub ValueChange(ByVal Guid As String) Handles CmbGroupID.InputChanged
        If TxtHtmlPage.Text = "" Then
            Dim ParsedGroupID As System.Guid
            Dim GroupFilter As String = ""
            ' A value that does not parse as a Guid leaves GroupFilter unset instead of raising an
            ' error at this point.
            If System.Guid.TryParse(Guid, ParsedGroupID) Then GroupFilter = ParsedGroupID.ToString()

            Dim objRssFeed As New Crm.ClsRssFeed

            ' The filter text wraps the group id in the {guid {...}} form; a group with no feeds
            ' stops here with a message, before any field changes.
            Dim objRssView As DataView = objRssFeed.GetListRssFeed(" Groups.GroupID = {guid {" & GroupFilter & "}}")
            If objRssView.Count = 0 Then
                NorviTia.clsMessageBox.MessageBoxOK("You have no Rss Feeds in this categorie", "No Feeds Found")
                Exit Sub
            End If

            Dim objFavorites As New Crm.ClsFavorites
            Dim objFavoritesView As DataView = objFavorites.GetListFavorites(" Groups.GroupID = {guid {" & GroupFilter & "}}")
            ' Sorting on Sequence makes the first row's Url the start page; with no favorites,
            ' StartPage keeps its current text.
            objFavoritesView.Sort = "Sequence"

            If objFavoritesView.Count > 0 Then

                TxtStartPage.Text = objFavoritesView(0)("Url")

            End If

            Dim objGroup As New ClsGroups
            ' File names are the group name without spaces, e.g. "World News" gives
            ' "WorldNews.Html" and "WorldNews.xml". The second fetch then rewrites HtmlPage to
            ' "WorldNews.HTML", so the upper-case ending is what remains.
            If objGroup.Fetch(New Guid(Guid.ToString())) Then
                TxtHtmlPage.Text = objGroup.GroupName.Replace(" ", "") & ".Html"
                TxtConfigurationXML.Text = objGroup.GroupName.Replace(" ", "") & ".xml"
            End If
            If objGroup.Fetch(New Guid(Guid.ToString())) Then
                TxtHtmlPage.Text = objGroup.GroupName.Replace(" ", "") & ".HTML"
            End If

            ' The title always takes the name that objGroup holds, whether or not the fetches
            ' above returned True.
            TxtTitle.Text = objGroup.GroupName


        End If

        If TxtPathSilverLight.Text = "" Then
            ' Default Silverlight package, applied only when the box is empty.
            TxtPathSilverLight.Text = "RssFeed.xap"
        End If


        If TxtWidthMenu.Text = "" Then
            ' Default menu width as text, applied only when the box is empty.
            TxtWidthMenu.Text = "350"
        End If

    End Sub


End Class

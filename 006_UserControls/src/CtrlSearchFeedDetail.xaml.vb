' Edits one search feed record, with a name, a search URL, a next URL and a website, either as a
' new record or as an update of an existing one. The caller assigns SearchFeed, then sets
' ConnectionString, optionally fills DefaulValues and WordObject, and then calls ShowForAddNew or
' ShowForUpdate. Those methods set status, load the SearchFeed object and copy it into the text
' boxes. The OK and New buttons both go through save, which copies the boxes back and calls AddNew
' or Update depending on status. The control reports back to its host only through HideScreenOk or
' HideScreenCancel.
Imports System.Windows
Imports Settings
Imports DataAccess
Imports Crm
Imports NorviTia
Partial Public Class CtrlSearchFeedDetail
    Inherits System.Windows.Controls.UserControl

#Region "Varible"
    ''' <summary>
    ''' The value is chosen by the Show methods and stored in status; save uses it to choose between
    ''' Update and AddNew.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    ''' <summary>
    ''' From OK this carries the current feed's ID; from Cancel after a New click, it carries
    ''' LastSavedSearchFeedID.
    ''' </summary>
    Public Event HideScreenOk(ByVal SearchFeedID As Guid)
    Public Event HideScreenCancel()
    Dim status As Mode
    ''' <summary>
    ''' This text is inserted into the form title, so a value of "feed" gives "Add new feed".
    ''' </summary>
    Public WordObject As String = ""
    Private _SearchFeed As ClsSearchFeed
    Private _SearchFeedID As Guid
    ''' <summary>
    ''' Correction reads only the keys SearchFeedID, NameSearch, UrlSearch, UrlSearchNext and
    ''' Website, and ignores any other key.
    ''' </summary>
    Public DefaulValues As New Hashtable()
    Public Sub New()
        'initialisation code 
        Me.InitializeComponent()
    End Sub
    Public Property SearchFeed() As ClsSearchFeed
        Get
            Return _SearchFeed
        End Get
        Set(ByVal value As ClsSearchFeed)
            _SearchFeed = value
        End Set
    End Property
    Public Property SearchFeedID() As Guid
        Get
            Return _SearchFeedID
        End Get
        Set(ByVal value As Guid)
            _SearchFeedID = value
        End Set
    End Property
    ''' <summary>
    ''' Each key is optional. The SearchFeedID value must be text that New Guid can parse, or the
    ''' constructor throws.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("SearchFeedID") Then

            SearchFeed.SearchFeedID = New Guid(DefaulValues("SearchFeedID").ToString)

        End If
        If DefaulValues.ContainsKey("NameSearch") Then
            SearchFeed.NameSearch = CStr(DefaulValues("NameSearch"))

        End If
        If DefaulValues.ContainsKey("UrlSearch") Then
            SearchFeed.UrlSearch = CStr(DefaulValues("UrlSearch"))

        End If
        If DefaulValues.ContainsKey("UrlSearchNext") Then
            SearchFeed.UrlSearchNext = CStr(DefaulValues("UrlSearchNext"))

        End If
        If DefaulValues.ContainsKey("Website") Then
            SearchFeed.Website = CStr(DefaulValues("Website"))

        End If
    End Sub
    ''' <summary>
    ''' The steps must run in this order: Clear, then the defaults, then the screen copy, so the
    ''' boxes show the defaults instead of blank fields.
    ''' </summary>
    Public Sub ShowForAddNew()
        status = Mode.Addnew
        SearchFeed.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " + WordObject
    End Sub
#End Region
#Region "properties and methode"
    ''' <summary>
    ''' The ID is kept so that save can fetch the record again. Fetch runs before the title is
    ''' built, so a name of "News" gives "Update feed News".
    ''' </summary>
    Public Sub ShowForUpdate(ByVal SearchFeedID As Guid)
        status = Mode.Update
        _SearchFeedID = SearchFeedID
        SearchFeed.Fetch(SearchFeedID)
        txtTitleForm.Text = "Update " & WordObject + " " + SearchFeed.NameSearch
        PutInformationOnTheSreen()
    End Sub
    Public Sub PutInformationOnTheSreen()
        TxtNameSearch.Text = SearchFeed.NameSearch
        ' Setting focus here raises TxtNameSearch_GotFocus.
        TxtNameSearch.Focus()
        TxtUrlSearch.Text = SearchFeed.UrlSearch
        TxtUrlSearchNext.Text = SearchFeed.UrlSearchNext
        TxtWebsite.Text = SearchFeed.Website

    End Sub

    ''' <summary>
    ''' Returns False if CheckInput fails or if Update or AddNew fails. In update mode the record is
    ''' fetched again before the boxes are copied in, so any field this form does not edit keeps its
    ''' stored value.
    ''' </summary>
    Public Function save() As Boolean
        If Not CheckInput() Then Return False
        ' This is set before the write, so it stays True even when Update or AddNew fails below.
        Refresh.Refresh_SearchFeed = True
        Dim result = True
        If status = Mode.Update Then SearchFeed.Fetch(_SearchFeedID)
        SearchFeed.NameSearch = TxtNameSearch.Text

        SearchFeed.UrlSearch = TxtUrlSearch.Text

        SearchFeed.UrlSearchNext = TxtUrlSearchNext.Text

        SearchFeed.Website = TxtWebsite.Text

        Select Case status
            Case Mode.Update
                If Not SearchFeed.Update() Then
                    MsgBox(SearchFeed.ErrorMessage, , "Update Error")
                    result = False
                    Return result
                End If
            Case Mode.Addnew
                If Not SearchFeed.AddNew() Then
                    MsgBox(SearchFeed.ErrorMessage, , "Add new Error")
                    result = False
                    Return result
                End If
        End Select
        ' This line is reached only after Update or AddNew succeeds.
        SearchFeed.SaveAll()
        Return result
    End Function
#End Region
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        ' When save fails, the form stays open and keeps the typed values.
        If Not save() Then Exit Sub
        MultipeAdd = False
        RaiseEvent HideScreenOk(SearchFeed.SearchFeedID)

    End Sub
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After any successful New click, Cancel raises HideScreenOk instead of HideScreenCancel,
        ' because feeds were already saved; the ID sent is that of the last feed saved by New.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()

        Else
            MultipeAdd = False
            RaiseEvent HideScreenOk(LastSavedSearchFeedID)

        End If

    End Sub
#Region "Other fucntion"
    ''' <summary>
    ''' When message is not empty, it goes to a message box owned by this control's window only
    ''' while options.Sound is off, and it is passed to speaker.Speak in either case.
    ''' </summary>
    Public Function CheckInput() As Boolean
        Dim result As Boolean = True
        Dim lineBreak As String = ""
        Dim message As String
        If Not options.Sound Then lineBreak = vbCrLf

        If status = Mode.Addnew Then
        End If


        If message <> "" Then
            If Not options.Sound Then clsMessageBox.MessageBoxOK(message, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & message)

        End If
        Return result
    End Function

    ''' <summary>
    ''' This is True while at least one feed has been saved through New since the last OK or Cancel.
    ''' </summary>
    Private Property MultipeAdd() As Boolean
    Private LastSavedSearchFeedID As Guid
    ''' <summary>
    ''' ShowForAddNew sets status to Addnew, so after a New click during an update, the next entry
    ''' is saved as a new record.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        ' Set only after a successful save; OK and Cancel set it back to False.
        MultipeAdd = True
        LastSavedSearchFeedID = SearchFeed.SearchFeedID
        ShowForAddNew()
    End Sub
    Private Sub TxtNameSearch_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtNameSearch.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtUrlSearch_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUrlSearch.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtUrlSearchNext_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUrlSearchNext.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtWebsite_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtWebsite.GotFocus
        ClossPopups()
    End Sub

    Private _connectionstring As String
    Public Sub ClossPopups()
        Try
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The setter writes through to SearchFeed, so SearchFeed must be assigned before this property
    ''' is set.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            SearchFeed.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property
#End Region

End Class

Imports System
Imports System.IO
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Speech
Imports System.Speech.Synthesis
Imports System.Reflection
Imports CommonLib
Imports System.Security.Permissions

''' <summary>
''' Looks up a page's favicon on a background worker and raises Iconloaded with the icon's file name
''' once it is found; Refresh starts each lookup.
''' </summary>
Public Class ClsIcon
    ''' <summary>
    ''' The hosting browser control; its Url and its document's HEAD links feed each icon lookup.
    ''' </summary>
    Dim Brw As Clouds.CtrlInternet
    ''' <summary>
    ''' Holds the icon image from the last lookup that found an icon; a failed lookup leaves the
    ''' previous image in place.
    ''' </summary>
    Public iconImage As System.Windows.Media.Imaging.BitmapImage
    Property SaveNeeded As Boolean
    Property SaveFileName As String
    Public WithEvents TestWorker As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Replaced by Refresh on each real lookup and then shared by the worker thread and the
    ''' completion handler, so a new Refresh should not run while a lookup is in progress.
    ''' </summary>
    Dim Url As CommonLib.ClsUrl
    ''' <summary>
    ''' When True, the completion handler still stores the icon but does not raise Iconloaded.
    ''' </summary>
    Public IconLoadedSurpress As Boolean
    Public Event Iconloaded(ByVal FileNameICon As String)
    Public Sub New(ByVal internet As CtrlInternet)
        Brw = internet
    End Sub
    ''' <summary>
    ''' Creates a new worker for every call, so each lookup has its own worker and the previous one
    ''' is not reused.
    ''' </summary>
    Public Sub Dothework()
        TestWorker = New System.ComponentModel.BackgroundWorker
        TestWorker.WorkerReportsProgress = True
        TestWorker.WorkerSupportsCancellation = True
        TestWorker.RunWorkerAsync()
    End Sub
    ''' <summary>
    ''' Runs off the UI thread; only the fetch happens here, and all state changes wait until the
    ''' completion handler runs.
    ''' </summary>
    Private Sub TestWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles TestWorker.DoWork
        Url.getFavIcon()
    End Sub
    ''' <summary>
    ''' BackgroundWorker raises this on the thread that called RunWorkerAsync when that thread has a
    ''' synchronization context, so the UI-facing fields are updated there.
    ''' </summary>
    Private Sub TestWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles TestWorker.RunWorkerCompleted
        If Url.FavoriteIconExist Then
            ' SaveNeeded works once: it is cleared before saving, and an existing file at
            ' SaveFileName is never overwritten.
            If Me.SaveNeeded Then
                Me.SaveNeeded = False
                If Not IO.File.Exists(SaveFileName) Then
                    Url.save(SaveFileName)
                End If

            End If
            isLoaded = False
            ' Recording the domain lets Refresh skip later lookups for pages on the same domain.
            DomainIcon = Url.DomainName
            iconImage = Url.FavoriteIconImage
        End If
        If Url.FavoriteIconExist Then
            ' SaveFileName is then replaced with the lookup's own save name, so the event carries
            ' that name and not the one set before the lookup.
            SaveFileName = Url.fileNameSave
            If IconLoadedSurpress Then
            Else
                RaiseEvent Iconloaded(SaveFileName)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Uses the Url object built by the last Refresh and only updates its IconLocation, without
    ''' starting a lookup.
    ''' </summary>
    Function GetExtraNavigateElements()
        If Brw.Brw.Document IsNot Nothing Then
            Dim HtmlEl = Brw.Brw.Document.GetElementsByTagName("HEAD")

            If HtmlEl IsNot Nothing Then
                For j As Integer = 0 To HtmlEl.Count - 1
                    For i As Integer = 0 To HtmlEl(j).Children.Count - 1
                        ' The Rel value is upper-cased before comparing, so "shortcut icon" in any
                        ' case matches. Exit For leaves only the inner loop, so a later HEAD
                        ' element can still overwrite the location.
                        If HtmlEl(j).Children(i).GetAttribute("Rel").ToString.ToUpper = "SHORTCUT ICON" Then
                            Dim file As String = HtmlEl(j).Children(i).GetAttribute("href").ToString()
                            Url.IconLocation = file
                            Exit For
                        End If
                    Next
                Next
            End If
        End If
    End Function
    ''' <summary>
    ''' A call made while Needed is False only sets Needed back to True, so exactly one refresh is
    ''' skipped after Needed is cleared.
    ''' </summary>
    Function Refresh()
        If Needed Then
            Url = New CommonLib.ClsUrl(Brw.Url, options.Mapicons)
            ' A lookup starts only when the domain differs from the last one that produced an
            ' icon, because DomainIcon is set only on success. Example: after an icon is found for
            ' one domain, moving to another page on that domain skips the fetch.
            If Url.DomainName <> DomainIcon Then
                If Brw.Brw.Document IsNot Nothing Then
                    Dim HtmlEl = Brw.Brw.Document.GetElementsByTagName("HEAD")

                    If HtmlEl IsNot Nothing Then
                        For j As Integer = 0 To HtmlEl.Count - 1
                            For i As Integer = 0 To HtmlEl(j).Children.Count - 1
                                If HtmlEl(j).Children(i).GetAttribute("Rel").ToString.ToUpper = "SHORTCUT ICON" Then
                                    Dim file As String = HtmlEl(j).Children(i).GetAttribute("href").ToString()
                                    Url.IconLocation = file
                                    Exit For
                                End If
                            Next
                        Next
                    End If
                End If
                ' The HEAD scan above must finish before the worker starts, so the explicit icon
                ' link is known before the fetch.
                Me.Dothework()
            End If
        Else
            Needed = True
        End If

    End Function
    Property isLoaded As Boolean
    Property DomainIcon As String
    Property Needed As Boolean = True
End Class
''' <summary>
''' Holds per-tab browsing behaviour flags; the two properties with setters also update the host
''' control or related state.
''' </summary>
Public Class ClsBehavior
    Dim Brw As Clouds.CtrlInternet
    Public Sub New(ByVal internet As CtrlInternet)
        Brw = internet
    End Sub
    Property SecuredConnection As Boolean
    Property Blockpopup As Boolean
    Property PopupInNewTab As Boolean = True
    Property RssFeedPage As Boolean
    Property AutoLoad As Boolean
    Friend RssCheckSum As String
    Private _OpenRssfeeds As Boolean
    Property OpenRssfeeds As Boolean
        Get

            ' The global always-open option overrides the stored value, except on a page that is
            ' itself an RSS feed page.
            If options.RssAlwaysOpen And Not RssFeedPage Then
                Return True
            End If

            Return _OpenRssfeeds

        End Get
        Set(ByVal value As Boolean)
            ' Turning feeds on also resets RssCheckSum; turning them off leaves it unchanged.
            If value Then
                RssCheckSum = -1
            End If
            _OpenRssfeeds = value
        End Set
    End Property
    Property OpenLinksNewScreen As Boolean

    Property NeverCloseAuto As Boolean
    Private _HideNavigationBar As Boolean
    Property HideNavigationBar As Boolean
        Set(value As Boolean)
            If value Then
                ' The second assignment is the one that takes effect, so the panel ends up Hidden
                ' and keeps its layout space.
                Brw.PnlNavigation.Visibility = Visibility.Collapsed
                Brw.PnlNavigation.Visibility = Visibility.Hidden

            Else
                Brw.PnlNavigation.Visibility = Visibility.Visible
            End If
            _HideNavigationBar = value
        End Set
        Get
            Return _HideNavigationBar
        End Get
    End Property
    Property ConfirmationBeforeClose
End Class
''' <summary>
''' Keeps the stored logon data for a page, shows it in the host's logon panel and can type it into
''' the page's form fields.
''' </summary>
Public Class ClsLogon
    Dim Brw As Clouds.CtrlInternet
    Public Sub New(ByVal D As CtrlInternet)
        Brw = D
    End Sub
    Private _ShowLogonBox As Boolean
    Property ShowLogonBox As Boolean
        Set(value As Boolean)
            If LogonID <> "" Then
                Brw.TBLogon.Visibility = Visibility.Visible
                Brw.LblLogon.Visibility = Visibility.Visible
                Brw.txtCopyLogon.Visibility = Visibility.Visible
            Else
                Brw.TBLogon.Visibility = Visibility.Hidden
                Brw.LblLogon.Visibility = Visibility.Hidden
                Brw.txtCopyLogon.Visibility = Visibility.Hidden
            End If
            If LogonPassWord <> "" Then
                Brw.txtCopyPassWord.Visibility = Visibility.Visible
            Else
                Brw.txtCopyPassWord.Visibility = Visibility.Hidden
            End If
            If value Then
                Brw.PnlLogon.Visibility = Visibility.Visible
            Else
                Brw.PnlLogon.Visibility = Visibility.Collapsed
                Brw.PnlLogon.Visibility = Visibility.Hidden
            End If
            ' NaN height makes WPF size the panel to its content.
            If value Then Brw.PnlLogon.Height = Double.NaN
            _ShowLogonBox = value
        End Set
        Get
            Return _ShowLogonBox
        End Get
    End Property
    Private _aoountName As String
    Property AccountName As String
        Set(value As String)
            Brw.txtAccount.Text = value
            _aoountName = value
        End Set
        Get
            Return _aoountName
        End Get
    End Property
    Private _LogonID As String = ""
    Property LogonID As String
        Set(value As String)
            ' An empty value leaves the previous text in TBLogon, but the stored ID is still
            ' cleared.
            If value <> "" Then
                Brw.TBLogon.Text = value

                Brw.PnlLogon.Height = Double.NaN
            End If
            _LogonID = value
        End Set
        Get
            Return _LogonID
        End Get
    End Property
    Property PsWdID As Guid
    Private _LogonPassWord As String
    Property LogonPassWord As String
        Set(value As String)
            If value = "" Then
                Brw.txtCopyPassWord.Visibility = Visibility.Collapsed
            Else
                Brw.txtCopyPassWord.Visibility = Visibility.Visible
            End If
            _LogonPassWord = value


        End Set
        Get
            Return _LogonPassWord
        End Get
    End Property
    Property LogonHTMLFiekd As String
    Property PasswordHTMLFiekd As String
    Public LogOk As Boolean = False
    Public PassWordOk As Boolean = False
    ''' <summary>
    ''' Set when the logon comes from a grid selection; nothing in this class reads it.
    ''' </summary>
    Public FromSelection As Boolean = False 'get logon from gridview

    Function SetFocus()
        If Brw.Brw.Document IsNot Nothing Then
            Brw.Brw.Document.Focus()
        End If
    End Function
    ''' <summary>
    ''' Expects a loaded document. LogOk and PassWordOk stay set between calls, so once both fields
    ''' have been filled, later calls return at once until the flags are reset elsewhere.
    ''' </summary>
    Function FillInLogon()
        If LogonID = "" Then Exit Function
        If LogOk = True And PassWordOk = True Then Exit Function
        Dim z As Integer
        Dim All As HtmlElementCollection = Brw.Brw.Document.All
        ' These flags are True when no explicit field name is stored, which selects the
        ' name-guessing pass below in place of the exact-name pass.
        Dim LogonFiekld As Boolean = True
        Dim PasswordFiekld As Boolean = True
        If LogonHTMLFiekd <> "" Then
            LogonFiekld = False
        End If
        If PasswordHTMLFiekd <> "" Then
            PasswordFiekld = False
        End If
        For z = 0 To All.Count - 1
            ' Explicit names are matched without regard to case against INPUT and IFRAME elements,
            ' and every element with a matching name gets the value.
            If All(z).TagName.ToUpper = "INPUT" Or All(z).TagName.ToUpper = "IFRAME" Then
                If Not LogonFiekld Then
                    If All(z).Name.ToUpper = LogonHTMLFiekd.ToUpper Then
                        LogOk = True
                        All(z).SetAttribute("Value", LogonID)

                    End If
                End If
                If Not PasswordFiekld Then
                    If All(z).Name.ToUpper = PasswordHTMLFiekd.ToUpper Then
                        PassWordOk = True
                        All(z).SetAttribute("Value", LogonPassWord)
                    End If
                End If
            End If
            ' Guessing applies only to elements whose tag name is exactly "INPUT".
            If All(z).TagName = "INPUT" Then
                If LogonFiekld Then
                    ' Any name containing NAME, USER, MAIL or LOG counts as the logon field.
                    ' Example: "j_username" contains both NAME and USER and gets LogonID.
                    If InStr(1, All(z).Name.ToUpper, "NAME") <> 0 Or InStr(1, All(z).Name.ToUpper, "USER") <> 0 Or InStr(1, All(z).Name.ToUpper, "MAIL") <> 0 Or InStr(1, All(z).Name.ToUpper, "LOG") <> 0 Then
                        LogOk = True
                        All(z).SetAttribute("Value", LogonID)
                    End If
                End If
                If PasswordFiekld Then
                    ' Any name containing PAS counts as the password field. Example: "passwd"
                    ' matches, so it is filled with LogonPassWord.
                    If InStr(1, All(z).Name.ToUpper, "PAS") <> 0 Then
                        PassWordOk = True
                        All(z).SetAttribute("Value", LogonPassWord)
                    End If
                End If
            End If
        Next
    End Function
    Private _LogonPassHint As String
    Property LogonPassHint As String
        Set(value As String)
            Brw.TbHind.Text = value
            _LogonPassHint = value
        End Set
        Get
            Return _LogonPassHint
        End Get
    End Property

End Class

''' <summary>
''' Pairs a title with a link and gives each instance a new GUID string as its identifier; the
''' properties are untyped, so they hold Object values.
''' </summary>
Public Class HLinks
    Public Sub New(ByVal Title As String, ByVal link As String)
        _title = Title
        _Link = link
        _UniqueIdentifier = Guid.NewGuid.ToString
    End Sub
    Dim _title As String
    Dim _Link As String
    Dim _UniqueIdentifier As String
    Property Title
        Get
            Return _title
        End Get
        Set(value)
            _title = value
        End Set
    End Property
    Property Link

        Get
            Return _Link
        End Get
        Set(value)
            _Link = value
        End Set
    End Property
    Property UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(value)
            _UniqueIdentifier = value
        End Set
    End Property
End Class


''' <summary>
''' Marked COM-visible so its public methods and events can be reached through COM; the class-level
''' FullTrust demand applies to callers of its members.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
Public Class scripting
    Public Event RsfeedActivate(ByVal Url As String, ByVal Name As String, ByVal autoOpen As String)
    Public Event DoDataBaseOpen(ByVal database As String, ByVal Encription As Boolean)
    Public Event AddToFavoriteLink(ByVal File As String, ByVal name As Boolean, ByVal type As String)

    ''' <summary>
    ''' One shared client serves every import, and the completion handler is attached for each
    ''' request and removed when that request finishes.
    ''' </summary>
    Dim xmlClient As New System.Net.WebClient
    Public Sub AddFavorite(ByVal File As String, ByVal name As String)
        ' Only administrators can add favorites, and even they must confirm first.
        If user.Administrator = False Then Exit Sub
        If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to add " + name + "(" + File + ") to your favorite links ", "Add to Favorites") Then
            Dim sl As New Crm.ClsFavorites
            sl.Name = name
            sl.Url = File
            sl.AddNew()
        End If
    End Sub
    Function ImportXML(ByVal FileNameDownload As String, ByVal Title As String)
        If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to import the links from " + Title, "Albatross Rss") = True Then
            FileNameDownload = FileNameDownload
            ' The handler is attached before the download starts, so a quick completion is not
            ' missed.
            AddHandler xmlClient.DownloadStringCompleted, AddressOf DownloadCompleteLocal
            xmlClient.DownloadStringAsync(New Uri(FileNameDownload))
        End If
    End Function
    Public Sub DownloadCompleteLocal(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs)
        Try
            ' Detaching first keeps a later ImportXML call from running this handler twice.
            RemoveHandler xmlClient.DownloadStringCompleted, AddressOf DownloadCompleteLocal
            Dim fi As New Crm.Import
            ' Reading e.Result throws if the download failed, and the outer Catch reports that
            ' case.
            Dim file As String = options.MapDocuments + "_tmpImport4987878123AUYT.xml"
            My.Computer.FileSystem.WriteAllText(file, e.Result, False)
            Try
                If fi.ImportXml(file) = True Then
                    NorviTia.clsMessageBox.MessageBoxOK("Import " + file + " succesfull", "Albatross Rss")
                Else
                    NorviTia.clsMessageBox.MessageBoxOK("Error Import " + file, "Albatross Rss")
                End If
                ' The temporary file is deleted whether the import succeeded or returned False,
                ' and every view is then refreshed.
                IO.File.Delete(file)
                Refresh.AllRefresh()
            Catch exImport As Exception
                ' If the import throws, the temporary file is still removed before the error is
                ' shown.
                If IO.File.Exists(file) Then IO.File.Delete(file)
                NorviTia.clsMessageBox.MessageBoxOK("Error Import " + file + " " + exImport.Message, "Albatross Rss")
            End Try
        Catch ex As Exception
            NorviTia.clsMessageBox.MessageBoxOK("Error Import " + ex.Message, "Albatross Rss")
        End Try
    End Sub
    ''' <summary>
    ''' Only administrators can add feeds; the feed is saved only if the user confirms and then
    ''' picks a group in the dialog.
    ''' </summary>
    Public Sub AddRssFeed(ByVal File As String, ByVal name As String, Encoding As String)
        If user.Administrator = False Then Exit Sub
        If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to add " + name + "(" + File + " to your rssfeeds  ", "Add to Rss Feed") Then
            Dim Rf As New Crm.ClsRssFeed
            Dim SelectionScreen As New UserControls.ScrGroupsSelection
            SelectionScreen.SetSelectionStatus()
            SelectionScreen.ShowDialog()
            If SelectionScreen.ReturnOk Then
                Rf.GroupID = SelectionScreen.GroupID
                Rf.Name = name
                Rf.Url = File
                ' The new feed refreshes every 600 seconds, which is ten minutes.
                Rf.RefreshSeconds = 600
                Rf.Refresh = True
                Rf.Encoding = Encoding
                Rf.RefreshByOpen = True
                Rf.AddNew()
            End If
        End If
    End Sub

    Public Sub RssFeed(ByVal File As String, ByVal name As String, ByVal AutoOpen As String)
        RaiseEvent RsfeedActivate(File, name, AutoOpen)
    End Sub
    Function DataBaseOpen(ByVal File As String, enscription As String)
        Dim Encri As Boolean
        ' Only "1" or "true" in any case turns on encryption; every other value leaves it False.
        If enscription = "1" Or enscription.ToUpper = "TRUE" Then
            Encri = True
        End If
        RaiseEvent DoDataBaseOpen(File, Encri)

    End Function

    ''' <summary>
    ''' status "2" starts a separate process, "3" opens the database in this session through
    ''' DoDataBaseOpen, and any other value asks the user which of the two to do.
    ''' </summary>
    Function DataBase(ByVal File As String, enscription As String, status As String)
        Try


            Dim Encri As Boolean
            Dim e As String = ""
            If enscription = "1" Or enscription.ToUpper = "TRUE" Then
                e = " /ED"
                Encri = True
            End If
            Select Case status.Trim
                Case "2"
                Case "3"
                Case Else
                    If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to open the database in the current session? ", "Start Database") Then
                        status = "3"
                    Else
                        status = "2"
                    End If
            End Select
            Select Case status
                Case "2"
                    Dim Pr As New Process
                    ' An empty file gives only the flag, for example " /ED". Otherwise the quoted
                    ' path comes first, for example "C:\a b.db" /ED.
                    Pr.StartInfo.Arguments = If(String.IsNullOrEmpty(File), "", QuoteArgument(File)) + e
                    Pr.StartInfo.Verb = ""
                    ' The new process runs Clouds.exe from the folder of the running assembly.
                    Pr.StartInfo.FileName = GetMapExecutable() + "Clouds.exe"
                    Pr.Start()
                Case "3"
                    RaiseEvent DoDataBaseOpen(File, Encri)
            End Select
        Catch ex As Exception
            NorviTia.clsMessageBox.MessageBoxOK("Error Start Database " + ex.Message, "Start Database")
        End Try
    End Function
    ''' <summary>
    ''' Wraps a value in double quotes and escapes it so it is read back as one argument under the
    ''' usual Windows command-line rules. Backslashes are doubled only before a quote, whether that
    ''' quote is in the value or is the closing one.
    ''' </summary>
    Private Shared Function QuoteArgument(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder()
        sb.Append(""""c)
        Dim backslashes As Integer = 0
        For Each c As Char In value
            If c = "\"c Then
                backslashes += 1
            ElseIf c = """"c Then
                ' Each pending backslash is doubled and one more escapes the quote. Example: a"b
                ' becomes "a\"b".
                sb.Append("\"c, backslashes * 2 + 1)
                sb.Append(c)
                backslashes = 0
            Else
                ' Backslashes that are not followed by a quote stay as they are.
                sb.Append("\"c, backslashes)
                sb.Append(c)
                backslashes = 0
            End If
        Next
        ' Trailing backslashes are doubled so they do not escape the closing quote. Example:
        ' C:\dir\ becomes "C:\dir\\".
        sb.Append("\"c, backslashes * 2)
        sb.Append(""""c)
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Returns the directory of the running assembly passed through plusbar, and DataBase appends
    ''' the executable name to this result directly.
    ''' </summary>
    Function GetMapExecutable() As String
        Dim str = System.Reflection.Assembly.GetExecutingAssembly.Location
        str = IO.Path.GetDirectoryName(str)
        str = CommonLib.CommonFunctions.plusbar(str)
        Return str
    End Function
End Class

' Main window code that picks the active database, seeds the connection table from .alb files on
' disk, creates working folders and reacts to events raised by ColTabItems. The shared options
' object carries the database path, the encryption flag, folder paths and the StartUp and PreOpen
' switches that these methods read and change. Background work runs through the Tmr
' DispatcherTimer: setPriority and the tick handler stop it, let ColTabItems act, then restart it
' through OpenTimerIfNeeded only when PreOpen is set. Tab count events switch between the start
' screen and the tab control.
Imports System.Runtime.InteropServices
Imports System.Windows.Controls
Imports System.Windows.Forms

Imports System.Net
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports mshtml
Imports System.Windows
Imports Crm
Imports System.IO
Imports Interfaces


Partial Public Class Main
    Inherits System.Windows.Window

#Region "variables"

    Dim Tmr As DispatcherTimer

    Dim handler As EventHandler
    Dim LastUrlRssfeed As String
#End Region

    ''' <summary>
    ''' Tries the default connection's sources in order: an Access file path, then a plain
    ''' connection string, then the Encryption value used as the database with encryption on. If
    ''' Fetch fails, options keep their previous values.
    ''' </summary>
    Public Function SetDefaultDatabase() As Object
        Dim conn As New ClsConnections(ClsGlobal.ConnectionDatabase)
        Dim connectionID As Guid = conn.GetDefaultID
        If conn.Fetch(connectionID) Then
            If conn.AccesDatabase <> "" Then
                options.Database = conn.AccesDatabase
                If Not IO.File.Exists(options.Database) Then
                    ' Falls back to clouds.alb in the executable folder. The path is built by
                    ' plain concatenation, with no separator added.
                    If IO.File.Exists(GetMapExecutable() & "clouds.alb") Then
                        options.Database = GetMapExecutable() & "clouds.alb"
                    Else
                        MsgBox("Database not found. Put an Albatross Database with the name clouds.alb in the map " & GetMapExecutable() & " or restore this database " & options.Database & " and try it again")
                        If Debugger.IsAttached Then Debugger.Break()
                    End If
                End If
                options.Encryption = False
            Else
                If (conn.ConnectionString <> "") Then
                    options.Database = conn.ConnectionString
                    options.Encryption = False
                Else
                    options.Database = conn.Encryption
                    options.Encryption = True
                End If
            End If
        End If
    End Function

   
    ''' <summary>
    ''' Runs only when the connection table is empty. It scans the documents folder first, then the
    ''' executable folder, and stops after the first folder holding at least one .alb file. Any
    ''' exception ends the scan silently, for example a missing documents folder making GetFiles
    ''' throw, and the table may then stay empty.
    ''' </summary>
    Public Sub LoadConnectionTable()
        Try
            Dim conn As New ClsConnections(ClsGlobal.ConnectionDatabase)
            If conn.DvwConnections.Count > 0 Then
                Exit Sub
            Else
                conn.DeleteAll()
                Dim subfolder As String
                Dim tpath As DirectoryInfo
                For z As Integer = 1 To 2
                    subfolder = ""
                    Select Case z
                        Case 1
                            tpath = New DirectoryInfo(options.MapDocuments)
                        Case 2
                            tpath = New DirectoryInfo(GetMapExecutable)
                    End Select
                    Dim cols As System.IO.FileInfo() = tpath.GetFiles("*.alb")
                    Dim vla As Boolean
                    For Each foundFile As IO.FileInfo In cols
                        vla = True
                        Dim conn1 As New ClsConnections(ClsGlobal.ConnectionDatabase)
                        conn1.Name = System.IO.Path.GetFileNameWithoutExtension(foundFile.FullName)
                        ' A file named new is skipped, and only clouds becomes the default
                        ' connection.
                        If conn1.Name <> "new" Then
                            If conn1.Name = "clouds" Then
                                conn1.DefaultValue = True
                            End If
                            conn1.AccesDatabase = foundFile.FullName
                            ' Single quotes are doubled for the filter expression, so a name it's
                            ' becomes [Name]= 'it''s'. A row is added only when no connection has
                            ' that name yet.
                            Dim dvw1 As DataView = conn1.GetListConnections("[Name]= '" & Replace(conn1.Name, "'", "''") & "'")
                            If dvw1.Count = 0 Then
                                conn1.AddNew()
                            End If
                        End If
                    Next
                    If vla Then
                        Exit Sub
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates the combined folder plus the icon and document folders. Each is checked separately,
    ''' and any error is swallowed, so a failure leaves the later folders uncreated.
    ''' </summary>
    Public Sub CreateMapsIfNotExist(ByVal firstFolder As String, ByVal SecondFolder As String)
        Try
            If Not System.IO.Directory.Exists(firstFolder & SecondFolder) Then
                System.IO.Directory.CreateDirectory(firstFolder & SecondFolder)
            End If
            If Not System.IO.Directory.Exists(options.Mapicons) Then
                System.IO.Directory.CreateDirectory(options.Mapicons)
            End If
            If Not System.IO.Directory.Exists(options.MapDocuments) Then
                System.IO.Directory.CreateDirectory(options.MapDocuments)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Gives StackPnl accordion behaviour: every other Expander in the panel is collapsed, matched
    ''' by Name. Children that are not Expanders are left alone.
    ''' </summary>
    Private Sub DoExpand(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim exp As Expander = CType(sender, Expander)
        Dim searchname As String = exp.Name
        For i As Integer = 0 To StackPnl.Children.Count - 1
            Dim v1 As Visual = StackPnl.Children(i)
            If v1.GetType.ToString = "System.Windows.Controls.Expander" Then
                Dim exp1 As Expander = CType(StackPnl.Children(i), Expander)
                If exp1.Name = searchname Then
                Else
                    exp1.IsExpanded = False
                End If
            End If
        Next
    End Sub


#Region "Tabel Methods"

    Private Sub Tmr_Elapsed(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Stopping first means no further tick is queued while ExecuteJobs runs. The timer
        ' restarts only afterwards and only if PreOpen is set.
        Tmr.Stop()
        ColTabItems.ExecuteJobs()
        OpenTimerIfNeeded()

    End Sub

    Private Sub Window1_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Window1.Loaded

    End Sub

    Private Sub TblBasic_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles TblBasic.SelectionChanged
        ' Selection changes made while the application is still starting do not reprioritise the
        ' tabs.
        If options.StartUp Then Exit Sub
        setPriority(TblBasic.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Uses the same stop, act, restart pattern as the tick handler, so the new priority takes
    ''' effect before the next tick.
    ''' </summary>
    Public Sub setPriority(ByVal index As Integer)
        Tmr.Stop()
        ColTabItems.setPriority(index)
        OpenTimerIfNeeded()
    End Sub

    Public Sub OpenTimerIfNeeded()
        If options.PreOpen Then
            Tmr.IsEnabled = True
            Tmr.Start()
        End If
    End Sub


    Private Sub NavigateToURlRssFeedList(ByVal url As List(Of String))
        AddToTabUrlRssFeed(url, "Link")
    End Sub

    ''' <summary>
    ''' Handles the same navigateToURl event as NavigateToURl, so both run for each raised URL. This
    ''' one adds the URL only when EvaluateUrlString returns False.
    ''' </summary>
    Private Sub NavigateToURlRssFeed(ByVal url As String) Handles ColTabItems.navigateToURl
        If Not GlobalInternet.EvaluateUrlString(url, "") Then
            AddToTabUrlRssFeed(url, "Link")
        End If
    End Sub

    Private Sub NavigateToURl(ByVal url As String) Handles ColTabItems.navigateToURl
        AddToTabUrl(url, "Link")
    End Sub

    Private Sub AllClosed() Handles ColTabItems.Notabs
        ShowStartScreen()
    End Sub

    ''' <summary>
    ''' Known feed URLs are updated to auto-open links. New ones are added with the name cut to 50
    ''' characters, so an 80-character name keeps its first 50. The same rss object is reused for
    ''' every item.
    ''' </summary>
    Private Sub RssFeedsFound(ByVal feeds As RssFeedsFromPage) Handles ColTabItems.RssFeedsFound
        Dim rss As New ClsRssFeed(ClsGlobal.ConnectionDatabase, True)
        For i As Integer = 0 To feeds.RssFeedsItems.Count - 1
            Dim id As Guid
            If rss.UrlExist(feeds.RssFeedsItems(i).RssLink, id) Then
                rss.Fetch(id)
                rss.AutoOpenlinks = True
                rss.Update()
            Else
                rss.Name = Strings.Left(feeds.RssFeedsItems(i).RssName, 50)
                rss.Url = feeds.RssFeedsItems(i).RssLink
                rss.RefreshByOpen = True
                rss.AutoOpenlinks = True
                rss.AddNew()
            End If
        Next
        GeneralRssFeed.RssAutoLoad = True
        ' MakeViewStateRssFeedAction runs in both branches. Load is called only when a selection
        ' view already exists.
        If RssFeedActionSelection Is Nothing Then
            MakeViewStateRssFeedAction()
        Else
            MakeViewStateRssFeedAction()
            RssFeedActionSelection.Load()
        End If

    End Sub

    ''' <summary>
    ''' Shows the start box and hides the tab control. It also disables the close menus and the
    ''' browser menus, because no tab is left to act on.
    ''' </summary>
    Public Sub ShowStartScreen()
        stpBox.Visibility = Windows.Visibility.Visible
        TblBasic.Visibility = Windows.Visibility.Hidden
        MnuClearAll.IsEnabled = False
        MnuBrowerCloseTab.IsEnabled = False
        BrowserMenus(False)
    End Sub
    ''' <summary>
    ''' The encryption flag and the database are only switched after all tabs were cleared.
    ''' </summary>
    Private Sub DatabaseOpen(ByVal database As String, ByVal Encription As Boolean) Handles ColTabItems.DoDatabaseOpen
        ' If clearAll returns False, the database and encryption flag stay unchanged and
        ' setDatabase is not called.
        If ColTabItems.clearAll(False) Then
            If Encription Then
                options.Encryption = True
            Else
                options.Encryption = False
            End If
            options.Database = database
            setDatabase(False, "")
        End If
    End Sub
    ''' <summary>
    ''' The reverse of ShowStartScreen, except that BrowserMenus is not called here.
    ''' </summary>
    Private Sub MoreAsOne() Handles ColTabItems.moreasOne
        stpBox.Visibility = Windows.Visibility.Hidden
        TblBasic.Visibility = Windows.Visibility.Visible
        MnuClearAll.IsEnabled = True
        MnuBrowerCloseTab.IsEnabled = True
    End Sub

#End Region

#Region "Pages"

    ''' <summary>
    ''' Public entry point that only rebuilds the RSS feed action view state.
    ''' </summary>
    Public Sub ImgMakeVisibleRssFeedAction()
        MakeViewStateRssFeedAction()

    End Sub

   
#End Region

#Region "Controls"
    ''' <summary>
    ''' WithEvents fields let the Handles clauses in this class attach to these controls. Some
    ''' panels and images are created here with New, while the remaining fields have no initializer.
    ''' </summary>
    Friend WithEvents Window1 As Main
    Friend WithEvents MnuSelectconnection As System.Windows.Controls.MenuItem
    Friend WithEvents MnuDefaulConnection As System.Windows.Controls.MenuItem
    Friend WithEvents MnuMaintenanceConnection As System.Windows.Controls.MenuItem
    Friend WithEvents MnuNewDataBase As System.Windows.Controls.MenuItem
    Friend WithEvents MnuOverview As System.Windows.Controls.MenuItem
    Friend WithEvents MnuCloseApp As System.Windows.Controls.MenuItem
    Friend WithEvents StpMnu_NewsPages As New System.Windows.Controls.StackPanel
    Friend WithEvents StpmnuRssFeedBuilder As New System.Windows.Controls.StackPanel
    Friend WithEvents ImgMnuDefaultSearch As System.Windows.Controls.Image
    Friend WithEvents ImgMnuClearAll As System.Windows.Controls.Image
    Friend WithEvents StpMnuSearchPage As New System.Windows.Controls.StackPanel
    Friend WithEvents ImgMnuSearchPage As System.Windows.UIElement
    Friend WithEvents StpMnuFavorite As New System.Windows.Controls.StackPanel
    Friend WithEvents ImgMnuFavorite As System.Windows.UIElement
    Friend WithEvents StpMnuClouds As New System.Windows.Controls.StackPanel
    Friend WithEvents StpMnuFavoriteGroup As New System.Windows.Controls.StackPanel
    Friend WithEvents ImgMnuFavoriteGroup As System.Windows.UIElement
    Friend WithEvents StpMnuMap As New System.Windows.Controls.StackPanel
    Friend WithEvents ImgMnuMap As System.Windows.UIElement
    Friend WithEvents StpmnuProgram As New System.Windows.Controls.StackPanel
    Friend WithEvents ImgmnuProgram As System.Windows.UIElement
    Friend WithEvents StpmnuHistory As New System.Windows.Controls.StackPanel
    Friend WithEvents stpBox As System.Windows.UIElement
    Friend WithEvents imgStart As New System.Windows.Controls.Image
#End Region

End Class

' Copies records from one database to another by pointing the same record object first at the
' source connection string and then at the target one. Each method takes a list of IDs and fetches
' each one from the source, skipping IDs the source lacks. It writes the record to the target as
' an update when a second object finds that ID there, and as an insert otherwise. Records that
' carry a GroupID copy their group first the same way. ExportMultipleLink also follows its link
' rows to the records they reference, and Liston wraps one ID in a list so single records can
' reuse the list methods.
Imports DataBase
Public Class ExportBuisinessDataBase

    Public Sub ExportSearchFeed(ByVal LstSearchFeed As List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        Dim tbl0 As New ClsSearchFeed
        Dim tblTo As New ClsSearchFeed
        For i As Integer = 0 To LstSearchFeed.Count - 1
            ' Reset on every pass because the previous pass left tbl0 pointing at the target.
            ' Without it, the second ID would be read from the target.
            tbl0.ConnectionStringDatabase = connectionfrom
            If tbl0.Fetch(LstSearchFeed(i)) Then
                ' tbl0 keeps the values fetched from the source and only its connection changes,
                ' so Update or AddNew writes those values into the target.
                tbl0.ConnectionStringDatabase = ConnectionTo
                tblTo.ConnectionStringDatabase = ConnectionTo
                ' tblTo only probes the target: its fetched values are not used, and a row found
                ' there is overwritten from tbl0.
                If tblTo.Fetch(LstSearchFeed(i)) Then
                    tbl0.Update()
                Else
                    ' Nothing resets NoNewGuid, so it stays True on tbl0 for every later pass of
                    ' this loop.
                    tbl0.NoNewGuid = True
                    tbl0.AddNew()
                End If
            End If
        Next
    End Sub

    Public Sub ExportClouds(ByVal LstClouds As List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        Dim tbl0 As New ClsClouds
        Dim tblTo As New ClsClouds
        For i As Integer = 0 To LstClouds.Count - 1
            tbl0.ConnectionStringDatabase = connectionfrom
            If tbl0.Fetch(LstClouds(i)) Then
                ' The group is copied before the cloud row is written, through separate ClsGroups
                ' objects, so tbl0 keeps its state. It runs even if the group already exists in
                ' the target, where it becomes an update.
                ExportGroups(Liston(tbl0.GroupID), connectionfrom, ConnectionTo)
                tbl0.ConnectionStringDatabase = ConnectionTo
                tblTo.ConnectionStringDatabase = ConnectionTo
                If tblTo.Fetch(LstClouds(i)) Then
                    tbl0.Update()
                Else
                    tbl0.NoNewGuid = True
                    tbl0.AddNew()
                End If
            End If
        Next
    End Sub

    Public Sub ExportTranslations(ByVal LstTranslations As List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        Dim tbl0 As New ClsTranslations
        Dim tblTo As New ClsTranslations
        For i As Integer = 0 To LstTranslations.Count - 1
            tbl0.ConnectionStringDatabase = connectionfrom
            If tbl0.Fetch(LstTranslations(i)) Then
                tbl0.ConnectionStringDatabase = ConnectionTo
                tblTo.ConnectionStringDatabase = ConnectionTo
                If tblTo.Fetch(LstTranslations(i)) Then
                    tbl0.Update()
                Else
                    tbl0.NoNewGuid = True
                    tbl0.AddNew()
                End If
            End If
        Next
    End Sub

    Public Sub ExportFavorites(ByVal LstFavorites As List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        Dim tbl0 As New ClsFavorites
        Dim tblTo As New ClsFavorites
        For i As Integer = 0 To LstFavorites.Count - 1
            tbl0.ConnectionStringDatabase = connectionfrom
            If tbl0.Fetch(LstFavorites(i)) Then
                ExportGroups(Liston(tbl0.GroupID), connectionfrom, ConnectionTo)
                tbl0.ConnectionStringDatabase = ConnectionTo
                tblTo.ConnectionStringDatabase = ConnectionTo
                If tblTo.Fetch(LstFavorites(i)) Then
                    tbl0.Update()
                Else
                    tbl0.NoNewGuid = True
                    tbl0.AddNew()
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Groups have no parent to copy first. The child methods in this class call this with a one-ID
    ''' list from Liston.
    ''' </summary>
    Public Sub ExportGroups(ByVal LstGroups As List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        Dim tbl0 As New ClsGroups
        Dim tblTo As New ClsGroups
        For i As Integer = 0 To LstGroups.Count - 1
            tbl0.ConnectionStringDatabase = connectionfrom
            If tbl0.Fetch(LstGroups(i)) Then
                tbl0.ConnectionStringDatabase = ConnectionTo
                tblTo.ConnectionStringDatabase = ConnectionTo
                If tblTo.Fetch(LstGroups(i)) Then
                    tbl0.Update()
                Else
                    tbl0.NoNewGuid = True
                    tbl0.AddNew()
                End If
            End If
        Next
    End Sub
    Public Sub ExportMap(ByVal LstMap As List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        Dim tbl0 As New ClsMap
        Dim tblTo As New ClsMap
        For i As Integer = 0 To LstMap.Count - 1
            tbl0.ConnectionStringDatabase = connectionfrom
            If tbl0.Fetch(LstMap(i)) Then
                tbl0.ConnectionStringDatabase = ConnectionTo
                tblTo.ConnectionStringDatabase = ConnectionTo
                ' Map rows get NoNewGuid set before the branch, so it is also True when an
                ' existing target row is updated. Unlike clouds or favorites, maps copy no group.
                tbl0.NoNewGuid = True
                If tblTo.Fetch(LstMap(i)) Then
                    tbl0.Update()
                Else
                    tbl0.NoNewGuid = True
                    tbl0.AddNew()
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Works on Long IDs and never probes the target: each root is inserted, so copying the same
    ''' root twice gives two roots in the target. The root ID is read from tbl0 after AddNew, and
    ''' every copied item takes it as its RssFeedRootID in place of the source value.
    ''' </summary>
    Public Sub ExportRssFeedRoot(ByVal LstRssFeedRoot As List(Of Long), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        Dim tbl0 As New ClsRssFeedRoot
        Dim tblTo As New ClsRssFeedRoot
        Dim tblSub As New ClsRssFeedItem

        Dim RssFeedRootID As Long

        For i As Integer = 0 To LstRssFeedRoot.Count - 1
            tbl0.ConnectionStringDatabase = connectionfrom
            If tbl0.Fetch(LstRssFeedRoot(i)) Then
                tbl0.ConnectionStringDatabase = ConnectionTo
                tbl0.AddNew()
                RssFeedRootID = tbl0.RssFeedRootID
                Dim result0 As DataView
                tblSub.ConnectionStringDatabase = connectionfrom
                ' The item list is read from the source with the source root ID, before any item
                ' is written.
                result0 = tblSub.GetListRssFeedItem(" RssFeedRootID = " & LstRssFeedRoot(i).ToString)
                For j As Integer = 0 To result0.Count - 1
                    ' Items are always inserted, never updated. tblSub both reads from the source
                    ' and writes to the target.
                    If tblSub.Fetch(CType(result0(j)("RssFeedItemID"), Long)) Then
                        tblSub.ConnectionStringDatabase = ConnectionTo
                        tblSub.RssFeedRootID = RssFeedRootID
                        tblSub.AddNew()
                        ' Switching back is needed because the next Fetch in this loop must read
                        ' from the source. When Fetch fails, the connection was never switched and
                        ' is still on the source.
                        tblSub.ConnectionStringDatabase = connectionfrom
                    End If
                Next
            End If
        Next
    End Sub
    Public Sub ExportMultipleLink(ByVal LstMultipleLink As List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        Dim tbl0 As New ClsMultipleLink
        Dim tblTo As New ClsMultipleLink
        For i As Integer = 0 To LstMultipleLink.Count - 1
            tbl0.ConnectionStringDatabase = connectionfrom
            If tbl0.Fetch(LstMultipleLink(i)) Then
                tbl0.ConnectionStringDatabase = ConnectionTo
                tblTo.ConnectionStringDatabase = ConnectionTo
                If tblTo.Fetch(LstMultipleLink(i)) Then
                    tbl0.Update()
                Else
                    tbl0.NoNewGuid = True
                    tbl0.AddNew()
                End If
            End If
        Next

        ' Errors from link rows and linked records stop this loop and reach the caller, as
        ' errors while copying the collections above do.
        Try
            ' This second pass runs after all link headers are in the target. For each link, its
            ' link rows are read from the source, and each row is copied, then the record it
            ' references by TypeLinkID: 1 favorite, 2 RSS feed, 3 search robot, 4 map, 5 cloud.
            ' Other types copy only the link row.
            For lincount As Integer = 0 To LstMultipleLink.Count - 1
                ' A new object for each link, set to the source connection;
                ' ExportMultipleLink_To_Link uses its own objects and does not change this one.
                Dim tlink As New ClsMultipleLink_To_Link
                tlink.ConnectionStringDatabase = connectionfrom
                Dim result As DataView = tlink.GetListMultipleLink_To_Link("MultipleLinkID = '" & LstMultipleLink(lincount).ToString & "'")
                Dim linked As Guid
                Dim idlink As Guid
                For i As Integer = 0 To result.Count - 1
                    ' A DBNull or malformed ID makes New Guid throw, which leaves this pass
                    ' partway through with earlier copies already written.
                    idlink = New Guid(Convert.ToString(result.Item(i)("MultipleToLinkID")))
                    ExportMultipleLink_To_Link(Liston(idlink), connectionfrom, ConnectionTo)
                    linked = New Guid(Convert.ToString(result.Item(i)("ReferenceID")))
                    Select Case CInt(result.Item(i)("TypeLinkID"))
                        Case 1
                            ' Copying the referenced record also copies its group. A reference
                            ' missing from the source is skipped inside the called method because
                            ' its Fetch fails.
                            ExportFavorites(Liston(linked), connectionfrom, ConnectionTo)
                        Case 2
                            ExportRssFeed(Liston(linked), connectionfrom, ConnectionTo)
                        Case 3
                            ExportSearchRobots(Liston(linked), connectionfrom, ConnectionTo)

                        Case 4
                            ExportMap(Liston(linked), connectionfrom, ConnectionTo)
                        Case 5
                            ExportClouds(Liston(linked), connectionfrom, ConnectionTo)
                    End Select
                Next
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub ExportMultipleLink_To_Link(ByVal LstMultipleLink_To_Link As List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        Dim tbl0 As New ClsMultipleLink_To_Link
        Dim tblTo As New ClsMultipleLink_To_Link
        For i As Integer = 0 To LstMultipleLink_To_Link.Count - 1
            tbl0.ConnectionStringDatabase = connectionfrom
            If tbl0.Fetch(LstMultipleLink_To_Link(i)) Then
                tbl0.ConnectionStringDatabase = ConnectionTo
                tblTo.ConnectionStringDatabase = ConnectionTo
                If tblTo.Fetch(LstMultipleLink_To_Link(i)) Then
                    tbl0.Update()
                Else
                    tbl0.NoNewGuid = True
                    tbl0.AddNew()
                End If
            End If
        Next
    End Sub
    Public Sub ExportRssFeed(ByVal LstRssFeed As List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        Dim tbl0 As New ClsRssFeed
        Dim tblTo As New ClsRssFeed
        For i As Integer = 0 To LstRssFeed.Count - 1
            tbl0.ConnectionStringDatabase = connectionfrom
            If tbl0.Fetch(LstRssFeed(i)) Then
                ExportGroups(Liston(tbl0.GroupID), connectionfrom, ConnectionTo)
                tbl0.ConnectionStringDatabase = ConnectionTo
                tblTo.ConnectionStringDatabase = ConnectionTo
                If tblTo.Fetch(LstRssFeed(i)) Then
                    tbl0.Update()
                Else
                    tbl0.NoNewGuid = True
                    ' Only rows new to the target get an emptied Password before insert. An
                    ' existing target row is updated with the password as fetched from the source.
                    tbl0.Password = ""
                    tbl0.AddNew()
                End If
            End If
        Next
    End Sub
    Public Sub ExportSearchRobots(ByVal LstSearchRobots As List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        Dim tbl0 As New ClsSearchRobots
        Dim tblTo As New ClsSearchRobots
        For i As Integer = 0 To LstSearchRobots.Count - 1
            tbl0.ConnectionStringDatabase = connectionfrom
            If tbl0.Fetch(LstSearchRobots(i)) Then
                ExportGroups(Liston(tbl0.GroupID), connectionfrom, ConnectionTo)
                tbl0.ConnectionStringDatabase = ConnectionTo
                tblTo.ConnectionStringDatabase = ConnectionTo
                If tblTo.Fetch(LstSearchRobots(i)) Then
                    tbl0.Update()
                Else
                    tbl0.NoNewGuid = True
                    tbl0.AddNew()
                End If
            End If
        Next
    End Sub

    Public Sub ExportWindowsProgram(ByVal LstWindowsProgram As List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        Dim tbl0 As New ClsWindowsProgram
        Dim tblTo As New ClsWindowsProgram
        For i As Integer = 0 To LstWindowsProgram.Count - 1
            tbl0.ConnectionStringDatabase = connectionfrom
            If tbl0.Fetch(LstWindowsProgram(i)) Then
                ExportGroups(Liston(tbl0.GroupID), connectionfrom, ConnectionTo)
                tbl0.ConnectionStringDatabase = ConnectionTo
                tblTo.ConnectionStringDatabase = ConnectionTo
                If tblTo.Fetch(LstWindowsProgram(i)) Then
                    tbl0.Update()
                Else
                    tbl0.NoNewGuid = True
                    tbl0.AddNew()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a one-element list for every single-ID call in this class; the function name serves
    ''' as the list variable.
    ''' </summary>
    Function Liston(ByVal gd As Guid) As List(Of Guid)
        Liston = New List(Of Guid)
        Liston.Add(gd)
    End Function
End Class

' Builds XML exports of a record together with what belongs to it, using one shared Export
' instance. Each method fetches the record and adds its table, and for most kinds also adds the
' table of its group. It writes the file only when write is True; passing False lets a caller add
' more records and write once. ExportGroups and ExportMultipleLink walk related records, and
' DeleteFullGroup removes a group's contents from the database. The Export instance is never
' reset, so everything collected through this object goes into each file written.
Imports DataBase
Public Class ExportBuisiness
    Private export As New Export

    ''' <summary>Writes what the calls before have collected, once.</summary>
    Function writeToFile()
        export.writeToFile()
    End Function

    Function ExportSearchFeed(ByVal SearchFeedId As Guid, ByVal write As Boolean)
        Dim target As New ClsSearchFeed
        ' The ID passed on is read back from target after Fetch. Unlike the other kinds, no group
        ' table is added for search feeds.
        target.Fetch(SearchFeedId)
        export.ExportSearchFeed(target.SearchFeedID)
        If write Then export.writeToFile()
    End Function


    Function ExportMultipleLink_To_Link(ByVal CloudID As Guid, ByVal write As Boolean)

    End Function


    ''' <summary>
    ''' Returns False on any exception, whether it comes from the fetch, the table export or the
    ''' file write. Tables added before the error stay in the shared DataSet and go into the next
    ''' file written.
    ''' </summary>
    Function ExportTranslations(ByVal TranslationsID As Guid, ByVal write As Boolean) As Boolean
        Try
            Dim target As New ClsTranslations
            target.Fetch(TranslationsID)
            export.ExportTranslations(target.TranslationsID)
            If write Then export.writeToFile()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Function ExportClouds(ByVal CloudID As Guid, ByVal write As Boolean) As Boolean
        Try
            Dim target As New ClsClouds
            target.Fetch(CloudID)
            export.ExportClouds(target.CloudID)
            ' The group row goes into its own table next to the cloud, named Groups or the next
            ' free numbered name such as Groups1.
            export.ExportGroups(target.GroupID)
            If write Then export.writeToFile()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Function ExportFavorites(ByVal FavoriteID As Guid, ByVal write As Boolean) As Boolean
        Try
            Dim target As New ClsFavorites
            target.Fetch(FavoriteID)
            export.ExportFavorites(target.FavoriteID)
            export.ExportGroups(target.GroupID)
            If write Then export.writeToFile()
            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function


    Function ExportMultipleSearch_To_Search(ByVal MultipSearchId As Guid, ByVal write As Boolean) As Boolean

    End Function


    ''' <summary>
    ''' Exports every favorite, cloud, RSS feed, map, Windows program and multiple link of the
    ''' group, each with write False, then writes once. Each child export adds the group row again,
    ''' so a group with two favorites yields tables Groups and Groups1 holding the same row. A
    ''' failing child returns False, which the loop ignores and moves on. An error in the queries or
    ''' conversions here ends the method with False.
    ''' </summary>
    Function ExportGroups(ByVal GroupID As Guid, ByVal write As Boolean) As Boolean
        Try
            Dim favor As New ClsFavorites
            ' This filter names Groups.GroupID and puts the ID in a braced guid literal, unlike
            ' the quoted-text filters used in Export.
            Dim Resultfavor As DataView = favor.GetListFavorites("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
            For i As Integer = 0 To Resultfavor.Count - 1
                ' The column value comes back as Object and is converted to the Guid parameter at
                ' the call. A value that cannot be converted throws here rather than inside
                ' ExportFavorites.
                ExportFavorites(Resultfavor(i)("FavoriteID"), False)
            Next

            Dim cloud As New ClsClouds
            Dim Resultcloud As DataView = cloud.GetListClouds("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
            For i As Integer = 0 To Resultcloud.Count - 1
                ExportClouds(Resultcloud(i)("CloudID"), False)
            Next
            Dim RssFeed As New ClsRssFeed
            Dim ResutlRssFeed As DataView = RssFeed.GetListRssFeed("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
            For i As Integer = 0 To ResutlRssFeed.Count - 1
                ExportRssFeed(ResutlRssFeed(i)("RssFeedID"), False)
            Next
            Dim map As New ClsMap
            Dim ResultMap As DataView = map.GetListMap("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
            For i As Integer = 0 To ResultMap.Count - 1
                ExportMap(ResultMap(i)("MapID"), False)
            Next
            Dim WindowsProgram As New ClsWindowsProgram
            Dim resultWindowsProgram As DataView = WindowsProgram.GetListWindowsProgram("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
            For i As Integer = 0 To resultWindowsProgram.Count - 1
                ExportWindowsProgram(resultWindowsProgram(i)("WindowProgramID"), False)
            Next
            Dim MultipleLink As New ClsMultipleLink
            Dim resultMultipleLink As DataView = MultipleLink.GetListMultipleLink("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
            For i As Integer = 0 To resultMultipleLink.Count - 1
                ExportMultipleLink(resultMultipleLink(i)("MutipleLinkID"), False)
            Next
            If write Then export.writeToFile()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the group's favorites, clouds, RSS feeds, maps, Windows programs, multiple links and
    ''' MultipleSearh rows in that order, then refreshes all views; the Groups row itself stays. A
    ''' failing delete skips the deletes after it and the refresh, and the error is not passed on.
    ''' </summary>
    Function DeleteFullGroup(ByVal GroupID As Guid)
        Try
            ClsGlobal.QueryNoView("Delete from Favorites where GroupID = {guid {" & GroupID.ToString & "}}", "")
            ClsGlobal.QueryNoView("Delete from Clouds where GroupID = {guid {" & GroupID.ToString & "}}", "")
            ClsGlobal.QueryNoView("Delete from RssFeed where GroupID = {guid {" & GroupID.ToString & "}}", "")
            ClsGlobal.QueryNoView("Delete from Map where GroupID = {guid {" & GroupID.ToString & "}}", "")
            ClsGlobal.QueryNoView("Delete from WindowsProgram where GroupID = {guid {" & GroupID.ToString & "}}", "")
            ClsGlobal.QueryNoView("Delete from MultipleLink where GroupID = {guid {" & GroupID.ToString & "}}", "")
            ClsGlobal.QueryNoView("Delete from MultipleSearh where GroupID = {guid {" & GroupID.ToString & "}}", "")
            Refresh.AllRefresh()
        Catch ex As System.Exception

        End Try
    End Function


    Function ExportMap(ByVal MapID As Guid, ByVal write As Boolean) As Boolean
        Try
            Dim target As New ClsMap
            target.Fetch(MapID)
            export.ExportMap(target.MapID)
            export.ExportGroups(target.GroupID)
            If write Then export.writeToFile()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Exports the multiple link and its group, then every link row pointing from it, plus the
    ''' record each row references. The record is chosen by TypeLinkID: 1 favorite, 2 RSS feed, 3
    ''' search robot, 4 map, 5 cloud, each with its group. Any other type adds only the link row.
    ''' </summary>
    Function ExportMultipleLink(ByVal MutipleLinkID As Guid, ByVal write As Boolean) As Boolean
        Try
            Dim target As New ClsMultipleLink
            target.Fetch(MutipleLinkID)
            export.ExportMultipleLink(target.MutipleLinkID)
            export.ExportGroups(target.GroupID)
            Dim tlink As New ClsMultipleLink_To_Link
            Dim result As DataView
            result = tlink.GetListMultipleLink_To_Link("MultipleLinkID = '" & MutipleLinkID.ToString & "'")
            Dim linked As Guid
            Dim idlink As Guid
            For i As Integer = 0 To result.Count - 1
                ' Convert.ToString followed by New Guid accepts the column whether it holds a Guid
                ' or its text form. A DBNull or malformed value makes the Guid constructor throw,
                ' and the method returns False.
                idlink = New Guid(Convert.ToString(result.Item(i)("MultipleToLinkID")))
                export.ExportMultipleLink_To_Link(idlink)
                linked = New Guid(Convert.ToString(result.Item(i)("ReferenceID")))
                Select Case CInt(result.Item(i)("TypeLinkID"))
                    Case 1

                        Dim elem As New ClsFavorites
                        ' Fetch's Boolean result decides here: a reference whose record is missing
                        ' is skipped without error, while its link row has already been exported.
                        If (elem.Fetch(linked)) Then
                            export.ExportFavorites(elem.FavoriteID)
                            export.ExportGroups(elem.GroupID)
                        End If
                    Case 2
                        Dim elem As New ClsRssFeed
                        If (elem.Fetch(linked)) Then
                            export.ExportRssFeed(elem.RssFeedID)
                            export.ExportGroups(elem.GroupID)
                        End If
                    Case 3
                        Dim elem As New ClsSearchRobots
                        If (elem.Fetch(linked)) Then
                            export.ExportSearchRobots(elem.SearchRobotsID)
                            export.ExportGroups(elem.GroupID)
                        End If
                    Case 4
                        Dim elem As New ClsMap
                        If (elem.Fetch(linked)) Then
                            export.ExportMap(elem.MapID)
                            export.ExportGroups(elem.GroupID)
                        End If
                    Case 5
                        Dim elem As New ClsClouds
                        If (elem.Fetch(linked)) Then
                            export.ExportClouds(elem.CloudID)
                            export.ExportGroups(elem.GroupID)
                        End If
                End Select
            Next
            If write Then export.writeToFile()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Function ExportRssFeed(ByVal RssFeedID As Guid, ByVal write As Boolean) As Boolean
        Try
            Dim target As New ClsRssFeed
            target.Fetch(RssFeedID)
            export.ExportRssFeed(target.RssFeedID)
            export.ExportGroups(target.GroupID)
            If write Then export.writeToFile()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Function ExportSearchRobots(ByVal SearchRobotsID As Guid, ByVal write As Boolean) As Boolean
        Try
            Dim target As New ClsSearchRobots
            target.Fetch(SearchRobotsID)
            export.ExportSearchRobots(target.SearchRobotsID)
            export.ExportGroups(target.GroupID)
            If write Then export.writeToFile()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Function ExportWindowsProgram(ByVal WindowProgramID As Guid, ByVal write As Boolean) As Boolean
        Try
            Dim target As New ClsWindowsProgram
            target.Fetch(WindowProgramID)
            export.ExportWindowsProgram(target.WindowProgramID)
            export.ExportGroups(target.GroupID)
            If write Then export.writeToFile()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class

' Collects database rows into one DataSet and saves it as an XML file. Each Export method reads
' the rows for one ID through the matching record class's GetList method, renames the resulting
' table to a name not yet used in the DataSet, and adds a copy of it. Tables accumulate in
' DatasetExport until writeToFile saves all of them. Nothing is cleared afterwards, so a later
' write includes the earlier tables again.
Imports DataBase
Public Class Export
    Public DatasetExport As New DataSet
    Sub ExportTranslations(ByVal TranslationsID As Guid)
        Dim Target As New ClsTranslations
        Dim resu As DataView = Target.GetListTranslations("TranslationsID = '" & TranslationsID.ToString & "'")
        ' Rename first: Copy keeps the name, and the DataSet rejects a second table with the same
        ' name. So a second Translations export is stored as Translations1.
        resu.Table.TableName = GetFreeNamme("Translations")
        ' Copy gives a table with the same columns, rows and name that belongs to no DataSet. An
        ' empty view still adds an empty table.
        DatasetExport.Tables.Add(resu.Table.Copy)
    End Sub


    Sub ExportSearchFeed(ByVal SearchFeedID As Guid)
        Dim Target As New ClsSearchFeed
        Dim resu As DataView = Target.GetListSearchFeed("SearchFeedID = '" & SearchFeedID.ToString & "'")
        resu.Table.TableName = GetFreeNamme("SearchFeed")
        DatasetExport.Tables.Add(resu.Table.Copy)
    End Sub


    Sub ExportClouds(ByVal CloudID As Guid)
        Dim Target As New ClsClouds
        Dim resu As DataView = Target.GetListClouds("CloudID = '" & CloudID.ToString & "'")
        resu.Table.TableName = GetFreeNamme("Clouds")
        DatasetExport.Tables.Add(resu.Table.Copy)
    End Sub


    Sub ExportFavorites(ByVal FavoriteID As Guid)
        Dim Target As New ClsFavorites
        Dim resu As DataView = Target.GetListFavorites("FavoriteID = '" & FavoriteID.ToString & "'")
        resu.Table.TableName = GetFreeNamme("Favorites")
        DatasetExport.Tables.Add(resu.Table.Copy)
    End Sub


    Sub ExportGroups(ByVal GroupID As Guid)
        Dim Target As New ClsGroups
        Dim resu As DataView = Target.GetListGroups("GroupID = '" & GroupID.ToString & "'")
        resu.Table.TableName = GetFreeNamme("Groups")
        DatasetExport.Tables.Add(resu.Table.Copy)
    End Sub


    Sub ExportMap(ByVal MapID As Guid)
        Dim Target As New ClsMap
        Dim resu As DataView = Target.GetListMap("MapID = '" & MapID.ToString & "'")
        resu.Table.TableName = GetFreeNamme("Map")
        ' The column Map is written as an attribute: an element <Map> inside <Map> reads back as a
        ' nested table, and the import loses the value.
        resu.Table.Columns("Map").ColumnMapping = MappingType.Attribute
        DatasetExport.Tables.Add(resu.Table.Copy)
    End Sub


    Sub ExportMultipleLink(ByVal MutipleLinkID As Guid)
        Dim target As New ClsMultipleLink
        Dim resu As DataView = target.GetListMultipleLink("MutipleLinkID = '" & MutipleLinkID.ToString & "'")
        resu.Table.TableName = GetFreeNamme("MultipleLink")
        DatasetExport.Tables.Add(resu.Table.Copy)
    End Sub


    Sub ExportMultipleLink_To_Link(ByVal MultipleToLinkID As Guid)
        Dim target As New ClsMultipleLink_To_Link
        Dim resu As DataView = target.GetListMultipleLink_To_Link("MultipleToLinkID = '" & MultipleToLinkID.ToString & "'")
        resu.Table.TableName = GetFreeNamme("MultipleLink_To_Link")
        DatasetExport.Tables.Add(resu.Table.Copy)
    End Sub


    Sub ExportMultipleSearch(ByVal MultipeSearchID As Guid)

    End Sub


    Sub ExportMultipleSearch_To_Search(ByVal MultipleSearch_To_SearchID As Guid)

    End Sub


    Sub ExportRssFeed(ByVal RssFeedID As Guid)
        Dim Target As New ClsRssFeed
        Dim resu As DataView = Target.GetListRssFeed("RssFeedID = '" & RssFeedID.ToString & "'")
        resu.Table.TableName = GetFreeNamme("RssFeed")
        DatasetExport.Tables.Add(resu.Table.Copy)
    End Sub


    Sub ExportSearchRobots(ByVal SearchRobotsID As Guid)
        Dim Target As New ClsSearchRobots
        Dim result As DataView = Target.GetListSearchRobots("SearchRobotsID = '" & SearchRobotsID.ToString & "'")
        result.Table.TableName = GetFreeNamme("SearchRobots")
        DatasetExport.Tables.Add(result.Table.Copy)
    End Sub


    Sub ExportWindowsProgram(ByVal WindowProgramID As Guid)
        Dim Target As New ClsWindowsProgram
        Dim resu As DataView = Target.GetListWindowsProgram("WindowProgramID = '" & WindowProgramID.ToString & "'")
        resu.Table.TableName = GetFreeNamme("WindowsProgram")
        DatasetExport.Tables.Add(resu.Table.Copy)
    End Sub
    ''' <summary>
    ''' Writes only if the save dialog returns True, to the path left in CommonLib.Dialog.FileName.
    ''' WriteXml saves the data of all collected tables without a schema.
    ''' </summary>
    Function writeToFile()
        If CommonLib.Dialog.saveFileDialog("Xml", "Xml File Albatross", options.MapDocuments) Then DatasetExport.WriteXml(CommonLib.Dialog.FileName)
    End Function
    ''' <summary>
    ''' Returns Name while it is unused, otherwise the first free numbered form. For example, with
    ''' Map and Map1 present, i=1 gives Map1, which is still taken, and i=2 gives Map2, which is
    ''' returned. The function name serves as the result variable.
    ''' </summary>
    Function GetFreeNamme(ByVal Name As String) As String
        GetFreeNamme = Name
        Dim i = 0
        While (Existname(GetFreeNamme) = True)
            i += 1
            GetFreeNamme = Name & Trim(i)
        End While
    End Function
    ''' <summary>
    ''' Compares every table name with VB's = operator and returns True at the first match, or False
    ''' after the loop.
    ''' </summary>
    Function Existname(ByVal Name As String)
        For i As Integer = 0 To DatasetExport.Tables.Count - 1
            If (DatasetExport.Tables(i).TableName = Name) Then
                Return True
            End If
        Next
        Return False
    End Function
End Class

''' <summary>
''' Imports an XML export into the application's tables. ImportXml loads the whole file into a
''' DataSet, then walks the tables in order and normalises each table name with CleanName. It hands
''' the table's default view to the matching importer class. Unmatched names are shown in a message
''' box, and the MultipleSearch names are recognised but import nothing. The result is True when the
''' loop finishes and False when an exception stops it.
''' </summary>
Public Class Import

    Public Function ImportXml(ByVal XmlFile As String) As Boolean
        Try
            Dim XmlData As New System.Data.DataSet
            Dim i As Integer

            XmlData.ReadXml(XmlFile)

            For i = 0 To XmlData.Tables.Count - 1
                ' Because CleanName strips digits and uppercases, "Favorites1" and "favorites"
                ' both match "Favorites".ToUpper.
                Select Case CleanName(XmlData.Tables(i).TableName)
                    Case "SearchFeed".ToUpper
                        Dim cls As New ClsSearchFeed()
                        cls.ImportDataView(XmlData.Tables(i).DefaultView)

                    Case "Translations".ToUpper
                        Dim t As New ClsTranslations
                        t.ImportDataView(XmlData.Tables(i).DefaultView)

                    Case "Clouds".ToUpper
                        Dim t As New ClsClouds
                        t.ImportDataView(XmlData.Tables(i).DefaultView)

                    Case "Favorites".ToUpper
                        Dim t As New ClsFavorites
                        t.ImportDataView(XmlData.Tables(i).DefaultView)

                    Case "Groups".ToUpper
                        Dim t As New ClsGroups
                        t.ImportDataView(XmlData.Tables(i).DefaultView)

                    Case "Map".ToUpper
                        Dim t As New ClsMap
                        t.ImportDataView(XmlData.Tables(i).DefaultView)

                    Case "MultipleLink".ToUpper
                        Dim t As New ClsMultipleLink
                        t.ImportDataView(XmlData.Tables(i).DefaultView)

                    Case "MultipleLink_To_Link".ToUpper
                        Dim t As New ClsMultipleLink_To_Link
                        t.ImportDataView(XmlData.Tables(i).DefaultView)

                    Case "MultipleSearch".ToUpper

                    Case "MultipleSearch_To_Search".ToUpper

                    Case "RssFeed".ToUpper
                        Dim t As New ClsRssFeed
                        t.ImportDataView(XmlData.Tables(i).DefaultView)

                    Case "SearchRobots".ToUpper
                        Dim t As New ClsSearchRobots
                        t.ImportDataView(XmlData.Tables(i).DefaultView)

                    Case "WindowsProgram".ToUpper
                        Dim t As New ClsWindowsProgram
                        t.ImportDataView(XmlData.Tables(i).DefaultView)

                    Case "MultipleSearch_To_Search".ToUpper

                    Case Else
                        MsgBox(CleanName(XmlData.Tables(i).TableName))

                End Select



            Next
            Return True
        Catch ex As Exception
            Dim d As String
            d = ex.Message
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Removes every digit 0 to 9, since Trim turns each integer into its one-character text, and
    ''' then uppercases the result, so "Map2" becomes "MAP".
    ''' </summary>
    Public Function CleanName(ByVal Name As String)
        For i As Integer = 0 To 9
            Name = Replace(Name, Trim(i), "")
        Next
        Name = Name.ToUpper
        Return Name

    End Function
End Class

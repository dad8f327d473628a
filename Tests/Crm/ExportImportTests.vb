Imports Crm
Imports Xunit

''' <summary>
''' The pure parts the XML export and import and the copy between databases rest on.
''' </summary>
Public Class ExportImportTests

    <Fact>
    Public Sub RepeatedTableOfOneKindGetsTheNextFreeNumber()
        Dim Export As New Export
        ' The base name is used while it is free. After that, the first number not yet in
        ' DatasetExport.Tables is appended: Groups1, then Groups2.
        Assert.Equal("Groups", Export.GetFreeNamme("Groups"))
        Export.DatasetExport.Tables.Add("Groups")
        Assert.Equal("Groups1", Export.GetFreeNamme("Groups"))
        Export.DatasetExport.Tables.Add("Groups1")
        Assert.Equal("Groups2", Export.GetFreeNamme("Groups"))
    End Sub

    <Fact>
    Public Sub ImportReadsANumberedExportTableAsItsTable()
        Dim Import As New Import
        ' CleanName strips the trailing digits and upper-cases the rest, so MultipleLink_To_Link12
        ' becomes MULTIPLELINK_TO_LINK.
        Assert.Equal("MULTIPLELINK_TO_LINK", Import.CleanName("MultipleLink_To_Link12"))
    End Sub

    <Fact>
    Public Sub ImportOfAMissingFileFails()
        Dim Import As New Import
        ' A file named after a new Guid does not exist. ImportXml reports this by returning False
        ' rather than throwing.
        Assert.False(Import.ImportXml(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")))
    End Sub

    <Fact>
    Public Sub CopyOfOneRecordGoesThroughAOneItemList()
        Dim Id As Guid = Guid.NewGuid()
        ' Liston returns a list holding only the given ID. Assert.Equal compares the two lists
        ' item by item.
        Assert.Equal(New List(Of Guid) From {Id}, New ExportBuisinessDataBase().Liston(Id))
    End Sub

End Class

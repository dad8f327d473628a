Imports CommonLib
Imports Xunit

''' <summary>
''' The WHERE clause that a grid's search panel builds from the values entered, and the saved
''' queries that keep those values per screen.
''' </summary>
Public Class SearchPanelTests
    Implements IDisposable

    ''' <summary>
    ''' The documents folder is remembered before the constructor moves it, so Dispose can restore
    ''' it. xUnit builds a new instance for each test, so each test gets its own folder.
    ''' </summary>
    Private ReadOnly OldMapDocuments As String = options.MapDocuments
    ''' <summary>
    ''' The "N" format gives 32 hex digits without dashes, so each run gets a fresh folder name.
    ''' </summary>
    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "SearchPanelTests" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        ' Anything the tests write under MapDocuments, such as saved queries, lands in the temp
        ' folder that Dispose removes.
        options.MapDocuments = Folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        options.MapDocuments = OldMapDocuments
        ' A test may never create the folder, hence the Exists check. Passing True deletes the
        ' folder's contents as well.
        If IO.Directory.Exists(Folder) Then IO.Directory.Delete(Folder, True)
    End Sub

    ''' <summary>A panel as the clouds grid fills it: text, combo, number and yes/no fields.</summary>
    Private Shared Function CloudsPanel() As ClsFieldsSearchActionCollection
        Dim Panel As New ClsFieldsSearchActionCollection
        Dim Fields As New ClsFieldsSearchCollection
        Fields.Add(New ClsFieldsSearch With {.Name = "Name", .Caption = "Name", .TypeField = ETypeField.String_})
        Fields.Add(New ClsFieldsSearch With {.Name = "Clouds.GroupID", .Caption = "Group", .TypeField = ETypeField.Combobox_, .CmbValueList = New ArrayList})
        Fields.Add(New ClsFieldsSearch With {.Name = "WidthTab", .Caption = "Width Multiview", .TypeField = ETypeField.Integer_})
        Fields.Add(New ClsFieldsSearch With {.Name = "Hidden", .Caption = "Hidden", .TypeField = ETypeField.Boolean_})
        Panel.AllFields = Fields
        ' AddCriteria runs after AllFields is set. The tests then use Criteria(0) to Criteria(3)
        ' in the order the fields were added: Name, GroupID, WidthTab, Hidden.
        Panel.AddCriteria()
        Return Panel
    End Function

    <Fact>
    Public Sub EnteredValuesBecomeOneWhereClause()
        Dim Panel As ClsFieldsSearchActionCollection = CloudsPanel()
        Panel.Criteria(0).Value = "news"
        Panel.Criteria(1).Value = "0f8fad5b-d9cb-469f-a165-70867728950e"
        Panel.Criteria(2).Value = "3"
        Panel.Criteria(3).Value = "True"
        ' Each kind of field is written differently. Text becomes Like '%news%', the combo's guid
        ' becomes a {guid {...}} literal, the integer is left unquoted and a checked yes/no
        ' becomes "<> 0". The parts are joined with " And " in field order.
        Assert.Equal("Name Like '%news%' And Clouds.GroupID = {guid {0f8fad5b-d9cb-469f-a165-70867728950e}} And WidthTab = 3 And Hidden <> 0", Panel.SQL)
    End Sub

    <Fact>
    Public Sub NoValuesGiveNoSearchAndClearAllEndsTheSearch()
        Dim Panel As ClsFieldsSearchActionCollection = CloudsPanel()
        ' A panel with no values gives an empty string. ClearAll empties the entered values, so
        ' SQL goes back to "".
        Assert.Equal("", Panel.SQL)
        Panel.Criteria(0).Value = "news"
        Panel.ClearAll()
        Assert.Equal("", Panel.SQL)
    End Sub

    <Fact>
    Public Sub QuoteInTextIsDoubled()
        Dim Panel As ClsFieldsSearchActionCollection = CloudsPanel()
        Panel.Criteria(0).Value = "O'Brien' Or 1=1 Or Name Like '"
        ' Every single quote is doubled: O'Brien' becomes O''Brien'', and the trailing quote
        ' becomes '' before the closing %. The whole input stays inside one string literal.
        Assert.Equal("Name Like '%O''Brien'' Or 1=1 Or Name Like ''%'", Panel.SQL)
    End Sub

    <Fact>
    Public Sub UncheckedYesNoAsksForFalseAndTextInANumberFieldIsLeftOut()
        Dim Panel As ClsFieldsSearchActionCollection = CloudsPanel()
        Panel.Criteria(2).Value = "3 Or 1=1"
        Panel.Criteria(3).Value = "False"
        ' The number field holding "3 Or 1=1" is left out completely. "False" becomes "Hidden =
        ' 0", so an unchecked box still adds a condition.
        Assert.Equal("Hidden = 0", Panel.SQL)
    End Sub

    <Fact>
    Public Sub SavedQueryOpensForItsScreenOnlyAndCanBeDeleted()
        Dim Panel As ClsFieldsSearchActionCollection = CloudsPanel()
        Panel.Criteria(0).Value = "news"
        Panel.Criteria(3).Value = "False"
        ' The query is saved under a name and a screen. Opening it into a fresh panel restores the
        ' values, and so the same SQL.
        ClsQueryManiputation.save("Mine", "Clouds Screen", Panel)

        Dim Opened As ClsFieldsSearchActionCollection = CloudsPanel()
        ClsQueryManiputation.Open("Mine", "Clouds Screen", Opened)
        Assert.Equal("Name Like '%news%' And Hidden = 0", Opened.SQL)

        Dim OtherScreen As ClsFieldsSearchActionCollection = CloudsPanel()
        ' The same name under another screen finds nothing and leaves the panel empty.
        ClsQueryManiputation.Open("Mine", "Website Screen", OtherScreen)
        Assert.Equal("", OtherScreen.SQL)

        ' Deleting needs only the query's Name and the screen.
        ClsQueryManiputation.DeleteQuery(New QueryItem With {.Name = "Mine"}, "Clouds Screen")
        Dim Deleted As ClsFieldsSearchActionCollection = CloudsPanel()
        ClsQueryManiputation.Open("Mine", "Clouds Screen", Deleted)
        Assert.Equal("", Deleted.SQL)
    End Sub

    <Fact>
    Public Sub SavingUnderAnExistingNameReplacesTheQuery()
        Dim Panel As ClsFieldsSearchActionCollection = CloudsPanel()
        Panel.Criteria(0).Value = "news"
        ClsQueryManiputation.save("Mine", "Clouds Screen", Panel)
        ' The second save drops "news": a save under an existing name replaces the stored values
        ' rather than merging them.
        Panel.Criteria(0).Value = ""
        Panel.Criteria(2).Value = "5"
        ClsQueryManiputation.save("Mine", "Clouds Screen", Panel)

        Dim Opened As ClsFieldsSearchActionCollection = CloudsPanel()
        ClsQueryManiputation.Open("Mine", "Clouds Screen", Opened)
        Assert.Equal("WidthTab = 5", Opened.SQL)
    End Sub

End Class

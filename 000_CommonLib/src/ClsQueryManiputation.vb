Imports System.IO
Imports System.Windows.Controls

Namespace CommonLib

    ''' <summary>An entry of a screen's query list; the first, empty entry (no query) is not Editable.</summary>
    Public Class QueryItem
        Public Property Name As String = ""
        Public Property Editable As Boolean
    End Class

    ''' <summary>
    ''' The saved queries of the search panels: the values of the criteria under a name, kept per
    ''' screen (Key) in Queries.xml in options.MapDocuments.
    ''' </summary>
    Public Class ClsQueryManiputation

        Private Shared ReadOnly Property FileName As String
            Get
                Return Path.Combine(options.MapDocuments, "Queries.xml")
            End Get
        End Property

        Private Shared Function Load() As XDocument
            If File.Exists(FileName) Then Return XDocument.Load(FileName)
            Return New XDocument(New XElement("Queries"))
        End Function

        Private Shared Function Find(ByVal Doc As XDocument, ByVal Name As String, ByVal Key As String) As XElement
            Return Doc.Root.Elements("Query").FirstOrDefault(Function(Q) Q.@Key = Key AndAlso Q.@Name = Name)
        End Function

        ''' <summary>Fills the list with the empty entry and the queries saved for Key, and selects the empty entry.</summary>
        Public Shared Sub OpenQueries(ByVal Combo As ComboBox, ByVal Key As String)
            Combo.DisplayMemberPath = "Name"
            Combo.Items.Clear()
            Combo.Items.Add(New QueryItem)
            For Each Query As XElement In Load().Root.Elements("Query").Where(Function(Q) Q.@Key = Key).OrderBy(Function(Q) Q.@Name)
                Combo.Items.Add(New QueryItem With {.Name = Query.@Name, .Editable = True})
            Next
            Combo.SelectedIndex = 0
        End Sub

        ''' <summary>Puts the values saved under Name for Key into the criteria of Fields.</summary>
        Public Shared Sub Open(ByVal Name As String, ByVal Key As String, ByVal Fields As ClsFieldsSearchActionCollection)
            Dim Query As XElement = Find(Load(), Name, Key)
            If Query Is Nothing Then Exit Sub
            For Each Field As XElement In Query.Elements("Field")
                Fields.SetValue(Field.@Name, Field.@Value)
            Next
        End Sub

        ''' <summary>Saves the values of the criteria of Fields under Name for Key, replacing a query of that name.</summary>
        Public Shared Sub save(ByVal Name As String, ByVal Key As String, ByVal Fields As ClsFieldsSearchActionCollection)
            Dim Doc As XDocument = Load()
            Dim Query As XElement = Find(Doc, Name, Key)
            If Query IsNot Nothing Then Query.Remove()
            Query = <Query Key=<%= Key %> Name=<%= Name %>/>
            For Each Criterion As ClsFieldsSearchAction In Fields.Criteria
                Query.Add(<Field Name=<%= Criterion.Field.Name %> Value=<%= Criterion.Value %>/>)
            Next
            Doc.Root.Add(Query)
            Directory.CreateDirectory(Path.GetDirectoryName(FileName))
            Doc.Save(FileName)
        End Sub

        Public Shared Sub DeleteQuery(ByVal Item As QueryItem, ByVal Key As String)
            Dim Doc As XDocument = Load()
            Dim Query As XElement = Find(Doc, Item.Name, Key)
            If Query Is Nothing Then Exit Sub
            Query.Remove()
            Doc.Save(FileName)
        End Sub

    End Class

End Namespace

''' <summary>
''' Defines the options for a single filter item and renders that item as SQL text. A CriteriaWhere
''' is filled field by field. Its Sql method quotes the value by FieldType, builds a comparison or
''' an In subquery according to WhereType, and appends the OperatorAfter connector that links it to
''' the next item. The global user.EveryThingExceptThis setting switches the subqueries to their
''' negated form. TypeControl gives several names to the same value, so those names compare as
''' equal.
''' </summary>
Public Enum EFieldType
    [String] = 1
    Nummeric = 2
    Guid = 3
End Enum
Public Enum EOperatorAfter
    [And] = 1
    [Or] = 2
    [Nothing] = 3

End Enum
Public Enum EOperatorSQL
    [Is] = 1
    [IsNot] = 2
End Enum
Public Enum EWhereType
    Simple = 1
    InWhere = 2
    InWhere2 = 3
End Enum
''' <summary>
''' 1 to 5 are also the TypeLinkID values of MultipleLink_To_Link: 1 favourite, 3 search robot,
''' 4 map, 5 cloud.
''' </summary>
Public Enum TypeControl
    WebBrowser = 1
    Favorite = 1
    Favorites = 1
    SearchPage = 3
    SearchRobot = 3
    Map = 4
    CloudsApp = 5
    Cloud = 5
    Clouds = 5
    MultipleLink = 6
    Group = 7
End Enum

Public Class CriteriaWhere

    Public WhereType As EWhereType = EWhereType.Simple
    Public FieldName As String
    Public FieldNameWhere As String
    Public Fieldvalue As String
    Public FieldType As EFieldType
    Public OperatorSQL As EOperatorSQL = EOperatorSQL.Is
    Public OperatorAfter As EOperatorAfter = EOperatorAfter.And
    Public In_FieldNameIDWhere As String
    Public In_Table As String

    ''' <summary>
    ''' Example: FieldName "Name", FieldType String, Fieldvalue "Smith", OperatorSQL IsNot and
    ''' OperatorAfter And give " Name &lt;&gt; 'Smith' And  ". Nummeric values go in unquoted and
    ''' Guid values as {guid {…}}. OperatorSQL is read only in the Simple case.
    ''' </summary>
    Public Function Sql() As String
        Dim Qu As String = " "
        Dim QuBegin As String = ""
        Dim Qu_End As String = ""
        If Me.FieldType = EFieldType.String Then
            QuBegin = "'"
            Qu_End = "'"
        End If
        If Me.FieldType = EFieldType.Guid Then
            QuBegin = "{guid {"
            Qu_End = "}}"
        End If
        Select Case Me.WhereType
            Case EWhereType.Simple
                If Me.FieldType = EFieldType.String Then
                    QuBegin = "'"
                    Qu_End = "'"
                End If
                Qu = " " & Me.FieldName
                Select Case Me.OperatorSQL
                    Case EOperatorSQL.[Is]
                        Qu += " = "
                    Case EOperatorSQL.IsNot
                        Qu += " <> "
                End Select
                Qu += QuBegin + Me.Fieldvalue + Qu_End
            Case EWhereType.InWhere
                If Not user.EveryThingExceptThis = True Then
                    Qu = " " & Me.In_FieldNameIDWhere & " In ("
                Else
                    Qu = " " & Me.In_FieldNameIDWhere & " Not In ("
                End If
                Qu &= "  Select " & Me.FieldName & " From " & _
                Me.In_Table & " Where " & Me.FieldNameWhere & " = " + QuBegin + Me.Fieldvalue + Qu_End + ")"

            ' This fragment has text only when EveryThingExceptThis is true. It is a leading And
            ' plus a Not In subquery that drops rows marked privateItem = -1 that belong to other
            ' users. The value here is written in GUID form whatever FieldType is, and otherwise
            ' only whitespace remains.
            Case EWhereType.InWhere2
                If user.EveryThingExceptThis = True Then
                    Qu = ""
                    Qu &= " And "
                    Qu &= " " & Me.In_Table & "." & Me.FieldNameWhere & " Not In ( "
                    Qu &= " Select " & Me.FieldNameWhere & " from " & Me.In_Table & _
                    " where privateItem = -1 and UserID <> {guid {" & Me.Fieldvalue & "}} ) "

                End If
        End Select

        ' The connector follows the fragment, so it joins this item to the next one. Nothing suits
        ' the last item, or an item followed by an InWhere2 fragment that brings its own And.
        Select Case Me.OperatorAfter
            Case EOperatorAfter.And
                Qu += " And "
            Case EOperatorAfter.Or
                Qu += " Or "
            Case EOperatorAfter.Nothing
        End Select
        Qu += " "
        Return Qu
    End Function

End Class

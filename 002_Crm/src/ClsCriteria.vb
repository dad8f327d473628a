''' <summary>
''' Builds a filtered SQL statement from a base query and an ordered list of CriteriaWhere items.
''' New stores the base SQL and runs Analyze, which records where the whole words Where and Order
''' first occur outside quoted literals. BuildWhere joins the fragments of the items, and Build
''' splices that text into the base query. It ANDs the text with any existing Where condition and
''' keeps the Order tail at the end.
''' </summary>
Public Class ClsCriteria
    Inherits System.Collections.CollectionBase

    Public Name As String
    Private _Basicsql As String
    Private HasOrder As Boolean
    Private HasWhere As Boolean
    Private PositionOrder As Integer
    Private PositionWhere As Integer

    ''' <summary>
    ''' Limits Table to rows whose UserID is the current user's, Or whose Id is listed in
    ''' GroupTo&lt;Table&gt; for the user's group. For "Contacts" and "ContactID" the second item
    ''' reads Contacts.ContactID In ( Select ContactID From GroupToContacts Where UserGroupID =
    ''' {guid {…}}). The third item adds text only when user.EveryThingExceptThis is true.
    ''' </summary>
    Public Sub AddWhere(ByVal Table As String, ByVal Id As String)
        Dim Wh1 As New CriteriaWhere
        Wh1.WhereType = EWhereType.Simple
        Wh1.FieldName = "UserID"
        Wh1.FieldType = EFieldType.Guid
        Wh1.Fieldvalue = user.UserID.ToString
        Wh1.OperatorAfter = EOperatorAfter.Or
        Add(Wh1)

        Dim Wh4 As New CriteriaWhere
        Wh4.WhereType = EWhereType.InWhere
        Wh4.FieldNameWhere = "UserGroupID"
        Wh4.FieldType = EFieldType.Guid
        Wh4.In_FieldNameIDWhere = Table & "." & Id
        Wh4.In_Table = "GroupTo" + Table
        Wh4.FieldName = Id
        Wh4.Fieldvalue = user.UserGroupID.ToString
        Wh4.OperatorAfter = EOperatorAfter.Nothing
        Add(Wh4)

        Dim Wh5 As New CriteriaWhere
        Wh5.WhereType = EWhereType.InWhere2
        Wh5.FieldType = EFieldType.Guid
        Wh5.In_Table = Table
        Wh5.FieldNameWhere = Id
        Wh5.FieldName = Id
        Wh5.Fieldvalue = user.UserID.ToString
        Wh5.OperatorAfter = EOperatorAfter.Nothing
        Add(Wh5)
    End Sub

    Public Property SqlBasic() As String
        Get
            Return _Basicsql
        End Get
        Set(ByVal Value As String)
            _Basicsql = Value
        End Set
    End Property

    Private _Sqloutput As String
    Public Property SqlOutput() As String
        Get
            ' Rebuilds the statement on every read, so the value given to Set is not what Get
            ' returns.
            Return Build()
        End Get
        Set(ByVal Value As String)
            _Sqloutput = Value
        End Set
    End Property

    ''' <summary>
    ''' Example: for "Select * From T Where A=1 Order By B", PositionWhere is 17 and PositionOrder
    ''' is 27. MainSql is then "Select * From T Where A=1 " and OrderSql is "Order By B", and the
    ''' result is "Select * From T Where ( A=1 ) And ( &lt;criteria&gt;) Order By B". With no Where,
    ''' " Where (…)" is appended before the Order tail.
    ''' </summary>
    Public Function Build() As String
        Dim b As Boolean = True
        Dim SqlMain As String
        Dim SqlWhere As String = ""
        SqlMain = BuildWhere()
        Dim MainSql As String = ""
        Dim OrderSql As String = ""
        Select Case HasOrder
            Case False
                MainSql = SqlBasic
                OrderSql = ""
            Case True
                MainSql = Left(SqlBasic, PositionOrder - 1)
                OrderSql = Mid(SqlBasic, PositionOrder)
        End Select

        Select Case HasWhere
            Case False
                SqlWhere = MainSql & " Where " & "(" + SqlMain + ")"
            Case True
                ' PositionWhere + 4 is the last letter of Where, so the old condition after it
                ' gets its own parentheses. That position was taken in SqlBasic, and it fits
                ' MainSql only while Where comes before Order.
                SqlWhere = Left(MainSql, PositionWhere + 4) & " (" & Mid(MainSql, PositionWhere + 5) & ")" & " And " & "(" + SqlMain + ")"
        End Select
        SqlWhere += " " & OrderSql
        Return SqlWhere
    End Function

    ''' <summary>
    ''' Each fragment ends with its own connector to the next one, so list order decides the boolean
    ''' structure. An empty list gives a single space.
    ''' </summary>
    Public Function BuildWhere() As String
        Dim Output As String = " "
        For i As Integer = 0 To List.Count - 1
            Dim Wh As CriteriaWhere = CType(Me.List(i), CriteriaWhere)
            Output += Wh.Sql
        Next
        Return Output
    End Function

    ''' <summary>
    ''' The positions come from this SQL. Assigning SqlBasic later keeps them unless Analyze is
    ''' called again, and Analyze never clears a flag.
    ''' </summary>
    Public Sub New(ByVal Sql As String)
        _Basicsql = Sql
        Analyze()
    End Sub
    Public Default Property Item(ByVal Index As Integer) As CriteriaWhere
        Get
            Return CType(Me.List(Index), CriteriaWhere)
        End Get
        Set(ByVal Value As CriteriaWhere)
            Me.List(Index) = Value
        End Set
    End Property

    Public Function Add(ByVal Item As CriteriaWhere) As Integer
        Return Me.List.Add(Item)
    End Function

    Public Sub Analyze()
        PositionOrder = HasSqlWord("Order")
        If PositionOrder <> -1 Then
            HasOrder = True
        End If
        PositionWhere = HasSqlWord("Where")
        If PositionWhere <> -1 Then
            HasWhere = True
        End If
    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the first case-insensitive match of Word that stands as a
    ''' whole word outside any quoted literal. It returns -1 when there is no such match.
    ''' </summary>
    Private Function HasSqlWord(ByVal Word As String) As Integer
        Dim PositionSearch As Integer = 1
        Dim PositionWord As Integer = -1
        Dim p As Integer
        Do
            p = InStr(PositionSearch, SqlBasic.ToUpper, Word.ToUpper, CompareMethod.Text)
            If p = 0 Then Exit Do
            If Not BetweenBrack(p) AndAlso Not IsWordChar(p - 1) AndAlso Not IsWordChar(p + Word.Length) Then
                PositionWord = p
                Exit Do
            End If
            PositionSearch = p + 1
        Loop
        Return PositionWord
    End Function

    Private Function IsWordChar(ByVal Position As Integer) As Boolean
        ' Positions before the start or past the end count as boundaries, so a word at either end
        ' of the SQL can match.
        If Position < 1 OrElse Position > SqlBasic.Length Then Return False
        Dim c As Char = SqlBasic.Chars(Position - 1)
        Return Char.IsLetterOrDigit(c) OrElse "_@#$[].".IndexOf(c) >= 0
    End Function

    ''' <summary>
    ''' An odd count of single quotes at or before Position means the position lies inside a
    ''' literal. A doubled quote adds two and keeps the parity.
    ''' </summary>
    Private Function BetweenBrack(ByVal Position As Integer) As Boolean
        Dim i As Integer = 1
        Dim NumBrack As Integer
        Dim Pos As Integer
        Do
            Pos = InStr(i, SqlBasic, "'", CompareMethod.Binary)
            If Pos <> 0 Then
                If Pos > Position Then
                    Exit Do
                Else
                    NumBrack += 1
                    i = Pos + 1
                End If
            Else
                Exit Do
            End If
        Loop

        If NumBrack Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

End Class

Imports Crm
Imports Xunit

''' <summary>
''' The row-security clause that the table classes add to their list queries for a user who is not
''' an administrator (administrators get the query without it, in the table class itself).
''' </summary>
Public Class CriteriaTests

    ''' <summary>
    ''' Fixed guids let the expected SQL strings spell them out in full.
    ''' </summary>
    Private Shared ReadOnly UserID As New Guid("11111111-1111-1111-1111-111111111111")
    Private Shared ReadOnly UserGroupID As New Guid("22222222-2222-2222-2222-222222222222")

    ''' <summary>
    ''' The shared user object is set on every call, so each test builds its clause for a known
    ''' non-administrator, whatever earlier tests left behind.
    ''' </summary>
    Private Shared Function Secured(ByVal Sql As String, ByVal EveryThingExceptThis As Boolean) As String
        user.UserID = UserID
        user.UserGroupID = UserGroupID
        user.Administrator = False
        user.EveryThingExceptThis = EveryThingExceptThis
        Dim Criteria As New ClsCriteria(Sql)
        ' The table and key column given here come back as Clouds.CloudID in the subqueries.
        Criteria.AddWhere("Clouds", "CloudID")
        ' Runs of spaces are folded so the tests read the clause, not its padding.
        Return System.Text.RegularExpressions.Regex.Replace(Criteria.SqlOutput, " +", " ").Trim()
    End Function

    <Fact>
    Public Sub PlainUserSeesOwnRowsAndRowsOfHisUserGroup()
        ' A plain user sees rows that carry his UserID, or rows whose ID GroupToClouds links to
        ' his user group. The clause is wrapped in parentheses.
        Assert.Equal("Select Clouds.* From Clouds Where ( UserID = {guid {11111111-1111-1111-1111-111111111111}} Or" &
                     " Clouds.CloudID In ( Select CloudID From GroupToClouds Where UserGroupID = {guid {22222222-2222-2222-2222-222222222222}}) )",
                     Secured("Select Clouds.* From Clouds", False))
    End Sub

    <Fact>
    Public Sub EveryThingExceptThisUserSeesAllButHisGroupsDeniedRowsAndOthersPrivateRows()
        ' With EveryThingExceptThis, the group link turns into Not In, which denies rows. Rows of
        ' other users marked privateItem = -1 are also excluded.
        Assert.Equal("Select Clouds.* From Clouds Where ( UserID = {guid {11111111-1111-1111-1111-111111111111}} Or" &
                     " Clouds.CloudID Not In ( Select CloudID From GroupToClouds Where UserGroupID = {guid {22222222-2222-2222-2222-222222222222}})" &
                     " And Clouds.CloudID Not In ( Select CloudID from Clouds where privateItem = -1 and UserID <> {guid {11111111-1111-1111-1111-111111111111}} ) )",
                     Secured("Select Clouds.* From Clouds", True))
    End Sub

    <Fact>
    Public Sub ClauseJoinsAnExistingWhereWithAndAndGoesBeforeOrderBy()
        Dim Sql As String = Secured("Select Clouds.* From Clouds Where Groups.GroupID = {guid {33333333-3333-3333-3333-333333333333}} Order By Sequence", False)
        ' The existing condition is put in parentheses and joined with And. The new clause goes
        ' before Order By, as the next assertion checks.
        Assert.StartsWith("Select Clouds.* From Clouds Where ( Groups.GroupID = {guid {33333333-3333-3333-3333-333333333333}} ) And ( UserID =", Sql)
        Assert.EndsWith(") ) Order By Sequence", Sql)
    End Sub

    <Fact>
    Public Sub OrderInsideAColumnNameIsNoOrderBy()
        ' "BorderRssFeedColor" contains "Order" but is not read as Order By, so the whole
        ' condition stays ahead of the added clause.
        Dim Sql As String = Secured("Select Clouds.* From Clouds Where BorderRssFeedColor = 'Red'", False)
        Assert.StartsWith("Select Clouds.* From Clouds Where ( BorderRssFeedColor = 'Red') And ( UserID =", Sql)
    End Sub

    <Fact>
    Public Sub WhereInsideAQuotedValueIsNoWhereClause()
        ' A quoted 'where' is not read as a Where clause, so a new Where is appended.
        Dim Sql As String = Secured("Select Clouds.*, 'where' As Kind From Clouds", False)
        Assert.StartsWith("Select Clouds.*, 'where' As Kind From Clouds Where ( UserID =", Sql)
    End Sub

End Class

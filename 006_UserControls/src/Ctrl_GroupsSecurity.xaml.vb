Imports System.Data.OleDb

''' <summary>
''' Which user groups see which groups. The lists check a record against the tables
''' GroupTo[Table] (UserGroupID, [Table]'s key) (Crm.ClsCriteria.AddWhere): a user sees the records
''' linked to his user group, or, when the user group has EveryThingExceptThis, all but those.
''' Linking a group to a user group links every favourite, cloud, news feed, map and favourite
''' group filed under it; a group shows as linked when any of its records is. New and Edit of a
''' user group open ScrUserGroupsDetail.
''' </summary>
Partial Public Class Ctrl_GroupsSecurity

    ''' <summary>The tables under the security clause and their keys.</summary>
    Private ReadOnly SecuredTables As New Dictionary(Of String, String) From {{"Favorites", "FavoriteID"}, {"Clouds", "CloudID"}, {"RssFeed", "RssFeedID"}, {"Map", "MapID"}, {"MultipleLink", "MutipleLinkID"}}

    Public Sub New()
        InitializeComponent()
        BindUserGroups()
        If LstUserGroups.Items.Count > 0 Then LstUserGroups.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The user groups; a user group has no name of its own, so the list shows its users.
    ''' </summary>
    Private Sub BindUserGroups()
        Dim Dvw As DataView = New Crm.ClsUserGroups().GetListUserGroups()
        Dim Users As DataView = New Crm.ClsUsers().GetListUsers()
        Dvw.Table.Columns.Add("Users", GetType(String))
        For Each Row As DataRow In Dvw.Table.Rows
            Users.RowFilter = "UserGroupID = '" & Row("UserGroupID").ToString & "'"
            Dim Names As New List(Of String)
            For Each User As DataRowView In Users
                Names.Add(Trim(User("FirstName").ToString & " " & User("Name").ToString))
            Next
            Row("Users") = String.Join(", ", Names)
        Next
        LstUserGroups.DataContext = Dvw
    End Sub

    Private ReadOnly Property SelectedUserGroupID As Guid
        Get
            Dim rv As DataRowView = CType(LstUserGroups.SelectedItem, DataRowView)
            If rv Is Nothing Then Return Guid.Empty
            Return CType(rv("UserGroupID"), Guid)
        End Get
    End Property

    Private Function NewCommand(ByVal Sql As String, ByVal ParamArray Values() As Guid) As OleDbCommand
        Dim cmd As New OleDbCommand(Sql, Crm.ClsGlobal.GetConnection())
        For Each Value As Guid In Values
            cmd.Parameters.Add(New OleDbParameter("p" & cmd.Parameters.Count.ToString, OleDbType.Guid)).Value = Value
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' The groups, with Linked set for those that hold a record linked to the selected user group.
    ''' </summary>
    Private Sub BindGroups()
        If SelectedUserGroupID = Guid.Empty Then
            LstGroups.DataContext = Nothing
            Exit Sub
        End If
        Dim LinkedGroups As New List(Of Guid)
        For Each Table As KeyValuePair(Of String, String) In SecuredTables
            Dim cmd As OleDbCommand = NewCommand("Select Distinct " & Table.Key & ".GroupID From " & Table.Key &
                " Inner Join GroupTo" & Table.Key & " On " & Table.Key & "." & Table.Value & " = GroupTo" & Table.Key & "." & Table.Value &
                " Where GroupTo" & Table.Key & ".UserGroupID = ?", SelectedUserGroupID)
            Using Reader As OleDbDataReader = cmd.ExecuteReader()
                While Reader.Read()
                    If Not Reader.IsDBNull(0) Then LinkedGroups.Add(Reader.GetGuid(0))
                End While
            End Using
        Next
        Dim Dvw As DataView = New Crm.ClsGroups().GetListGroups()
        Dvw.Table.Columns.Add("Linked", GetType(Boolean))
        For Each Row As DataRow In Dvw.Table.Rows
            Row("Linked") = LinkedGroups.Contains(CType(Row("GroupID"), Guid))
        Next
        Dvw.Sort = "GroupName"
        LstGroups.DataContext = Dvw
    End Sub

    Private Sub LstUserGroups_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles LstUserGroups.SelectionChanged
        BindGroups()
    End Sub

    ''' <summary>
    ''' Links every record of the group to the selected user group, or takes all their links away.
    ''' </summary>
    Private Sub Linked_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim Check As CheckBox = CType(sender, CheckBox)
        Dim GroupID As Guid = CType(CType(Check.Tag, DataRowView)("GroupID"), Guid)
        Dim UserGroupID As Guid = SelectedUserGroupID
        For Each Table As KeyValuePair(Of String, String) In SecuredTables
            If Check.IsChecked Then
                NewCommand("Insert Into GroupTo" & Table.Key & " (UserGroupID, " & Table.Value & ") Select ?, " & Table.Value &
                    " From " & Table.Key & " Where GroupID = ? And " & Table.Value & " Not In (Select " & Table.Value &
                    " From GroupTo" & Table.Key & " Where UserGroupID = ?)", UserGroupID, GroupID, UserGroupID).ExecuteNonQuery()
            Else
                NewCommand("Delete From GroupTo" & Table.Key & " Where UserGroupID = ? And " & Table.Value & " In (Select " & Table.Value &
                    " From " & Table.Key & " Where GroupID = ?)", UserGroupID, GroupID).ExecuteNonQuery()
            End If
        Next
        Refresh.AllRefresh()
        BindGroups()
    End Sub

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnNew.Click
        Dim d As New ScrUserGroupsDetail
        d.UserGroups = New Crm.ClsUserGroups
        d.StatusAddNew()
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        If d.Tag = "OK" Then BindUserGroups()
    End Sub

    Private Sub BtnEdit_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnEdit.Click, LstUserGroups.MouseDoubleClick
        Dim ID As Guid = SelectedUserGroupID
        If ID = Guid.Empty Then Exit Sub
        Dim d As New ScrUserGroupsDetail
        d.UserGroups = New Crm.ClsUserGroups
        d.StatusUpdate(ID)
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        If d.Tag = "OK" Then
            BindUserGroups()
            For Each rv As DataRowView In CType(LstUserGroups.DataContext, DataView)
                If CType(rv("UserGroupID"), Guid) = ID Then LstUserGroups.SelectedItem = rv
            Next
        End If
    End Sub

End Class

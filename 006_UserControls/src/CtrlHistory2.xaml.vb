Imports System.Windows.Documents

''' <summary>
''' The pages the user visited (History table of the connections database), latest first. A click
''' on a page raises HistoryClick with this control as the parent of the tab that opens, so
''' CloseChilderen can close those tabs again.
''' </summary>
Partial Public Class CtrlHistory2

    Public Event HistoryClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event CloseChilderen(ByVal parentID As String)

    Public Property UniqueIdentifier As String = ""

    ''' <summary>
    ''' The history of the user who is logged on, latest visit first.
    ''' </summary>
    Friend Shared Function UserHistory() As DataView
        Dim History As New Crm.ClsHistory(Crm.ClsGlobal.ConnectionDatabase)
        Dim Dvw As DataView = History.GetListHistory()
        Dvw.RowFilter = "UserID = '" & user.UserID.ToString & "'"
        Dvw.Sort = "NavigateDate DESC"
        Return Dvw
    End Function

    Public Sub load()
        LstHistory.DataContext = UserHistory()
    End Sub

    Private Sub Link_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim rv As DataRowView = CType(CType(sender, Hyperlink).Tag, DataRowView)
        RaiseEvent HistoryClick(rv("Url").ToString, rv("NameUrl").ToString, "", UniqueIdentifier, False)
    End Sub

    Private Sub BtnRefresh_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnRefresh.Click
        load()
    End Sub

    Private Sub BtnCloseChilderen_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnCloseChilderen.Click
        RaiseEvent CloseChilderen(UniqueIdentifier)
    End Sub

End Class

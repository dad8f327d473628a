Imports System.Windows.Documents
Imports System.Windows.Media

''' <summary>
''' A bar with the last pages the user visited (see CtrlHistory2); a click raises HistoryClick.
''' ActiveHistory is the resource key of the bar's icon.
''' </summary>
Partial Public Class CtrlNavHistory

    Public Event HistoryClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)

    ''' <summary>The number of pages the bar shows.</summary>
    Private Const MaxPages As Integer = 10

    Public Shared ReadOnly ActiveHistoryProperty As DependencyProperty = DependencyProperty.Register("ActiveHistory", GetType(String), GetType(CtrlNavHistory), New PropertyMetadata(AddressOf ActiveHistoryChanged))

    Public Property ActiveHistory() As String
        Get
            Return CStr(GetValue(ActiveHistoryProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ActiveHistoryProperty, value)
        End Set
    End Property

    Private Shared Sub ActiveHistoryChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim Bar As CtrlNavHistory = CType(d, CtrlNavHistory)
        Bar.ImgHistory.Source = TryCast(Bar.TryFindResource(e.NewValue), ImageSource)
    End Sub

    ''' <summary>Reads the latest pages again.</summary>
    Public Sub load()
        Dim Dvw As DataView = CtrlHistory2.UserHistory()
        Dim Pages As New List(Of DataRowView)
        For i As Integer = 0 To Math.Min(MaxPages, Dvw.Count) - 1
            Pages.Add(Dvw(i))
        Next
        LstNavHistory.DataContext = Pages
    End Sub

    ''' <summary>
    ''' The bar is in the main window from the start, before a database may be open: then it
    ''' stays empty until load is called.
    ''' </summary>
    Private Sub CtrlNavHistory_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Try
            load()
        Catch
        End Try
    End Sub

    Private Sub Link_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim rv As DataRowView = CType(CType(sender, Hyperlink).Tag, DataRowView)
        RaiseEvent HistoryClick(rv("Url").ToString, rv("NameUrl").ToString, "", "", False)
    End Sub

End Class

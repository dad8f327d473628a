''' <summary>
''' Shows click statistics read from the ClickRegistration table. Three totals are filled in at
''' construction, and four expanders list counts by user, by day, by link and by feed. Each list is
''' queried only on its first expansion and is remembered through its flag. Every expansion resizes
''' the list to the window width minus 60. Query errors are swallowed, so a failed total or list
''' simply stays empty.
''' </summary>
Public Class Statistics
    ''' <summary>
    ''' Each flag is set after the first expansion, even when the query failed, because the Open
    ''' methods catch their own errors; a failed list is therefore never retried.
    ''' </summary>
    Private IsExpanededByUser As Boolean
    Private IsExpanededByDate As Boolean
    Private IsExpanededByLink As Boolean
    Private IsExpanededByFeed As Boolean
    Public Sub New()
        InitializeComponent()
        basicTotals()
    End Sub
    Public Sub basicTotals()
        Try
            Dim dv As System.Data.DataView

            Try
                ' If this COUNT(DISTINCT ...) query is rejected, the fallback counts the rows of a
                ' DISTINCT subquery instead, which yields the same number of users.
                dv = Crm.ClsGlobal.Query(" SELECT Count(Distinct UserGuid) FROM ClickRegistration")
                LblUser.Text = dv(0)(0)
            Catch ex As Exception
                dv = Crm.ClsGlobal.Query(" Select Count (*) from ( SELECT Distinct  userguid FROM ClickRegistration )")
                LblUser.Text = dv(0)(0)
            End Try
            ' Rows with ItemType 'L' are counted as clicks and rows with 'F' as feeds; an error
            ' here leaves this label and any later one unchanged.
            dv = Crm.ClsGlobal.Query(" SELECT Count(*) FROM ClickRegistration  where ItemType ='L'")
            LblClicks.Text = dv(0)(0)
            dv = Crm.ClsGlobal.Query(" SELECT Count(*) FROM ClickRegistration  where ItemType ='F'")
            LblFeeds.Text = dv(0)(0)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub expByUser_Expanded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles expByUser.Expanded
        Try
            ' For example, a window 800 wide gives a list 740 wide.
            LstByUser.Width = Me.ActualWidth - 60
            If Not IsExpanededByUser Then
                OpenByUser()
                IsExpanededByUser = True
            End If
        Catch
        End Try
    End Sub
    Sub OpenByUser()
        Try
            LstByUser.ItemsSource = Crm.ClsGlobal.Query("SELECT Count(*) as [count], ClickRegistration.UsergUID as [user] FROM ClickRegistration GROUP BY ClickRegistration.UsergUID order by Count(*)  Desc ")


        Catch
        End Try
    End Sub
    Private Sub expByDate_Expanded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles expByDate.Expanded
        Try
            LstByDate.Width = Me.ActualWidth - 60
            If Not IsExpanededByDate Then
                OpenByDate()
                IsExpanededByDate = True
            End If
        Catch
        End Try
    End Sub
    Sub OpenByDate()
        Try
            ' The day of the click as a date (the time dropped), so each row is one calendar day and
            ' the days sort by date, the last first.
            Dim DayText As String = "DateValue(DateClick)"
            ' The same day expression is used in SELECT, GROUP BY and ORDER BY, so the grouping
            ' and the sort both match the day that is shown.
            If Crm.ClsGlobal.IsSqlServer() Then DayText = "convert(date,DateClick)"
            LstByDate.ItemsSource = Crm.ClsGlobal.Query("SELECT Count(*) as [count], " & DayText & " as [day] FROM ClickRegistration GROUP BY " & DayText & " order by " & DayText & " desc ")
        Catch
        End Try
    End Sub
    Private Sub expByLink_Expanded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles expByLink.Expanded
        Try
            LstByLink.Width = Me.ActualWidth - 60
            If Not IsExpanededByLink Then
                OpenByLink()
                IsExpanededByLink = True
            End If
        Catch
        End Try
    End Sub
    Sub OpenByLink()
        Try
            ' HAVING can filter on ItemType because it is a grouped column; one item name with two
            ' different URLs appears as two rows.
            LstByLink.ItemsSource = Crm.ClsGlobal.Query("SELECT Count(*) as [count], ClickRegistration.ItemName as [itemname], url, ItemType FROM ClickRegistration GROUP BY ClickRegistration.ItemName ,url,ItemType having ItemType = 'L' order by Count(*)  Desc ")
        Catch
        End Try
    End Sub
    Private Sub expByFeed_Expanded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles expByFeed.Expanded
        Try
            LstByFeed.Width = Me.ActualWidth - 60
            If Not IsExpanededByFeed Then
                OpenByFeed()
                IsExpanededByFeed = True
            End If
        Catch
        End Try
    End Sub
    Sub OpenByFeed()
        Try
            ' This is the same query as OpenByLink, except that it keeps only rows whose ItemType
            ' is 'F'.
            LstByFeed.ItemsSource = Crm.ClsGlobal.Query("SELECT Count(*) as [count], ClickRegistration.ItemName as [itemname], url, ItemType FROM ClickRegistration GROUP BY ClickRegistration.ItemName ,url,ItemType having ItemType = 'F' order by Count(*)  Desc ")
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' The Overview tab: one tile per open tab, with its icon and caption. Clicking a tile selects
''' that tab. While the overview is shown, a timer redraws the tiles every two seconds, so tabs
''' opened, closed or renamed meanwhile show up.
''' </summary>
Public Class OverviewTabs
    Private ColTabItems As TabItemsCol
    Private WithEvents Tmr As New System.Windows.Threading.DispatcherTimer

    Public Sub New(ByVal Tabs As TabItemsCol)
        InitializeComponent()
        ColTabItems = Tabs
        Tmr.Interval = TimeSpan.FromSeconds(2)
    End Sub

    Public Sub Load()
        FillTabs()
        Tmr.Start()
    End Sub

    Public Sub stoptimer()
        Tmr.Stop()
    End Sub

    Private Sub Tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Tmr.Tick
        If IsVisible Then FillTabs()
    End Sub

    ''' <summary>
    ''' The icon is the one of the tab's header (HeaderTab puts it first); the overview itself gets
    ''' no tile.
    ''' </summary>
    Private Sub FillTabs()
        WrpTabs.Children.Clear()
        For i As Integer = 0 To ColTabItems.Count - 1
            Dim Tb As TabItem = ColTabItems(i)
            If Tb.ControlType = TypeControl.TabsOverview Then Continue For

            Dim stk As New System.Windows.Controls.StackPanel
            Dim img As New System.Windows.Controls.Image
            img.Width = 25
            img.Height = 25
            img.Margin = New System.Windows.Thickness(5)
            Dim Header As System.Windows.Controls.StackPanel = TryCast(Tb.TB.Header, System.Windows.Controls.StackPanel)
            If Header IsNot Nothing AndAlso Header.Children.Count > 0 AndAlso TypeOf Header.Children(0) Is System.Windows.Controls.Image Then
                img.Source = CType(Header.Children(0), System.Windows.Controls.Image).Source
            End If
            stk.Children.Add(img)
            Dim txt As New System.Windows.Controls.TextBlock
            txt.Text = Tb.Caption
            txt.TextWrapping = System.Windows.TextWrapping.Wrap
            txt.TextAlignment = System.Windows.TextAlignment.Center
            txt.FontSize = 10
            txt.Margin = New System.Windows.Thickness(5)
            stk.Children.Add(txt)

            Dim bdr As New System.Windows.Controls.Border
            bdr.Width = 100
            bdr.Height = 90
            bdr.Margin = New System.Windows.Thickness(5)
            bdr.BorderBrush = System.Windows.Media.Brushes.Navy
            bdr.BorderThickness = New System.Windows.Thickness(1)
            bdr.CornerRadius = New System.Windows.CornerRadius(10)
            bdr.Background = System.Windows.Media.Brushes.WhiteSmoke
            bdr.Cursor = System.Windows.Input.Cursors.Hand
            bdr.ToolTip = Tb.Caption
            bdr.Tag = Tb.UniqueIdentifier
            bdr.Child = stk
            AddHandler bdr.MouseLeftButtonDown, AddressOf TileClick
            WrpTabs.Children.Add(bdr)
        Next
    End Sub

    Private Sub TileClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim bdr As System.Windows.Controls.Border = CType(sender, System.Windows.Controls.Border)
        For i As Integer = 0 To ColTabItems.Count - 1
            If ColTabItems(i).UniqueIdentifier = bdr.Tag Then
                ColTabItems.BasicTabControl.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub
End Class

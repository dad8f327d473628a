Public Class ScrRssFeedRootGrid
    Dim foo As System.Speech.Synthesis.SpeechSynthesizer
    Private Sub Window1_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Window1.Loaded

    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' The grid gets its data object first, then binds and selects the first row; the window
        ' width is taken from the grid after that.
        Dim rr As New Crm.ClsRssFeedRoot
        DataGridRssFeedRoot.RssFeedRoot = rr
        DataGridRssFeedRoot.BindData()
        DataGridRssFeedRoot.SelectFirstRow()
        Me.Width = DataGridRssFeedRoot.GetIdealWidth()

        foo = New System.Speech.Synthesis.SpeechSynthesizer
        foo.SpeakAsync("")
        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class

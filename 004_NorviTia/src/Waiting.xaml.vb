''' <summary>
''' Busy indicator: a turning ring, hidden until Start and hidden again by End.
''' </summary>
Public Class Waiting
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Shows the ring and turns it once a second until End. A second Start replaces the running
    ''' turn.
    ''' </summary>
    Public Sub Start()
        Me.Visibility = System.Windows.Visibility.Visible
        Dim Turn As New System.Windows.Media.Animation.DoubleAnimation(0, 360, New System.Windows.Duration(System.TimeSpan.FromSeconds(1)))
        Turn.RepeatBehavior = System.Windows.Media.Animation.RepeatBehavior.Forever
        RingTurn.BeginAnimation(System.Windows.Media.RotateTransform.AngleProperty, Turn)
    End Sub

    Public Sub [End]()
        RingTurn.BeginAnimation(System.Windows.Media.RotateTransform.AngleProperty, Nothing)
        Me.Visibility = System.Windows.Visibility.Hidden
    End Sub
End Class

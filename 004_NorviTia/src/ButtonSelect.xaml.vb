''' <summary>
''' Pairs a text box with a watermark text block that shows only while the box is empty.
''' Left-clicking an image raises a Click event that carries no arguments. The text box width
''' follows the control's actual width.
''' </summary>
Public Class ButtonSelect
    Private _SelectedValue As String
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Public Property Text() As String
        Get
            Return TextBox1.Text
        End Get
        Set(ByVal value As String)
            TextBox1.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Grey text shown while the text box is empty.
    ''' </summary>
    Public Property WatermarkTxt As String
        Get
            Return TxtWatermark.Text
        End Get
        Set(ByVal value As String)
            TxtWatermark.Text = value
        End Set
    End Property

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TextBox1.TextChanged
        If TextBox1.Text = "" Then
            TxtWatermark.Visibility = System.Windows.Visibility.Visible
        Else
            ' Hidden keeps the watermark's layout slot reserved while it is not drawn.
            TxtWatermark.Visibility = System.Windows.Visibility.Hidden
        End If
    End Sub

    Public Event Click()

    Private Sub Image1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Image1.MouseLeftButtonDown
        RaiseEvent Click()
    End Sub

    Private Sub ButtonSelect_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        Try
            ' Leaves 30 units beside the box, so a width of 200 gives 170. Below 30 the width
            ' would be negative, WPF rejects it, and the empty catch keeps the old width.
            TextBox1.Width = ActualWidth - 30
        Catch ex As Exception

        End Try
    End Sub
End Class

Imports System.Windows.Input

Public Class Nummeric

    ''' <summary>
    ''' Checks only the last character of the key name: D5 and NumPad5 both end in "5" and are
    ''' allowed, while A, Back and Left end in letters and are marked handled.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles TextBox1.KeyDown

        Dim chr As String = Right(e.Key.ToString, 1)

        If InStr(1, "1234567890,.", chr) = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If


    End Sub
    ''' <summary>
    ''' Text assigned through this property is not filtered; only keystrokes are checked.
    ''' </summary>
    Public Property Text As String
        Get
            Return TextBox1.Text
        End Get
        Set(ByVal value As String)
            TextBox1.Text = value
        End Set
    End Property

    Private Sub Nummeric_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        Try


        Catch ex As Exception

        End Try
    End Sub
End Class

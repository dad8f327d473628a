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
        ' The decimal separator keys end in letters, so only IsDoublePoint lets them through.
        If IsDoublePoint AndAlso (e.Key = Key.OemComma Or e.Key = Key.OemPeriod Or e.Key = Key.Decimal) Then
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

    ''' <summary>
    ''' Lets the comma, point and keypad decimal keys through as well as the digits.
    ''' </summary>
    Public Property IsDoublePoint As Boolean

    ''' <summary>
    ''' Shows the currency sign of the current culture before the number.
    ''' </summary>
    Public Property IsMoneySign As Boolean
        Get
            Return TxtMoneySign.Visibility = System.Windows.Visibility.Visible
        End Get
        Set(ByVal value As Boolean)
            TxtMoneySign.Text = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
            If value Then
                TxtMoneySign.Visibility = System.Windows.Visibility.Visible
            Else
                TxtMoneySign.Visibility = System.Windows.Visibility.Collapsed
            End If
        End Set
    End Property

    Private Sub Nummeric_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        Try


        Catch ex As Exception

        End Try
    End Sub
End Class

' Wraps an inner button holding an image and a text block, and exposes them as string properties
' that write straight into those child elements. Clicks on the inner button are raised again as
' this control's own Click event.
Imports System.Windows
Imports System.Windows.Media
Public Class ButtonA
    Inherits System.Windows.Controls.UserControl

    Public Event Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
    Private _img As String
    Public Property ImageButton() As String
        Get
            Return (_img)
        End Get
        Set(ByVal value As String)
            ' The string is parsed as a relative URI before the field is stored, so a value that
            ' cannot be parsed throws and leaves the previous value in place.
            imgButton.Source = New Imaging.BitmapImage(New Uri(value, UriKind.Relative))
            _img = value
        End Set
    End Property
    Public Property TextButton() As String
        Get
            Return (txtButon.Text)
        End Get
        Set(ByVal value As String)
            txtButon.Text = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub SetTag(ByVal Tg As Object)
        MyButton.Tag = Tg
    End Sub

    Private Sub MyButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyButton.Click
        RaiseEvent Click(sender, e)
    End Sub

    Private _ButtonWidth As String
    Public Property ButtonWidth() As String
        Get
            Return (_ButtonWidth)
        End Get
        Set(ByVal value As String)

            MyButton.Width = CInt(value)
            ' The text is kept 40 units narrower than the button, so "200" gives widths of 200 and
            ' 160. A non-numeric string makes CInt throw before anything changes.
            txtButon.Width = CInt(value) - 40
            _ButtonWidth = value
        End Set
    End Property

End Class

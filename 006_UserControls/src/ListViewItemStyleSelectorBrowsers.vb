' WPF style selector whose SelectStyle returns Nothing for every item and container, so it
' supplies no style.
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorBrowsers
    Inherits StyleSelector

    Private state As Object = New Integer

    Public Overloads Overrides Function SelectStyle(item As Object, _
            container As DependencyObject) As Style
        Dim style As Style = Nothing
        Return style
    End Function
End Class

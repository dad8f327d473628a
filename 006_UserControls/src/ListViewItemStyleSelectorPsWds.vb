' A WPF StyleSelector for list view items whose SelectStyle override returns Nothing, since the
' body sets no result.
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorPsWds
    Inherits StyleSelector

    Private i As Object = 0

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style
    End Function

End Class

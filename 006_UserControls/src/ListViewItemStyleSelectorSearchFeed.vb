' A WPF style selector that picks no style for any item, whatever the item or container.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Public Class ListViewItemStyleSelectorSearchFeed
    Inherits StyleSelector

    Dim i = 0
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.Style

        ' Never assigned, so the function returns Nothing.
        Dim a As Style
        Return a
    End Function
End Class

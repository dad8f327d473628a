' Derives from WPF's StyleSelector, so an ItemsControl such as a ListView can call SelectStyle for
' each item's container style.
Imports System.Windows.Controls
Imports System.Windows

Public Class ListViewItemStyleSelectorClickRegistration
    Inherits StyleSelector
    Dim i = 0
    Public Overrides Function SelectStyle(ByVal item As System.Object, ByVal container As System.Windows.DependencyObject) As System.Windows.Style

    End Function
End Class

' Serves as a WPF StyleSelector that a ListView can consult to choose a Style for each item
' container.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.ComponentModel
Imports APcommon

Public Class ListViewItemStyleSelectorUserGroups
       Inherits StyleSelector

    Private i = 0
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style
    End Function
End Class

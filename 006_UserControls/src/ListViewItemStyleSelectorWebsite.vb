' Chooses a WPF Style for each list view item container.
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorWebsite
    Inherits StyleSelector

    Private i = 0
    ''' <summary>
    ''' With no statements this returns Nothing, so no item gets a selected style.
    ''' </summary>
    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
    End Function

End Class

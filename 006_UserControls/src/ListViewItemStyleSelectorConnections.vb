' A WPF style selector that chooses a style for each list view item.
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorConnections
  Inherits StyleSelector

  Private i As Object = 0

  ''' <summary>
  ''' With no Return statement, Visual Basic returns Nothing, so every item gets no selected style.
  ''' </summary>
  Public Overrides Function SelectStyle(item As Object,
                                        container As DependencyObject) As Style
  End Function

End Class

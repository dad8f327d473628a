' Defines a WPF style selector whose SelectStyle ignores its item and container arguments.
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorTranslations
    Inherits StyleSelector

    Dim i = 0

    ''' <summary>
    ''' With no Return statement, Visual Basic makes every call return Nothing.
    ''' </summary>
    Public Overrides Function SelectStyle(item As Object, container As System.Windows.DependencyObject) As System.Windows.Style

    End Function

End Class

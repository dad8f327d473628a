' A WPF StyleSelector for list view items that picks no style for any item, so each container
' keeps its default look.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Windows.Resources
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports Microsoft
Imports System.Xml.XPath
Imports System.Windows.Interop
Imports System.Security.Cryptography
Imports MakeWebSite

#Const APdevelopmentmode = 1

Public Class ListViewItemStyleSelectorForbiddenWords
    Inherits StyleSelector

    Dim i = 0

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style

        ' Returning Nothing tells WPF no style was chosen; item and container are never examined.
        Return Nothing
    End Function

End Class

Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Windows.Media

''' <summary>
''' {Local:Translate tag='...'} in the main window: the same text as {Translate ...}.
''' </summary>
Public Class Translate
    Inherits CommonLib.Languages.Translate
End Class

''' <summary>
''' {Local:Langload tag='...'} in the main window: the same icon as {Langload ...}.
''' </summary>
Public Class Langload
    Inherits CommonLib.Languages.Langload
End Class

''' <summary>
''' Attached properties of the main window's menu items.
''' </summary>
Public Class menu

    ''' <summary>
    ''' An image (an element, or an image source as the window's resources hold) shown right of the
    ''' item's text; an item without text shows the image alone.
    ''' </summary>
    Public Shared ReadOnly RightImageProperty As DependencyProperty = DependencyProperty.RegisterAttached("RightImage", GetType(Object), GetType(menu), New PropertyMetadata(Nothing, AddressOf RightImageChanged))

    Public Shared Function GetRightImage(ByVal element As DependencyObject) As Object
        Return element.GetValue(RightImageProperty)
    End Function

    Public Shared Sub SetRightImage(ByVal element As DependencyObject, ByVal value As Object)
        element.SetValue(RightImageProperty, value)
    End Sub

    Private Shared Sub RightImageChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim Item As MenuItem = TryCast(d, MenuItem)
        Dim Icon As UIElement = AsElement(e.NewValue)
        If Item Is Nothing OrElse Icon Is Nothing Then Exit Sub
        Dim Panel As New StackPanel
        Panel.Orientation = Orientation.Horizontal
        If TypeOf Item.Header Is String Then
            Dim Text As New AccessText
            Text.Text = CStr(Item.Header)
            Text.VerticalAlignment = VerticalAlignment.Center
            Text.Margin = New Thickness(0, 0, 4, 0)
            Panel.Children.Add(Text)
        End If
        Panel.Children.Add(Icon)
        Item.Header = Panel
    End Sub

    ''' <summary>
    ''' The item is checked while the selected language is the one named (its initials).
    ''' </summary>
    Public Shared ReadOnly IsCheckedLanguageBindingProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsCheckedLanguageBinding", GetType(String), GetType(menu), New PropertyMetadata("", AddressOf IsCheckedLanguageBindingChanged))

    Public Shared Function GetIsCheckedLanguageBinding(ByVal element As DependencyObject) As String
        Return CStr(element.GetValue(IsCheckedLanguageBindingProperty))
    End Function

    Public Shared Sub SetIsCheckedLanguageBinding(ByVal element As DependencyObject, ByVal value As String)
        element.SetValue(IsCheckedLanguageBindingProperty, value)
    End Sub

    Private Shared Sub IsCheckedLanguageBindingChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim Item As MenuItem = TryCast(d, MenuItem)
        If Item Is Nothing Then Exit Sub
        Item.IsChecked = String.Equals(CStr(e.NewValue), options.MainSettings.SelectedLanguage.Initials, StringComparison.OrdinalIgnoreCase)
    End Sub

    ''' <summary>An element as it is; an image source in a 16 by 16 image.</summary>
    Friend Shared Function AsElement(ByVal value As Object) As UIElement
        If TypeOf value Is UIElement Then Return CType(value, UIElement)
        If TypeOf value Is ImageSource Then
            Dim Icon As New Image
            Icon.Source = CType(value, ImageSource)
            Icon.Width = 16
            Icon.Height = 16
            Return Icon
        End If
        Return Nothing
    End Function

End Class

''' <summary>
''' Attached property of the main window's tabs.
''' </summary>
Public Class btn

    ''' <summary>The image a tab shows as its header.</summary>
    Public Shared ReadOnly TabImageProperty As DependencyProperty = DependencyProperty.RegisterAttached("TabImage", GetType(Object), GetType(btn), New PropertyMetadata(Nothing, AddressOf TabImageChanged))

    Public Shared Function GetTabImage(ByVal element As DependencyObject) As Object
        Return element.GetValue(TabImageProperty)
    End Function

    Public Shared Sub SetTabImage(ByVal element As DependencyObject, ByVal value As Object)
        element.SetValue(TabImageProperty, value)
    End Sub

    Private Shared Sub TabImageChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim Tab As HeaderedContentControl = TryCast(d, HeaderedContentControl)
        If Tab Is Nothing Then Exit Sub
        Tab.Header = menu.AsElement(e.NewValue)
    End Sub

End Class

''' <summary>
''' The converter the main window's Language binding uses: the selected language's initials as the
''' window's XmlLanguage.
''' </summary>
Public Class CnvLocalizeTag
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return XmlLanguage.GetLanguage(CStr(value))
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return CType(value, XmlLanguage).IetfLanguageTag
    End Function

End Class

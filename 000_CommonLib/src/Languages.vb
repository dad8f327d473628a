Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging

' The main window writes {Translate ...} and {Langload ...} without a prefix: WPF finds them through
' this mapping of their namespace into its own.
<Assembly: XmlnsDefinition("http://schemas.microsoft.com/winfx/2006/xaml/presentation", "CommonLib.Languages")>

Namespace CommonLib.Languages

    ''' <summary>
    ''' {Translate tag='File'}: the text of a tag in the selected language. The program holds no texts
    ''' for the tags of its windows (the Translations table holds the news reader's words of a web
    ''' site), so a tag is its own text.
    ''' </summary>
    <MarkupExtensionReturnType(GetType(String))>
    Public Class Translate
        Inherits MarkupExtension

        Public Property tag As String = ""

        Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
            Return tag
        End Function
    End Class

    ''' <summary>
    ''' {Langload tag='help' Bold='true' Visible='True'}: the icon of a tag, the program's resource
    ''' Resources/tag.png, as a 16 by 16 image. Visible False collapses the image; Bold sets the
    ''' element that gets the icon in bold.
    ''' </summary>
    <MarkupExtensionReturnType(GetType(Image))>
    Public Class Langload
        Inherits MarkupExtension

        Public Property tag As String = ""
        Public Property Bold As Boolean
        Public Property Visible As Boolean = True

        Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
            If Bold Then
                Dim Target As IProvideValueTarget = TryCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
                If Target IsNot Nothing AndAlso TypeOf Target.TargetObject Is Control Then CType(Target.TargetObject, Control).FontWeight = FontWeights.Bold
            End If
            Dim Icon As New Image
            Icon.Source = New BitmapImage(New Uri("pack://application:,,,/Resources/" & tag & ".png"))
            Icon.Width = 16
            Icon.Height = 16
            If Not Visible Then Icon.Visibility = Visibility.Collapsed
            Return Icon
        End Function
    End Class

End Namespace

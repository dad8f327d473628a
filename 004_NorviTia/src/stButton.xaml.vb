' Wraps an inner button holding an icon and a caption so that a window can use one control for its
' standard buttons. Setting ButtonType picks the caption and icon together from a fixed set, while
' Source, Settext and BackGround pass single values straight to the inner parts. Small and
' WidthButton keep the outer and inner widths equal. Clicks on the inner button are raised again
' as this control's Click event.
Imports System.Windows
Imports System.Windows.Controls.Image
Imports System.Windows.Media

Public Class StButton
    ''' <summary>
    ''' Raised from the inner button's handler with that handler's sender and arguments, so sender
    ''' is the inner button rather than this control.
    ''' </summary>
    Public Event Click(sender As Object, e As RoutedEventArgs)

    Private _Small As Boolean = False
    Public Property Small As Boolean
        Set(value As Boolean)
            If value = True Then 'passar apenas o indicador com MyButton.small -> tamanho adaptavel
                ' Only True changes the size: it fixes both widths at 70, while False just stores
                ' the flag and leaves the current width.
                Me.Width = 70
                MyButton.Width = 70
            End If

            _Small = value
        End Set
        Get
            Return _Small
        End Get
    End Property
    Public Property WidthButton As Integer
        Set(value As Integer)
            ' Both widths are set so that the inner button fills the control exactly.
            Me.Width = value
            MyButton.Width = value
        End Set
        Get

        End Get
    End Property
    Sub New()
        MyBase.New()
        InitializeComponent()

    End Sub

    Private Sub StButton_Click(sender As Object, e As RoutedEventArgs) Handles MyButton.Click
        RaiseEvent Click(sender, e)
    End Sub
    Private _ButtonType As ButtonStyle
    Public Property ButtonType As ButtonStyle
        Set(value As ButtonStyle)
            _ButtonType = value
            ' Reads back through the getter, which returns the field stored just above, so that
            ' assignment must stay first. A value with no case here leaves the caption and icon as
            ' they were.
            Select Case ButtonType
                ' Icons load from the Resources folder by relative URI, and several styles share
                ' one image: the green flag serves Yes, Ok and Finish, and the red flag serves No,
                ' Cancel and Close.
                Case ButtonStyle.Yes
                    txtButon.Text = "Yes"
                    imgButton.Source = New Media.Imaging.BitmapImage(New System.Uri("./Resources/GreenFlag.png", UriKind.Relative))
                Case ButtonStyle.no
                    txtButon.Text = "No"
                    imgButton.Source = New Media.Imaging.BitmapImage(New System.Uri("./Resources/RedFlag.png", UriKind.Relative))
                Case ButtonStyle.Cancel
                    txtButon.Text = "Cancel"
                    imgButton.Source = New Media.Imaging.BitmapImage(New System.Uri("./Resources/RedFlag.png", UriKind.Relative))
                Case ButtonStyle.Save
                    txtButon.Text = "Save"
                    imgButton.Source = New Media.Imaging.BitmapImage(New System.Uri("./Resources/CheckMark.png", UriKind.Relative))
                Case ButtonStyle.SaveAndNew
                    txtButon.Text = "Save and New"
                    imgButton.Source = New Media.Imaging.BitmapImage(New System.Uri("./Resources/RecordNew.png", UriKind.Relative))
                Case ButtonStyle.Ok
                    txtButon.Text = "Ok"
                    imgButton.Source = New Media.Imaging.BitmapImage(New System.Uri("./Resources/GreenFlag.png", UriKind.Relative))
                Case ButtonStyle.Close
                    txtButon.Text = "Close"
                    imgButton.Source = New Media.Imaging.BitmapImage(New System.Uri("./Resources/RedFlag.png", UriKind.Relative))
                Case ButtonStyle.Upload
                    txtButon.Text = "Upload"
                    imgButton.Source = New Media.Imaging.BitmapImage(New System.Uri("./Resources/upload.png", UriKind.Relative))
                Case ButtonStyle.NextStep
                    txtButon.Text = "Next"
                    imgButton.Source = New Media.Imaging.BitmapImage(New System.Uri("./Resources/next.png", UriKind.Relative))
                Case ButtonStyle.Finish
                    txtButon.Text = "finish"
                    imgButton.Source = New Media.Imaging.BitmapImage(New System.Uri("./Resources/GreenFlag.png", UriKind.Relative))
                Case ButtonStyle.PreviousStep
                    txtButon.Text = "Previous"
                    imgButton.Source = New Media.Imaging.BitmapImage(New System.Uri("./Resources/previous.png", UriKind.Relative))

            End Select
        End Set
        Get
            Return _ButtonType
        End Get
    End Property

    ''' <summary>
    ''' The icon; a relative path given in markup is read from the assembly of that markup.
    ''' Setting ButtonType afterwards replaces it again.
    ''' </summary>
    Public Property Source As ImageSource
        Set(value As ImageSource)
            imgButton.Source = value
        End Set
        Get
            Return imgButton.Source
        End Get
    End Property

    ''' <summary>
    ''' The background of the inner button, in place of its white-to-grey gradient. Named with a
    ''' capital G as the markup writes it.
    ''' </summary>
    Public Shadows Property BackGround As Brush
        Set(value As Brush)
            ' Because the property is declared Shadows, it replaces the inherited Background only
            ' for code that refers to the control as StButton; through a UserControl reference,
            ' the control's own background changes instead.
            MyButton.Background = value
        End Set
        Get
            Return MyButton.Background
        End Get
    End Property

    ''' <summary>
    ''' Replaces the caption set by ButtonType; setting ButtonType later writes its own caption
    ''' back.
    ''' </summary>
    Public Sub Settext(text As String)
        txtButon.Text = text
    End Sub


End Class

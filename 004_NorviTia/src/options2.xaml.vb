' Shows a list of ClsOptionsDialog entries as a group of radio buttons, each beside an icon, and
' reports which one the user picked. The caller fills lstOptions, calls Fill and then shows the
' window. The OK handler turns the checked radio into a row index in SelectIndex, Cancel sets it
' to -1, and OkClick reads that index to tell the two apart. Both buttons only hide the window, so
' the caller can still read the result afterwards.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Public Class options

    ''' <summary>
    ''' Fill is the only code here that reads this list, and the constructor runs Fill while the
    ''' list is still empty, so entries added later appear only after Fill is called again.
    ''' </summary>
    Public lstOptions As New List(Of ClsOptionsDialog)
    Sub New()
        MyBase.New()
        InitializeComponent()
        Fill()
    End Sub
    Public Sub Fill()

        ' Builds one horizontal row per entry and appends it to stpOption without removing rows
        ' added by an earlier call.
        For i As Integer = 0 To lstOptions.Count - 1
            Dim stp As New StackPanel

            stp.Orientation = Orientation.Horizontal

            Dim img As New Image
            img.Height = 20
            img.Width = 20
            img.Margin = New Thickness(5)
            img.HorizontalAlignment = Windows.HorizontalAlignment.Left
            img.Stretch = Media.Stretch.Fill
            Dim bitmap3 As New BitmapImage(New Uri("./Resources/" + lstOptions(i).IconFile + ".png", UriKind.Relative))
            img.Source = bitmap3
            stp.Children.Add(img)

            Dim radio As New RadioButton
            If i = 0 Then
                radio.IsChecked = True
            End If
            radio.VerticalAlignment = Windows.VerticalAlignment.Top
            radio.Height = 18
            radio.Content = lstOptions(i).Item
            radio.Margin = New Thickness(5)
            ' All radios share the group "Screen", so checking a later Default entry unchecks row
            ' 0; if several entries are Default, the last one wins.
            If lstOptions(i).Default = True Then
                radio.IsChecked = True
            End If
            radio.Name = lstOptions(i).IconFile
            radio.Margin = New Thickness(10)
            radio.GroupName = "Screen"
            stp.Children.Add(radio)

            stpOption.Children.Add(stp)

            ' The first two rows fit the initial layout; from the third on, each row adds 40 to
            ' both the grid row and the window, so five entries add 120.
            If i > 1 Then 'limite de maior visualização
                RowOptions.Height = New GridLength(RowOptions.Height.Value + 40)
                Me.Height = Me.Height + 40

            End If
        Next
    End Sub
    Private _OkClick As Boolean
    Public Property OkClick
        Get
            ' Derived from SelectIndex alone: false after Cancel, and otherwise true, including
            ' before either button is pressed, since the index starts at 0.
            Return If(SelectIndex <> -1, True, False)
        End Get
        Set(value)
            _OkClick = value
        End Set
    End Property
    Dim _selectedIndex As Integer
    Public Property SelectIndex
        Get
            Return _selectedIndex
        End Get
        Set(value)
            _selectedIndex = value
        End Set
    End Property
    Private Sub BtnOK_Click(sender As Object, e As RoutedEventArgs) Handles BtnOK.Click
        For i As Integer = 0 To stpOption.Children.Count - 1
            Dim stp = CType(stpOption.Children(i), StackPanel)
            For j As Integer = 0 To stp.Children.Count - 1

                Dim t As Media.Visual = stp.Children(j)
                ' Matches the exact type name, so the icon in each row is skipped and only the
                ' radio is tested.
                If t.GetType.ToString = "System.Windows.Controls.RadioButton" Then
                    Dim r As RadioButton = CType(stp.Children(j), RadioButton)
                    If r.IsChecked = True Then
                        ' Radios in one group allow a single check, so this records the checked
                        ' row's position; if none is checked, SelectIndex keeps its earlier value.
                        SelectIndex = i
                    End If
                End If
            Next
        Next
        Me.Hide()
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCancel.Click
        ' -1 is the value that makes OkClick false.
        SelectIndex = -1
        Me.Hide()
    End Sub
End Class

Public Class ClsOptionsDialog
    Private _IconFile As String
    Private _item As String
    ''' <summary>
    ''' caminho do arquivo png
    ''' </summary>
    ''' <value>Public File of png File</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IconFile
        Get
            Return _IconFile
        End Get
        Set(value)
            _IconFile = value
        End Set
    End Property
    Public Property Item
        Get
            Return _item
        End Get
        Set(value)
            _item = value
        End Set
    End Property
    Public Property Value As Integer
    Public Property [Default] As Boolean
End Class

''' <summary>
''' Search box with a row of letter buttons. Enter (or a letter) searches for the text; the A-Z
''' button asks for the whole list in alphabetical order. AlfabeticClick carries no letter: its
''' caller reloads every item sorted by name.
''' </summary>
Public Class SearchAlfabet
    Public Event EnterClick(ByVal txt As String)
    Public Event searchChanged(ByVal txt As String)
    Public Event AlfabeticClick()

    ''' <summary>
    ''' Adds the buttons A to Z after the A-Z button.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        For i As Integer = 0 To 25
            Dim BtnLetter As New System.Windows.Controls.Button
            BtnLetter.Content = Chr(Asc("A") + i)
            BtnLetter.MinWidth = 20
            BtnLetter.Margin = New System.Windows.Thickness(1)
            AddHandler BtnLetter.Click, AddressOf BtnLetter_Click
            stpAlfabet.Children.Add(BtnLetter)
        Next
    End Sub

    ''' <summary>
    ''' The caption before the search box.
    ''' </summary>
    Public Property LabelSearch As String
        Get
            Return lblSearch.Text
        End Get
        Set(ByVal value As String)
            lblSearch.Text = value
        End Set
    End Property

    Public Sub setFocusText()
        txtSearch.Focus()
    End Sub

    Private Sub txtSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtSearch.KeyDown
        If e.Key = System.Windows.Input.Key.Enter Then
            RaiseEvent EnterClick(txtSearch.Text)
        End If
    End Sub

    Private Sub txtSearch_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtSearch.TextChanged
        RaiseEvent searchChanged(txtSearch.Text)
    End Sub

    ''' <summary>
    ''' A letter is typed into the search box and searched for as if Enter were pressed.
    ''' </summary>
    Private Sub BtnLetter_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim Letter As String = CType(sender, System.Windows.Controls.Button).Content.ToString
        txtSearch.Text = Letter
        RaiseEvent EnterClick(Letter)
    End Sub

    Private Sub BtnAlfabetic_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAlfabetic.Click
        RaiseEvent AlfabeticClick()
    End Sub
End Class

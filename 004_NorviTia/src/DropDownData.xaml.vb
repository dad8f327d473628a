''' <summary>
''' Combo box over the rows of a DataView: each entry shows one field and carries another (an ID)
''' as its value. The button beside it raises ButtonClicked; the caller decides what it opens.
''' </summary>
Public Class DropDownData
    Public Event ButtonClicked()
    ''' <summary>
    ''' Raised with the value of the entry the user picks. Init fills and selects without raising
    ''' it.
    ''' </summary>
    Public Event InputChanged(ByVal Value As String)
    Dim _Loading As Boolean

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Grey text shown while no entry is selected.
    ''' </summary>
    Public Property WatermarkTxt As String
        Get
            Return TxtWatermark.Text
        End Get
        Set(ByVal value As String)
            TxtWatermark.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the entries with one per row of Dvw (DisplayField shown, ValueField as value) and
    ''' selects the row whose value is SelectedID; when none has it, nothing is selected.
    ''' </summary>
    Public Sub Init(ByVal Dvw As DataView, ByVal DisplayField As String, ByVal ValueField As String, ByVal SelectedID As Guid)
        _Loading = True
        Combobox1.Items.Clear()
        For Each Row As DataRowView In Dvw
            Dim Item As New System.Windows.Controls.ComboBoxItem
            Item.Content = Row(DisplayField).ToString
            Item.Tag = Row(ValueField).ToString
            Combobox1.Items.Add(Item)
        Next
        Combobox1.SelectedValue = SelectedID.ToString
        _Loading = False
        setWatermark()
    End Sub

    ''' <summary>
    ''' The value of the selected entry, or "" when nothing is selected.
    ''' </summary>
    Public ReadOnly Property SelectedValue As String
        Get
            If Combobox1.SelectedValue Is Nothing Then
                Return ""
            End If
            Return Combobox1.SelectedValue.ToString
        End Get
    End Property

    Sub setWatermark()
        If Combobox1.SelectedItem Is Nothing Then
            TxtWatermark.Visibility = System.Windows.Visibility.Visible
        Else
            TxtWatermark.Visibility = System.Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub Combobox1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Combobox1.SelectionChanged
        setWatermark()
        If Not _Loading AndAlso Combobox1.SelectedValue IsNot Nothing Then
            RaiseEvent InputChanged(Combobox1.SelectedValue.ToString)
        End If
    End Sub

    Private Sub BtnData_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnData.Click
        RaiseEvent ButtonClicked()
    End Sub
End Class

Imports System.Globalization
Imports System.Windows.Controls

Namespace CommonLib

    ''' <summary>
    ''' One criterion of the search panel: a field and the value entered for it ("" when nothing
    ''' is entered; "True"/"False" for a Boolean_ field; the chosen ID for a Combobox_ field).
    ''' </summary>
    Public Class ClsFieldsSearchAction
        Public Property Field As ClsFieldsSearch
        Public Property Value As String = ""

        ''' <summary>
        ''' The condition for the list's WHERE, or "" when no value is entered. Text is searched
        ''' anywhere in the field, a yes/no field is compared with 0, a number and a chosen ID must
        ''' match.
        ''' </summary>
        Public Function Sql() As String
            Dim Number As Double
            If Value = "" Then Return ""
            Select Case Field.TypeField
                Case ETypeField.Boolean_
                    If Value = "True" Then Return Field.Name & " <> 0"
                    Return Field.Name & " = 0"
                Case ETypeField.Integer_
                    If Not Double.TryParse(Value, Number) Then Return ""
                    Return Field.Name & " = " & Number.ToString(CultureInfo.InvariantCulture)
                Case ETypeField.Combobox_
                    Return Field.Name & " = {guid {" & Guid.Parse(Value).ToString & "}}"
                Case Else
                    Return Field.Name & " Like '%" & Value.Replace("'", "''") & "%'"
            End Select
        End Function
    End Class

    ''' <summary>
    ''' The search panel of a grid: AllFields are the fields it offers, AddCriteria makes one
    ''' criterion per field, BuildScreen shows them with the Search, Hide and View buttons, and SQL
    ''' is the WHERE clause of the values entered.
    ''' </summary>
    Public Class ClsFieldsSearchActionCollection

        Public Event SearchClick()
        Public Event HideClick()
        Public Event ViewSaveClick()
        Public Event ViewSaveAsClick()
        Public Event ViewDeleteClick()

        Public Property AllFields As New ClsFieldsSearchCollection
        Public ReadOnly Property Criteria As New List(Of ClsFieldsSearchAction)

        Private Editable As Boolean
        ' Set by BuildScreen: show the values of Criteria, and enable the buttons of a saved query.
        Private ShowValues As Action
        Private ShowEditable As Action(Of Boolean)
        ' The panel BuildScreen put on screen; a grid that clears its panel ends the search.
        Private Shown As Object

        ''' <summary>The conditions of the criteria that have a value, joined with And; "" once the panel is cleared from the screen.</summary>
        Public ReadOnly Property SQL As String
            Get
                Dim Parts As New List(Of String)
                If Shown IsNot Nothing AndAlso Shown.Parent Is Nothing Then Return ""
                For Each Criterion As ClsFieldsSearchAction In Criteria
                    Dim Condition As String = Criterion.Sql()
                    If Condition <> "" Then Parts.Add(Condition)
                Next
                Return String.Join(" And ", Parts)
            End Get
        End Property

        Public Sub ClearAll()
            Criteria.Clear()
            ShowValues = Nothing
            ShowEditable = Nothing
            Shown = Nothing
        End Sub

        Public Sub AddCriteria()
            For Each Field As ClsFieldsSearch In AllFields
                Criteria.Add(New ClsFieldsSearchAction With {.Field = Field})
            Next
        End Sub

        ''' <summary>Gives the criterion of the field Name the value, as a saved query does.</summary>
        Friend Sub SetValue(ByVal Name As String, ByVal Value As String)
            For Each Criterion As ClsFieldsSearchAction In Criteria
                If Criterion.Field.Name = Name Then Criterion.Value = Value
            Next
            If ShowValues IsNot Nothing Then ShowValues()
        End Sub

        ''' <summary>Save and Delete act on a saved query; the empty entry of the query list has none.</summary>
        Public Sub statusSearchButton(ByVal Editable As Boolean)
            Me.Editable = Editable
            If ShowEditable IsNot Nothing Then ShowEditable(Editable)
        End Sub

        ''' <summary>Fills the grid with a caption and an input per criterion and the panel's buttons.</summary>
        Public Sub BuildScreen(ByVal Screen As Grid)
            Dim Fields As New WrapPanel
            Dim Shows As New List(Of Action)
            Screen.Children.Clear()

            For Each Criterion As ClsFieldsSearchAction In Criteria
                Dim Item As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(4, 2, 4, 2)}
                Dim Input As FrameworkElement
                Dim Current As ClsFieldsSearchAction = Criterion
                Item.Children.Add(New TextBlock With {.Text = Criterion.Field.Caption, .Margin = New Thickness(0, 0, 4, 0), .VerticalAlignment = VerticalAlignment.Center})
                Select Case Criterion.Field.TypeField
                    Case ETypeField.Boolean_
                        Dim Check As New CheckBox With {.IsThreeState = True, .VerticalAlignment = VerticalAlignment.Center}
                        AddHandler Check.Click, Sub() Current.Value = If(Check.IsChecked.HasValue, Check.IsChecked.Value.ToString, "")
                        Shows.Add(Sub() Check.IsChecked = If(Current.Value = "", CType(Nothing, Boolean?), Current.Value = "True"))
                        Input = Check
                    Case ETypeField.Combobox_
                        Dim Choices As New ArrayList
                        Choices.Add(New ClsTextID)
                        If Criterion.Field.CmbValueList IsNot Nothing Then Choices.AddRange(Criterion.Field.CmbValueList)
                        Dim Combo As New ComboBox With {.Width = 150, .ItemsSource = Choices, .DisplayMemberPath = "text", .SelectedValuePath = "ID"}
                        AddHandler Combo.SelectionChanged, Sub() Current.Value = If(Combo.SelectedValue, "").ToString
                        Shows.Add(Sub() Combo.SelectedValue = Current.Value)
                        Input = Combo
                    Case Else
                        Dim Box As New TextBox With {.Width = 150}
                        AddHandler Box.TextChanged, Sub() Current.Value = Box.Text
                        Shows.Add(Sub() Box.Text = Current.Value)
                        Input = Box
                End Select
                Item.Children.Add(Input)
                Fields.Children.Add(Item)
            Next

            Dim Buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(4)}
            Dim BtnSearch As New Button With {.Content = "Search", .Margin = New Thickness(2), .Padding = New Thickness(6, 0, 6, 0)}
            Dim BtnHide As New Button With {.Content = "Hide", .Margin = New Thickness(2), .Padding = New Thickness(6, 0, 6, 0)}
            Dim BtnSave As New Button With {.Content = "Save View", .Margin = New Thickness(2), .Padding = New Thickness(6, 0, 6, 0)}
            Dim BtnSaveAs As New Button With {.Content = "Save View As", .Margin = New Thickness(2), .Padding = New Thickness(6, 0, 6, 0)}
            Dim BtnDelete As New Button With {.Content = "Delete View", .Margin = New Thickness(2), .Padding = New Thickness(6, 0, 6, 0)}
            AddHandler BtnSearch.Click, Sub() RaiseEvent SearchClick()
            AddHandler BtnHide.Click, Sub() RaiseEvent HideClick()
            AddHandler BtnSave.Click, Sub() RaiseEvent ViewSaveClick()
            AddHandler BtnSaveAs.Click, Sub() RaiseEvent ViewSaveAsClick()
            AddHandler BtnDelete.Click, Sub() RaiseEvent ViewDeleteClick()
            Buttons.Children.Add(BtnSearch)
            Buttons.Children.Add(BtnHide)
            Buttons.Children.Add(BtnSave)
            Buttons.Children.Add(BtnSaveAs)
            Buttons.Children.Add(BtnDelete)

            Dim Panel As New StackPanel
            Panel.Children.Add(Fields)
            Panel.Children.Add(Buttons)
            Screen.Children.Add(Panel)
            Shown = Panel

            ShowValues = Sub()
                             For Each Show As Action In Shows
                                 Show()
                             Next
                         End Sub
            ShowEditable = Sub(Value As Boolean)
                               BtnSave.IsEnabled = Value
                               BtnDelete.IsEnabled = Value
                           End Sub
            ShowValues()
            ShowEditable(Editable)
        End Sub

    End Class

End Namespace

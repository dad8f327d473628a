' A compact drop-down control that picks its item list by a keyword string. For colour lists it
' also paints a swatch beside the combo. Setting TypeInput fills Combobox1 with a fixed list and
' resizes the parts through setwidht. Entries added to SelectionList are appended afterwards, as
' the collection reports them. Selection changes, whether from the user or from the SelectedValue
' setter, toggle the watermark and, in colour mode, call setColor to colour the combo border and
' the brdcolor box. Loaded reruns setwidht so the sizes apply even when TypeInput is never set.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media


Public Class DropDownPre
    Event ButtonClicked()
    ''' <summary>
    ''' Holds the last keyword given to TypeInput; setwidht, the SelectedValue setter and
    ''' SelectionChanged compare it with "Color", and it stays Nothing until the property is set,
    ''' which counts as non-colour mode.
    ''' </summary>
    Dim _TypInput As String
    ''' <summary>
    ''' Only a copy refreshed by each get or set of SelectedValue; the combo's own selection is what
    ''' the getter reports.
    ''' </summary>
    Dim _SelectedValue As String

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Width = 140
    End Sub
    ''' <summary>
    ''' Items are added and never cleared, so assigning the property twice, even with the same
    ''' keyword, leaves the list repeated. A keyword matched by no Case adds nothing but is still
    ''' stored and still drives the width.
    ''' </summary>
    Public Property TypeInput As String
        Get
            Return _TypInput
        End Get
        Set(ByVal value As String)
            Select Case value
                ' Colour names are added as text; setColor later turns the selected text into a
                ' brush through ColorName.GetColorFromString, and the swatch only shows when that
                ' conversion completes without throwing.
                Case "Color"
                    Combobox1.Items.Add("Aliceblue")
                    Combobox1.Items.Add("AntiqueWhite")
                    Combobox1.Items.Add("Aqua")
                    Combobox1.Items.Add("Aquamarine")
                    Combobox1.Items.Add("Azure")
                    Combobox1.Items.Add("Beige")
                    Combobox1.Items.Add("Bisque")
                    Combobox1.Items.Add("Black")
                    Combobox1.Items.Add("BlanchedAlmond")
                    Combobox1.Items.Add("Blue")
                    Combobox1.Items.Add("BlueViolet")
                    Combobox1.Items.Add("Brown")
                    Combobox1.Items.Add("BurlyWood")
                    Combobox1.Items.Add("CadetBlue")
                    Combobox1.Items.Add("Chartreuse")
                    Combobox1.Items.Add("Chocolate")
                    Combobox1.Items.Add("Coral")
                    Combobox1.Items.Add("CornflowerBlue")
                    Combobox1.Items.Add("Cornsilk")
                    Combobox1.Items.Add("Crimson")
                    Combobox1.Items.Add("Cyan")
                    Combobox1.Items.Add("DarkBlue")
                    Combobox1.Items.Add("DarkCyan")
                    Combobox1.Items.Add("DarkGoldenrod")
                    Combobox1.Items.Add("DarkGray")
                    Combobox1.Items.Add("DarkGreen")
                    Combobox1.Items.Add("DarkKhaki")
                    Combobox1.Items.Add("DarkMagenta")
                    Combobox1.Items.Add("DarkOliveGreen")
                    Combobox1.Items.Add("DarkOrange")
                    Combobox1.Items.Add("DarkOrchid")
                    Combobox1.Items.Add("DarkRed")
                    Combobox1.Items.Add("DarkSalmon")
                    Combobox1.Items.Add("DarkSeaGreen")
                    Combobox1.Items.Add("DarkSlateBlue")
                    Combobox1.Items.Add("DarkSlateGray")
                    Combobox1.Items.Add("DarkTurquoise")
                    Combobox1.Items.Add("DarkViolet")
                    Combobox1.Items.Add("DeepPink")
                    Combobox1.Items.Add("DeepSkyBlue")
                    Combobox1.Items.Add("DimGray")
                    Combobox1.Items.Add("DodgerBlue")
                    Combobox1.Items.Add("Firebrick")
                    Combobox1.Items.Add("FloralWhite")
                    Combobox1.Items.Add("ForestGreen")
                    Combobox1.Items.Add("Fuchsia")
                    Combobox1.Items.Add("Gainsboro")
                    Combobox1.Items.Add("GhostWhite")
                    Combobox1.Items.Add("Gold")
                    Combobox1.Items.Add("Goldenrod")
                    Combobox1.Items.Add("Gray")
                    Combobox1.Items.Add("Green")
                    Combobox1.Items.Add("GreenYellow")
                    Combobox1.Items.Add("Honeydew")
                    Combobox1.Items.Add("HotPink")
                    Combobox1.Items.Add("IndianRed")
                    Combobox1.Items.Add("Indigo")
                    Combobox1.Items.Add("Ivory")
                    Combobox1.Items.Add("Khaki")
                    Combobox1.Items.Add("Lavender")
                    Combobox1.Items.Add("LavenderBlush")
                    Combobox1.Items.Add("LawnGreen")
                    Combobox1.Items.Add("LemonChiffon")
                    Combobox1.Items.Add("LightBlue")
                    Combobox1.Items.Add("LightCoral")
                    Combobox1.Items.Add("LightCyan")
                    Combobox1.Items.Add("LightGoldenrodYellow")
                    Combobox1.Items.Add("LightGray")
                    Combobox1.Items.Add("LightGreen")
                    Combobox1.Items.Add("LightPink")
                    Combobox1.Items.Add("LightSalmon")
                    Combobox1.Items.Add("LightSeaGreen")
                    Combobox1.Items.Add("LightSkyBlue")
                    Combobox1.Items.Add("LightSlateGray")
                    Combobox1.Items.Add("LightSteelBlue")
                    Combobox1.Items.Add("LightYellow")
                    Combobox1.Items.Add("Lime")
                    Combobox1.Items.Add("LimeGreen")
                    Combobox1.Items.Add("Linen")
                    Combobox1.Items.Add("Magenta")
                    Combobox1.Items.Add("Maroon")
                    Combobox1.Items.Add("MediumAquamarine")
                    Combobox1.Items.Add("MediumBlue")
                    Combobox1.Items.Add("MediumOrchid")
                    Combobox1.Items.Add("MediumPurple")
                    Combobox1.Items.Add("MediumSeaGreen")
                    Combobox1.Items.Add("MediumSlateBlue")
                    Combobox1.Items.Add("MediumSpringGreen")
                    Combobox1.Items.Add("MediumTurquoise")
                    Combobox1.Items.Add("MediumVioletRed")
                    Combobox1.Items.Add("MidnightBlue")
                    Combobox1.Items.Add("MintCream")
                    Combobox1.Items.Add("MistyRose")
                    Combobox1.Items.Add("Moccasin")
                    Combobox1.Items.Add("NavajoWhite")
                    Combobox1.Items.Add("Navy")
                    Combobox1.Items.Add("OldLace")
                    Combobox1.Items.Add("Olive")
                    Combobox1.Items.Add("OliveDrab")
                    Combobox1.Items.Add("Orange")
                    Combobox1.Items.Add("OrangeRed")
                    Combobox1.Items.Add("Orchid")
                    Combobox1.Items.Add("PaleGoldenrod")
                    Combobox1.Items.Add("PaleGreen")
                    Combobox1.Items.Add("PaleTurquoise")
                    Combobox1.Items.Add("PaleVioletRed")
                    Combobox1.Items.Add("PapayaWhip")
                    Combobox1.Items.Add("PeachPuff")
                    Combobox1.Items.Add("Peru")
                    Combobox1.Items.Add("Pink")
                    Combobox1.Items.Add("Plum")
                    Combobox1.Items.Add("PowderBlue")
                    Combobox1.Items.Add("Purple")
                    Combobox1.Items.Add("Red")
                    Combobox1.Items.Add("RosyBrown")
                    Combobox1.Items.Add("RoyalBlue")
                    Combobox1.Items.Add("SaddleBrown")
                    Combobox1.Items.Add("Salmon")
                    Combobox1.Items.Add("SandyBrown")
                    Combobox1.Items.Add("SeaGreen")
                    Combobox1.Items.Add("SeaShell")
                    Combobox1.Items.Add("Sienna")
                    Combobox1.Items.Add("Silver")
                    Combobox1.Items.Add("SkyBlue")
                    Combobox1.Items.Add("SlateBlue")
                    Combobox1.Items.Add("SlateGray")
                    Combobox1.Items.Add("Snow")
                    Combobox1.Items.Add("SpringGreen")
                    Combobox1.Items.Add("SteelBlue")
                    Combobox1.Items.Add("Tan")
                    Combobox1.Items.Add("Teal")
                    Combobox1.Items.Add("Thistle")
                    Combobox1.Items.Add("Tomato")
                    Combobox1.Items.Add("Transparent")
                    Combobox1.Items.Add("Turquoise")
                    Combobox1.Items.Add("Violet")
                    Combobox1.Items.Add("Wheat")
                    Combobox1.Items.Add("White")
                    Combobox1.Items.Add("WhiteSmoke")
                    Combobox1.Items.Add("Yellow")
                    Combobox1.Items.Add("YellowGreen")
                ' Link target keywords stored as plain strings; no colour handling applies to this
                ' or the later lists, because only "Color" mode calls setColor.
                Case "TargetLink"
                    Combobox1.Items.Add("_self")
                    Combobox1.Items.Add("_top")
                    Combobox1.Items.Add("_blank")
                    Combobox1.Items.Add("_parent")
                Case "Encoding"
                    Combobox1.Items.Add("ASCII")
                    Combobox1.Items.Add("NoEncoding")
                    Combobox1.Items.Add("Unicode")
                    Combobox1.Items.Add("UTF32")
                    Combobox1.Items.Add("UTF7")
                    Combobox1.Items.Add("UTF8")
                    Combobox1.Items.Add("Default")
                ' Some scheme entries contain spaces; they stay plain text items since this mode
                ' never reaches setColor.
                Case "SchemaColor"
                    Combobox1.Items.Add("Orange")
                    Combobox1.Items.Add("White")
                    Combobox1.Items.Add("Black")
                    Combobox1.Items.Add("Dark Blue")
                    Combobox1.Items.Add("Light Blue")
                    Combobox1.Items.Add("Gray")
                    Combobox1.Items.Add("Gradient Black")
                    Combobox1.Items.Add("Gradient Gray")
                    Combobox1.Items.Add("Gradient Blue")
                    Combobox1.Items.Add("Gradient Red")
            End Select

            ' The keyword is stored before setwidht runs because setwidht reads _TypInput to
            ' choose the colour or plain layout.
            _TypInput = value
            setwidht()
        End Set
    End Property
    Public Property SelectedValue As String
        Get
            ' An empty selection reads as an empty string rather than Nothing, so callers can
            ' compare the result without a null check.
            If Combobox1.SelectedValue Is Nothing = True Then
                _SelectedValue = ""
            Else
                _SelectedValue = Combobox1.SelectedValue.ToString
            End If

            Return _SelectedValue
        End Get
        Set(ByVal value As String)
            ' Assigning the combo's SelectedValue raises SelectionChanged when the selection
            ' actually moves, and that handler already calls setColor in colour mode; the explicit
            ' call below also covers a value that leaves the selection unchanged, and running
            ' setColor twice gives the same result.
            _SelectedValue = value
            Combobox1.SelectedValue = value
            If _TypInput = "Color" Then
                Call setColor()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Applies the selected colour in two places, as a 5-unit border on the combo and as the
    ''' background of the brdcolor swatch, then shows the swatch. With nothing selected,
    ''' SelectedValue is Nothing and ToString throws, so the Catch hides the swatch; the same
    ''' happens if the name cannot be converted.
    ''' </summary>
    Function setColor()
        Try


            ' An empty name hides the swatch here, but the lines below still run, so the swatch
            ' ends hidden or visible depending on whether the conversion below throws.
            If Combobox1.SelectedValue.ToString = "" Then
                brdcolor.Visibility = Visibility.Hidden
            End If
            Combobox1.BorderBrush = New SolidColorBrush(ColorName.GetColorFromString(Combobox1.SelectedValue.ToString))
            Combobox1.BorderThickness = New Thickness(5)
            brdcolor.Background = New SolidColorBrush(ColorName.GetColorFromString(Combobox1.SelectedValue.ToString))
            brdcolor.Visibility = Visibility.Visible

        Catch
            ' A failure leaves the border brush and thickness from the last successful colour in
            ' place; only the swatch is hidden.
            brdcolor.Visibility = Visibility.Hidden
        End Try

    End Function

    ''' <summary>
    ''' Grey text shown while nothing is selected.
    ''' </summary>
    Public Property Watermark As String
        Get
            Return TxtWatermark.Text
        End Get
        Set(ByVal value As String)
            TxtWatermark.Text = value
        End Set
    End Property

    ''' <summary>
    ''' WithEvents lets the CollectionChanged handler below listen to this collection. The instance
    ''' is created once and the read-only property only hands it out, so markup adds to it rather
    ''' than replacing it.
    ''' </summary>
    Private WithEvents _SelectionList As New System.Collections.ObjectModel.ObservableCollection(Of PropertyList)
    ''' <summary>
    ''' Entries given in markup; each Value is added to the combo as it arrives, after any list
    ''' TypeInput added.
    ''' </summary>
    Public ReadOnly Property SelectionList As System.Collections.ObjectModel.ObservableCollection(Of PropertyList)
        Get
            Return _SelectionList
        End Get
    End Property

    Private Sub _SelectionList_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _SelectionList.CollectionChanged
        ' Only e.NewItems is read: each added entry's Value goes to the end of the combo list,
        ' after whatever TypeInput had already filled in at that moment.
        For Each Item As PropertyList In e.NewItems
            Combobox1.Items.Add(Item.Value)
        Next
    End Sub

    ''' <summary>
    ''' Runs setwidht once the control has loaded, so a control whose TypeInput was never assigned
    ''' still gets the 120-wide layout instead of the 140 from the constructor.
    ''' </summary>
    Private Sub DropDownPre_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Call setwidht()
    End Sub
    ''' <summary>
    ''' Widths are fixed per mode. In colour mode the combo (110) and swatch (35) take 145 of the
    ''' 160 available; otherwise the swatch gets 0 and the combo 110 of 120. Me.Width is given as a
    ''' string, which Visual Basic converts to a Double.
    ''' </summary>
    Sub setwidht()
        If _TypInput = "Color" Then
            stpCombo.Width = 160
            Me.Width = "160"
            Combobox1.Width = 110
            brdcolor.Width = 35
        Else
            stpCombo.Width = 120

            Me.Width = "120"
            Combobox1.Width = 110
            brdcolor.Width = 0
        End If

    End Sub

    ''' <summary>
    ''' The watermark shows only while no item is selected, so clearing the selection brings it
    ''' back. In colour mode every change also refreshes the swatch, and a cleared selection makes
    ''' setColor's Catch hide it.
    ''' </summary>
    Private Sub Combobox1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Combobox1.SelectionChanged
        If Combobox1.SelectedItem Is Nothing Then
            TxtWatermark.Visibility = Visibility.Visible
        Else
            TxtWatermark.Visibility = Visibility.Hidden
        End If
        If _TypInput = "Color" Then
            Call setColor()
        End If

    End Sub
End Class

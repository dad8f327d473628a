Imports System.Windows.Input
Imports System.Windows.Data

''' <summary>
''' The user's favourites as tiles in the middle of the main window. A click (or Open in the
''' tile's menu) raises NavigateClick; Reference opens the address in the outside browser; the
''' tiles come in three sizes and the Zoom slider scales them. The texts of the slider and the
''' menu are the properties the main window sets.
''' </summary>
Partial Public Class ScrNewTile

    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)

    Public Enum TileSizes
        Small = 1
        [Default] = 2
        Large = 3
    End Enum

    Private ReadOnly MnuTile As New ContextMenu
    Private ReadOnly MnuOpen As New MenuItem
    Private ReadOnly MnuReference As New MenuItem
    Private ReadOnly MnuSmall As New MenuItem
    Private ReadOnly MnuDefault As New MenuItem
    Private ReadOnly MnuLarge As New MenuItem

    Public Sub New()
        InitializeComponent()
        AddHandler MnuOpen.Click, Sub() OpenTile(MenuTile)
        AddHandler MnuReference.Click, Sub() CommonLib.CommonFunctions.NavigateTo(MenuTile("Url").ToString)
        AddHandler MnuSmall.Click, Sub() TileSize = TileSizes.Small
        AddHandler MnuDefault.Click, Sub() TileSize = TileSizes.Default
        AddHandler MnuLarge.Click, Sub() TileSize = TileSizes.Large
        MnuTile.Items.Add(MnuOpen)
        MnuTile.Items.Add(MnuReference)
        MnuTile.Items.Add(New Separator)
        MnuTile.Items.Add(MnuSmall)
        MnuTile.Items.Add(MnuDefault)
        MnuTile.Items.Add(MnuLarge)
        TxtZoom.SetBinding(TextBlock.TextProperty, New Binding("ZoomWidth") With {.Source = Me})
        MnuOpen.SetBinding(MenuItem.HeaderProperty, New Binding("OpenInTile") With {.Source = Me})
        MnuReference.SetBinding(MenuItem.HeaderProperty, New Binding("ReferenceTile") With {.Source = Me})
        MnuSmall.SetBinding(MenuItem.HeaderProperty, New Binding("SmallTile") With {.Source = Me})
        MnuDefault.SetBinding(MenuItem.HeaderProperty, New Binding("DefaultTile") With {.Source = Me})
        MnuLarge.SetBinding(MenuItem.HeaderProperty, New Binding("LargeTile") With {.Source = Me})
        TileSize = TileSizes.Default
    End Sub

#Region "Texts"
    ' Dependency properties, so the main window may give them a text or a binding.
    Public Shared ReadOnly ZoomWidthProperty As DependencyProperty = DependencyProperty.Register("ZoomWidth", GetType(String), GetType(ScrNewTile))
    Public Shared ReadOnly OpenInTileProperty As DependencyProperty = DependencyProperty.Register("OpenInTile", GetType(String), GetType(ScrNewTile))
    Public Shared ReadOnly ReferenceTileProperty As DependencyProperty = DependencyProperty.Register("ReferenceTile", GetType(String), GetType(ScrNewTile))
    Public Shared ReadOnly SmallTileProperty As DependencyProperty = DependencyProperty.Register("SmallTile", GetType(String), GetType(ScrNewTile))
    Public Shared ReadOnly DefaultTileProperty As DependencyProperty = DependencyProperty.Register("DefaultTile", GetType(String), GetType(ScrNewTile))
    Public Shared ReadOnly LargeTileProperty As DependencyProperty = DependencyProperty.Register("LargeTile", GetType(String), GetType(ScrNewTile))

    Public Property ZoomWidth As String
        Get
            Return CStr(GetValue(ZoomWidthProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ZoomWidthProperty, value)
        End Set
    End Property
    Public Property OpenInTile As String
        Get
            Return CStr(GetValue(OpenInTileProperty))
        End Get
        Set(ByVal value As String)
            SetValue(OpenInTileProperty, value)
        End Set
    End Property
    Public Property ReferenceTile As String
        Get
            Return CStr(GetValue(ReferenceTileProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ReferenceTileProperty, value)
        End Set
    End Property
    Public Property SmallTile As String
        Get
            Return CStr(GetValue(SmallTileProperty))
        End Get
        Set(ByVal value As String)
            SetValue(SmallTileProperty, value)
        End Set
    End Property
    Public Property DefaultTile As String
        Get
            Return CStr(GetValue(DefaultTileProperty))
        End Get
        Set(ByVal value As String)
            SetValue(DefaultTileProperty, value)
        End Set
    End Property
    Public Property LargeTile As String
        Get
            Return CStr(GetValue(LargeTileProperty))
        End Get
        Set(ByVal value As String)
            SetValue(LargeTileProperty, value)
        End Set
    End Property
#End Region

    Private _TileSize As TileSizes
    ''' <summary>The size of every tile; the menu of a tile and the main window's tile menu set it.</summary>
    Public Property TileSize As TileSizes
        Get
            Return _TileSize
        End Get
        Set(ByVal value As TileSizes)
            _TileSize = value
            Dim TileStyle As New Style(GetType(ContentPresenter))
            Select Case value
                Case TileSizes.Small
                    TileStyle.Setters.Add(New Setter(WidthProperty, 100.0))
                    TileStyle.Setters.Add(New Setter(HeightProperty, 60.0))
                Case TileSizes.Large
                    TileStyle.Setters.Add(New Setter(WidthProperty, 220.0))
                    TileStyle.Setters.Add(New Setter(HeightProperty, 130.0))
                Case Else
                    TileStyle.Setters.Add(New Setter(WidthProperty, 150.0))
                    TileStyle.Setters.Add(New Setter(HeightProperty, 90.0))
            End Select
            TileStyle.Setters.Add(New Setter(ContextMenuProperty, MnuTile))
            LstTiles.ItemContainerStyle = TileStyle
            MnuSmall.IsChecked = value = TileSizes.Small
            MnuDefault.IsChecked = value = TileSizes.Default
            MnuLarge.IsChecked = value = TileSizes.Large
        End Set
    End Property

    ''' <summary>Reads the favourites again; hidden ones get no tile.</summary>
    Public Sub load()
        Dim Favorites As New Crm.ClsFavorites
        Dim Dvw As DataView = Favorites.GetListFavorites()
        Dvw.RowFilter = "IsNull(Hidden, False) = False"
        Dvw.Sort = "Sequence"
        LstTiles.DataContext = Dvw
    End Sub

    ''' <summary>
    ''' The tiles are in the main window from the start, before a database may be open: then they
    ''' stay empty until load is called.
    ''' </summary>
    Private Sub ScrNewTile_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Try
            load()
        Catch
        End Try
    End Sub

    ''' <summary>The favourite of the tile whose menu is open.</summary>
    Private ReadOnly Property MenuTile As DataRowView
        Get
            Return CType(CType(MnuTile.PlacementTarget, FrameworkElement).DataContext, DataRowView)
        End Get
    End Property

    Private Sub OpenTile(ByVal Tile As DataRowView)
        RaiseEvent NavigateClick(Tile("Url").ToString, Tile("Name").ToString, "", "", False)
    End Sub

    Private Sub Tile_Click(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        OpenTile(CType(CType(sender, FrameworkElement).DataContext, DataRowView))
    End Sub

End Class

''' <summary>
''' The maps (Map table: folders shown in a tab) for maintenance; New and Edit open ScrMapDetail.
''' A click on a map's folder opens it in a tab.
''' </summary>
Partial Public Class GridMap

    Public Property Map As Crm.ClsMap

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent so the named controls handed over already exist.
        InitGrid(LstMap, CmbQueries, GrdSelection, BtnNew, BtnSearch)
    End Sub

    Protected Overrides ReadOnly Property NameSelection As String
        Get
            Return "Map Screen"
        End Get
    End Property
    Protected Overrides ReadOnly Property KeyField As String
        Get
            Return "MapID"
        End Get
    End Property
    Protected Overrides ReadOnly Property NameField As String
        Get
            Return "Name"
        End Get
    End Property

    ''' <summary>
    ''' Map is Nothing until here and every other override uses it, so this has to run first.
    ''' </summary>
    Protected Overrides Sub CreateTable()
        Map = New Crm.ClsMap
        Map.ConnectionStringDatabase = ConnectionString
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As DataView
        Return Map.GetListMap(Criteria)
    End Function

    Protected Overrides Function ShowAddNew() As Guid
        Dim d As New ScrMapDetail
        ' DefaultGroup runs before DefaulValues is handed over, so anything it sets there reaches
        ' the dialog.
        DefaultGroup()
        ' The dialog edits this same Map object, which is why Map.MapID can be read once it hides.
        d.Map = Map
        d.DefaulValues = DefaulValues
        ' StatusAddNew comes after both assignments, because it passes Map and DefaulValues on to
        ' the detail control.
        d.StatusAddNew()
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        ' Tag is "OK" only after the control's HideScreenOk; cancel and Escape set "CANCEL", which
        ' gives Guid.Empty.
        If d.Tag = "OK" Then Return Map.MapID
        Return Guid.Empty
    End Function

    Protected Overrides Function ShowUpdate(ByVal ID As Guid) As Boolean
        Dim d As New ScrMapDetail
        ' No DefaulValues are passed for an edit; ScrMapDetail uses them only when adding.
        d.Map = Map
        d.StatusUpdate(ID)
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        Return d.Tag = "OK"
    End Function

    Protected Overrides Function DeleteItem(ByVal ID As Guid) As Boolean
        Map.Fetch(ID)
        If Not Map.Delete() Then
            MsgBox(Map.ErrorMessage)
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Changed()
        ' Only a flag is set here; nothing is reloaded in this method.
        Refresh.Refresh_Map = True
    End Sub

    Protected Overrides Function SearchFields() As CommonLib.ClsFieldsSearchCollection
        Dim Fields As New CommonLib.ClsFieldsSearchCollection
        AddField(Fields, "Name", "Name", CommonLib.ETypeField.String_)
        AddField(Fields, "Map", "Map", CommonLib.ETypeField.String_)
        ' The column is qualified with its table, and the combobox choices come from GroupValues.
        AddField(Fields, "Map.GroupID", "Group", CommonLib.ETypeField.Combobox_, GroupValues)
        AddField(Fields, "UseSpecialMap", "Special map", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "Hidden", "Hidden", CommonLib.ETypeField.Boolean_)
        AddField(Fields, "WidthTab", "Width Multiview", CommonLib.ETypeField.Integer_)
        Return Fields
    End Function

End Class

''' <summary>
''' The groups (categories) the items are filed under (Groups table) for maintenance. A group has
''' only its name, which New and Edit ask for.
''' </summary>
Partial Public Class GridGroups

    Public Property Groups As Crm.ClsGroups

    Public Sub New()
        InitializeComponent()
        ' InitGrid must come after InitializeComponent, because the list, query combo, selection
        ' grid and buttons it receives exist only once the XAML has loaded.
        InitGrid(LstGroups, CmbQueries, GrdSelection, BtnNew, BtnSearch)
    End Sub

    Protected Overrides ReadOnly Property NameSelection As String
        Get
            Return "Groups Screen"
        End Get
    End Property
    Protected Overrides ReadOnly Property KeyField As String
        Get
            Return "GroupID"
        End Get
    End Property
    ''' <summary>
    ''' GroupName is also the only field ShowAddNew and ShowUpdate write, and the first search
    ''' field.
    ''' </summary>
    Protected Overrides ReadOnly Property NameField As String
        Get
            Return "GroupName"
        End Get
    End Property

    ''' <summary>
    ''' Groups stays Nothing until this runs, and GetList, ShowAddNew, ShowUpdate and DeleteItem all
    ''' use it, so CreateTable has to run first; ConnectionString is read at this moment.
    ''' </summary>
    Protected Overrides Sub CreateTable()
        Groups = New Crm.ClsGroups
        Groups.ConnectionStringDatabase = ConnectionString
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As DataView
        Return Groups.GetListGroups(Criteria)
    End Function

    ''' <summary>
    ''' Asks a name; an empty answer (also Cancel) or a name already in use adds nothing.
    ''' </summary>
    Protected Overrides Function ShowAddNew() As Guid
        Dim Name As String = InputBox("Name of the group", "New group", "")
        If Name = "" Then Return Guid.Empty
        If Groups.ExistsGroupName(Name) Then
            MsgBox("This group already exists", MsgBoxStyle.Information)
            Return Guid.Empty
        End If
        ' The same Groups object also serves Fetch in ShowUpdate and DeleteItem and may still hold
        ' that record, so Clear runs before the name is set.
        Groups.Clear()
        Groups.GroupName = Name
        If Not Groups.AddNew() Then
            MsgBox(Groups.ErrorMessage)
            Return Guid.Empty
        End If
        ' Every failing path above returns Guid.Empty; only a successful AddNew reaches this line
        ' and returns GroupID as the object holds it then.
        Return Groups.GroupID
    End Function

    Protected Overrides Function ShowUpdate(ByVal ID As Guid) As Boolean
        ' Fetch comes first so that the prompt opens with the stored name.
        If Not Groups.Fetch(ID) Then Return False
        Dim Name As String = InputBox("Name of the group", "Edit group", Groups.GroupName)
        ' Example: stored "Sales", answer "Sales" returns False without an Update call, just as an
        ' empty answer does.
        If Name = "" Or Name = Groups.GroupName Then Return False
        ' This check comes after the unchanged test, so the group's own current name is never
        ' reported as a duplicate.
        If Groups.ExistsGroupName(Name) Then
            MsgBox("This group already exists", MsgBoxStyle.Information)
            Return False
        End If
        Groups.GroupName = Name
        If Not Groups.Update() Then
            MsgBox(Groups.ErrorMessage)
            Return False
        End If
        Return True
    End Function

    Protected Overrides Function DeleteItem(ByVal ID As Guid) As Boolean
        ' Fetch loads the row that Delete then acts on; a failing Delete shows ErrorMessage and
        ' returns False.
        Groups.Fetch(ID)
        If Not Groups.Delete() Then
            MsgBox(Groups.ErrorMessage)
            Return False
        End If
        Return True
    End Function

    ''' <summary>Every panel shows its items by group.</summary>
    Protected Overrides Sub Changed()
        ' The other grids set a single Refresh flag, but a group change calls AllRefresh.
        Refresh.AllRefresh()
    End Sub

    Protected Overrides Function SearchFields() As CommonLib.ClsFieldsSearchCollection
        Dim Fields As New CommonLib.ClsFieldsSearchCollection
        AddField(Fields, "GroupName", "Name", CommonLib.ETypeField.String_)
        ' DefaultValue can be searched, although New and Edit here set only the name.
        AddField(Fields, "DefaultValue", "Default", CommonLib.ETypeField.Boolean_)
        Return Fields
    End Function

End Class

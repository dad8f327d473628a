''' <summary>
''' The databases the program can open (Connections table of the connections database) for
''' maintenance; New and Edit open ScrConnectionsDetail.
''' </summary>
Partial Public Class GridConnections

    ''' <summary>
    ''' Created by CreateTable; this one object is shared by the list, the detail windows and
    ''' deletes.
    ''' </summary>
    Public Property Connections As Crm.ClsConnections

    Public Sub New(ByVal ConnectionString As String)
        InitializeComponent()
        Me.ConnectionString = ConnectionString
        ' The table object does not exist yet at this point; it is created only when initCtrl
        ' calls CreateTable.
        InitGrid(LstConnections, CmbQueries, GrdSelection, BtnNew, BtnSearch)
    End Sub

    Protected Overrides ReadOnly Property NameSelection As String
        Get
            ' Saved queries of this grid are stored and reopened under this key.
            Return "Connections Screen"
        End Get
    End Property
    Protected Overrides ReadOnly Property KeyField As String
        Get
            Return "ConnectionID"
        End Get
    End Property
    Protected Overrides ReadOnly Property NameField As String
        Get
            ' Name is both the column named in the delete question and the column the list sorts
            ' on.
            Return "Name"
        End Get
    End Property

    Protected Overrides Sub CreateTable()
        Connections = New Crm.ClsConnections(ConnectionString)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As DataView
        Return Connections.GetListConnections(Criteria)
    End Function

    Protected Overrides Function ShowAddNew() As Guid
        Dim d As New ScrConnectionsDetail
        d.Connections = Connections
        d.ConnectionString = ConnectionString
        d.DefaulValues = DefaulValues
        d.StatusAddNew()
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        ' A save leaves the new record in the shared Connections object, so its ConnectionID is
        ' returned for the base grid to select.
        If d.Tag = "OK" Then Return Connections.ConnectionID
        Return Guid.Empty
    End Function

    Protected Overrides Function ShowUpdate(ByVal ID As Guid) As Boolean
        Dim d As New ScrConnectionsDetail
        d.Connections = Connections
        d.ConnectionString = ConnectionString
        ' Only ConnectionString is handed over here; DefaulValues are used for new records only.
        d.StatusUpdate(ID)
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        Return d.Tag = "OK"
    End Function

    Protected Overrides Function DeleteItem(ByVal ID As Guid) As Boolean
        ' Fetch comes first because Delete acts on the record currently loaded in the shared
        ' object.
        Connections.Fetch(ID)
        If Not Connections.Delete() Then
            MsgBox(Connections.ErrorMessage)
            Return False
        End If
        Return True
    End Function

    Protected Overrides Function SearchFields() As CommonLib.ClsFieldsSearchCollection
        Dim Fields As New CommonLib.ClsFieldsSearchCollection
        AddField(Fields, "Name", "Name", CommonLib.ETypeField.String_)
        ' The search field is the column AccesDatabase, shown to the user as Database.
        AddField(Fields, "AccesDatabase", "Database", CommonLib.ETypeField.String_)
        AddField(Fields, "ConnectionString", "Connection string", CommonLib.ETypeField.String_)
        ' DefaultValue is offered as a Boolean field, so the panel searches it as yes or no.
        AddField(Fields, "DefaultValue", "Default", CommonLib.ETypeField.Boolean_)
        Return Fields
    End Function

End Class

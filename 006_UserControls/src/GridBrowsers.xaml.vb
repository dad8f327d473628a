''' <summary>
''' The browsers (Browsers table of the connections database) for maintenance; New and Edit open
''' ScrBrowsersDetail.
''' </summary>
Partial Public Class GridBrowsers

    ''' <summary>
    ''' Created by CreateTable on the grid's ConnectionString. Every list read, detail window and
    ''' delete goes through this one object.
    ''' </summary>
    Public Property Browsers As Crm.ClsBrowsers

    Public Sub New(ByVal ConnectionString As String)
        InitializeComponent()
        Me.ConnectionString = ConnectionString
        ' Hands the controls to the base grid, which wires them and loads the saved queries. The
        ' Browsers object itself is made only later, when initCtrl calls CreateTable.
        InitGrid(LstBrowsers, CmbQueries, GrdSelection, BtnNew, BtnSearch)
    End Sub

    Protected Overrides ReadOnly Property NameSelection As String
        Get
            ' The key under which this grid's saved search queries are stored.
            Return "Browsers Screen"
        End Get
    End Property
    Protected Overrides ReadOnly Property KeyField As String
        Get
            Return "BrowserID"
        End Get
    End Property
    Protected Overrides ReadOnly Property NameField As String
        Get
            Return "BrowserName"
        End Get
    End Property

    Protected Overrides Sub CreateTable()
        Browsers = New Crm.ClsBrowsers(ConnectionString)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As DataView
        Return Browsers.GetListBrowsers(Criteria)
    End Function

    Protected Overrides Function ShowAddNew() As Guid
        Dim d As New ScrBrowsersDetail
        d.Browsers = Browsers
        d.ConnectionString = ConnectionString
        d.DefaulValues = DefaulValues
        d.StatusAddNew()
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        ' After a save, the shared Browsers object holds the new record, so its BrowserID is the
        ' key the base grid selects. A cancel gives Guid.Empty.
        If d.Tag = "OK" Then Return Browsers.BrowserID
        Return Guid.Empty
    End Function

    Protected Overrides Function ShowUpdate(ByVal ID As Guid) As Boolean
        Dim d As New ScrBrowsersDetail
        d.Browsers = Browsers
        d.ConnectionString = ConnectionString
        ' DefaulValues are not passed here, because an existing record is being edited.
        d.StatusUpdate(ID)
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        Return d.Tag = "OK"
    End Function

    Protected Overrides Function DeleteItem(ByVal ID As Guid) As Boolean
        ' Loads the record into the shared object before deleting it. A failure is reported here
        ' and returns False, so the base grid does not reload.
        Browsers.Fetch(ID)
        If Not Browsers.Delete() Then
            MsgBox(Browsers.ErrorMessage)
            Return False
        End If
        Return True
    End Function

    Protected Overrides Function SearchFields() As CommonLib.ClsFieldsSearchCollection
        Dim Fields As New CommonLib.ClsFieldsSearchCollection
        ' Each name is a Browsers column used in the search criteria; the caption is what the
        ' search panel shows.
        AddField(Fields, "BrowserName", "Name", CommonLib.ETypeField.String_)
        AddField(Fields, "Executable", "Executable", CommonLib.ETypeField.String_)
        AddField(Fields, "Download", "Download", CommonLib.ETypeField.String_)
        AddField(Fields, "RegistryKey", "Registry key", CommonLib.ETypeField.String_)
        Return Fields
    End Function

End Class

''' <summary>
''' The logons and passwords kept for websites (PsWds table) for maintenance; New and Edit open
''' ScrPsWdsDetail. The caller limits the list to one user with BindDataFilter and gives new rows
''' that user through DefaulValues.
''' </summary>
Partial Public Class GridPsWds

    Public Property PsWds As Crm.ClsPsWds

    Public Sub New()
        InitializeComponent()
        ' Called after InitializeComponent, so the named controls exist when handed over.
        InitGrid(LstPsWds, CmbQueries, GrdSelection, BtnNew, BtnSearch)
    End Sub

    Protected Overrides ReadOnly Property NameSelection As String
        Get
            Return "PsWds Screen"
        End Get
    End Property
    Protected Overrides ReadOnly Property KeyField As String
        Get
            Return "PsWdID"
        End Get
    End Property
    Protected Overrides ReadOnly Property NameField As String
        Get
            Return "PassWordName"
        End Get
    End Property

    ''' <summary>
    ''' PsWds is Nothing until this runs, and all the other overrides use it.
    ''' </summary>
    Protected Overrides Sub CreateTable()
        PsWds = New Crm.ClsPsWds
        PsWds.ConnectionStringDatabase = ConnectionString
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As DataView
        Return PsWds.GetListPsWds(Criteria)
    End Function

    Protected Overrides Function ShowAddNew() As Guid
        ' Unlike GridMap there is no DefaultGroup call, so DefaulValues reaches the dialog exactly
        ' as the caller set it.
        Dim d As New ScrPsWdsDetail
        d.PsWds = PsWds
        d.DefaulValues = DefaulValues
        ' StatusAddNew has to follow the two assignments, since the dialog passes both on to its
        ' control.
        d.StatusAddNew()
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        ' Only Tag "OK" returns the ID read from the shared PsWds object; anything else returns
        ' Guid.Empty.
        If d.Tag = "OK" Then Return PsWds.PsWdID
        Return Guid.Empty
    End Function

    Protected Overrides Function ShowUpdate(ByVal ID As Guid) As Boolean
        Dim d As New ScrPsWdsDetail
        d.PsWds = PsWds
        d.StatusUpdate(ID)
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        Return d.Tag = "OK"
    End Function

    Protected Overrides Function DeleteItem(ByVal ID As Guid) As Boolean
        ' Fetch loads the row that Delete removes; on failure ErrorMessage is shown and False is
        ' returned.
        PsWds.Fetch(ID)
        If Not PsWds.Delete() Then
            MsgBox(PsWds.ErrorMessage)
            Return False
        End If
        Return True
    End Function

    Protected Overrides Function SearchFields() As CommonLib.ClsFieldsSearchCollection
        Dim Fields As New CommonLib.ClsFieldsSearchCollection
        ' All three search fields are strings; PassWordName is also the NameField.
        AddField(Fields, "PassWordName", "Name", CommonLib.ETypeField.String_)
        AddField(Fields, "LogonID", "Logon", CommonLib.ETypeField.String_)
        AddField(Fields, "Hint", "Hint", CommonLib.ETypeField.String_)
        Return Fields
    End Function

End Class

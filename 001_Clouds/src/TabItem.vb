''' <summary>
''' Ties a WPF tab to the state of what it shows. A new GUID string is put on the tab's Tag, on
''' UniqueIdentifier and on a new Multiview, so one key links the tab, this object and its view.
''' ControlType, which defaults to WebBrowser, decides what close shuts down before it drops the
''' view references.
''' </summary>
Public Class TabItem
    Public OverviewTabs As OverviewTabs
    Public ResizeBys As Object
    Public RssFeedContent As Boolean
    ''' <summary>
    ''' TB already holds the tab created by the _TB field initializer, which runs before this body,
    ''' so setting its Tag here is valid.
    ''' </summary>
    Sub New()
        Dim uIdentifier = System.Guid.NewGuid.ToString
        TB.Tag = uIdentifier
        Me.UniqueIdentifier = uIdentifier
        Me.MultiView = New Multiview
        MultiView.UniqueIdentifier = uIdentifier
    End Sub
    ''' <summary>
    ''' Only the branch matching the current ControlType runs a cleanup, and other types, such as
    ''' the default WebBrowser, only have OverviewTabs and MultiView cleared. An exception from a
    ''' cleanup call is swallowed, and both references are then left set.
    ''' </summary>
    Public Sub close()
        Try
            If Me.ControlType = TypeControl.EditControl Then
                Refresh.AllRefresh()
            End If
            If Me.ControlType = TypeControl.MultipleView Then
                Me.MultiView.CloseMultiview()
            End If
            If Me.ControlType = TypeControl.TabsOverview Then
                Me.OverviewTabs.stoptimer()
            End If
            Me.OverviewTabs = Nothing
            Me.MultiView = Nothing
        Catch

        End Try
    End Sub
    Property SearchPageRedirect As Boolean
    Property MultipleSearchRedirect As Boolean
    Private _UniqueIdentifier As String 'Same identifier as Tab tag
    Public Property UniqueIdentifier() 'Same identifier as Tab tag
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value)
            _UniqueIdentifier = value
        End Set
    End Property


    Private _EditIcon As String
    Public Property EditIcon() As String
        Get
            Return _EditIcon
        End Get
        Set(ByVal value As String)
            _EditIcon = value
        End Set
    End Property
    Private _EditType As EnmEditType
    Public Property EditType() As EnmEditType
        Get
            Return _EditType
        End Get
        Set(ByVal value As EnmEditType)
            _EditType = value
        End Set
    End Property
    Private _typecontrol As TypeControl = TypeControl.WebBrowser
    Public Property ControlType() As TypeControl
        Get
            Return _typecontrol
        End Get
        Set(ByVal value As TypeControl)
            _typecontrol = value
        End Set
    End Property
    Private _FileName As String = "" ' Htm filepath
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property
    Private _Caption As String = ""
    Public Property Caption() As String
        Get
            Return _Caption
        End Get
        Set(ByVal value As String)
            _Caption = value
        End Set
    End Property
    Private _MultiView As Multiview
    Public Property MultiView() As Multiview
        Get
            Return _MultiView
        End Get
        Set(ByVal value As Multiview)
            _MultiView = value
        End Set
    End Property
    ''' <summary>
    ''' Each instance creates its own edit screen up front, whatever its ControlType.
    ''' </summary>
    Private _EditScreen As New CtrEditScreen
    Public Property EditScreen() As CtrEditScreen
        Get
            Return _EditScreen
        End Get
        Set(ByVal value As CtrEditScreen)
            _EditScreen = value
        End Set
    End Property
    Private _TB As New System.Windows.Controls.TabItem

    Public CommingFromRssFeed As Boolean 'Reference to CRM RssFeed Content
    Property TB() As System.Windows.Controls.TabItem

        Get
            Return _TB
        End Get
        Set(ByVal value As System.Windows.Controls.TabItem)
            _TB = value
        End Set
    End Property
    Private _Visible As Boolean 'Registry para
    Public Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            _Visible = value
        End Set
    End Property
End Class

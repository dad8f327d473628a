''' <summary>
''' The WinForms browser that CtrlInternet hosts. Beside the events of WebBrowser it raises
''' NewWindow2 when a page asks for a new window, LoadCompleted when a page is fully loaded and
''' DestroyWindow when a page closes its own window. NewWindow2 comes from the browser's
''' DWebBrowserEvents2 events through a sink connected in CreateSink; its NewWindow3 event gives
''' the address asked for, kept in urlNewWindow. ShowFindDialog opens the browser's Find dialog.
''' </summary>
Public Class WebBrowserEx
    Inherits System.Windows.Forms.WebBrowser

    Private Const WM_PARENTNOTIFY As Integer = &H210
    Private Const WM_DESTROY As Integer = &H2

    Private Cookie As System.Windows.Forms.AxHost.ConnectionPointCookie
    Private Sink As BrowserEventsSink

    ''' <summary>
    ''' A handler that sets e.Cancel stops the window; one that sets e.ppDisp to another browser's
    ''' Application opens the window in that browser.
    ''' </summary>
    Public Event NewWindow2(ByVal sender As Object, ByVal e As WebBrowserNewWindow2EventArgs)
    Public Event LoadCompleted()
    Public Event DestroyWindow()

    ''' <summary>
    ''' The address of the last new window asked for.
    ''' </summary>
    Public Property urlNewWindow As String = ""

    ''' <summary>
    ''' The browser's automation object, which a NewWindow2 handler hands back through e.ppDisp.
    ''' </summary>
    Public ReadOnly Property Application As Object
        Get
            Return Me.ActiveXInstance.Application
        End Get
    End Property

    ''' <summary>
    ''' The browser's own Find dialog for the page shown: command 1 of the command group
    ''' CGID_IWebBrowser, sent to the document.
    ''' </summary>
    Public Sub ShowFindDialog()
        Dim Target As IOleCommandTarget = CType(Me.Document.DomDocument, IOleCommandTarget)
        Dim CommandGroup As New Guid("ED016940-BD5B-11cf-BA4E-00C04FD70816")
        Target.Exec(CommandGroup, 1, 0, IntPtr.Zero, IntPtr.Zero)
    End Sub

    Protected Overrides Sub CreateSink()
        MyBase.CreateSink()
        Sink = New BrowserEventsSink(Me)
        Cookie = New System.Windows.Forms.AxHost.ConnectionPointCookie(Me.ActiveXInstance, Sink, GetType(DWebBrowserEvents2))
    End Sub

    Protected Overrides Sub DetachSink()
        If Cookie IsNot Nothing Then
            Cookie.Disconnect()
            Cookie = Nothing
        End If
        MyBase.DetachSink()
    End Sub

    ''' <summary>
    ''' DocumentCompleted comes once per frame; the page is loaded when the browser is complete.
    ''' </summary>
    Protected Overrides Sub OnDocumentCompleted(ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        MyBase.OnDocumentCompleted(e)
        If Me.ReadyState = System.Windows.Forms.WebBrowserReadyState.Complete Then
            RaiseEvent LoadCompleted()
        End If
    End Sub

    ''' <summary>
    ''' When a page calls window.close the browser destroys its window, and this control, its
    ''' parent, is told so.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_PARENTNOTIFY AndAlso (m.WParam.ToInt64() And &HFFFF) = WM_DESTROY Then
            RaiseEvent DestroyWindow()
        End If
        MyBase.WndProc(m)
    End Sub

    Friend Sub RaiseNewWindow2(ByVal Url As String, ByRef ppDisp As Object, ByRef Cancel As Boolean)
        urlNewWindow = Url
        Dim e As New WebBrowserNewWindow2EventArgs(ppDisp, Cancel)
        RaiseEvent NewWindow2(Me, e)
        ppDisp = e.ppDisp
        Cancel = e.Cancel
    End Sub

    ''' <summary>
    ''' Receives the browser's events; only NewWindow3 is taken.
    ''' </summary>
    Private Class BrowserEventsSink
        Inherits System.Runtime.InteropServices.StandardOleMarshalObject
        Implements DWebBrowserEvents2

        Private Browser As WebBrowserEx

        Public Sub New(ByVal Browser As WebBrowserEx)
            Me.Browser = Browser
        End Sub

        Public Sub NewWindow3(ByRef ppDisp As Object, ByRef Cancel As Boolean, ByVal dwFlags As UInteger, ByVal bstrUrlContext As String, ByVal bstrUrl As String) Implements DWebBrowserEvents2.NewWindow3
            Browser.RaiseNewWindow2(bstrUrl, ppDisp, Cancel)
        End Sub
    End Class

End Class

''' <summary>
''' The browser's event interface, with the one event WebBrowserEx listens to.
''' </summary>
<System.Runtime.InteropServices.ComImport(),
 System.Runtime.InteropServices.Guid("34A715A0-6587-11D0-924A-0020AFC7AC4D"),
 System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch),
 System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)>
Public Interface DWebBrowserEvents2
    <System.Runtime.InteropServices.DispId(273)>
    Sub NewWindow3(<System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)> ByRef ppDisp As Object,
                   <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()> ByRef Cancel As Boolean,
                   <System.Runtime.InteropServices.In()> ByVal dwFlags As UInteger,
                   <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> ByVal bstrUrlContext As String,
                   <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> ByVal bstrUrl As String)
End Interface

''' <summary>
''' The command interface of the browser's document, through which ShowFindDialog opens Find.
''' </summary>
<System.Runtime.InteropServices.ComImport(),
 System.Runtime.InteropServices.Guid("B722BCCB-4E68-101B-A2BC-00AA00404770"),
 System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IOleCommandTarget
    <System.Runtime.InteropServices.PreserveSig()>
    Function QueryStatus(ByRef pguidCmdGroup As Guid, ByVal cCmds As UInteger, ByVal prgCmds As IntPtr, ByVal pCmdText As IntPtr) As Integer
    <System.Runtime.InteropServices.PreserveSig()>
    Function Exec(ByRef pguidCmdGroup As Guid, ByVal nCmdID As UInteger, ByVal nCmdexecopt As UInteger, ByVal pvaIn As IntPtr, ByVal pvaOut As IntPtr) As Integer
End Interface

''' <summary>
''' The arguments of WebBrowserEx.NewWindow2.
''' </summary>
Public Class WebBrowserNewWindow2EventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Public Property ppDisp As Object

    Public Sub New(ByVal ppDisp As Object, ByVal Cancel As Boolean)
        MyBase.New(Cancel)
        Me.ppDisp = ppDisp
    End Sub
End Class

''' <summary>
''' Dialog around CtrlWindowsProgramDetail. Assign WindowsProgram (and DefaulValues for a new
''' record), call StatusAddNew or StatusUpdate, then ShowDialog. Afterwards Tag is "OK" or "CANCEL",
''' and WindowProgramID holds the saved record's key after "OK". The window is hidden, not closed,
''' so these stay readable.
''' </summary>
Partial Public Class ScrWindowsProgramDetail
    Inherits System.Windows.Window

    Public DefaulValues As New Hashtable

    Private _WindowsProgram As Crm.ClsWindowsProgram
    Public Property WindowsProgram() As Crm.ClsWindowsProgram
        Get
            Return _WindowsProgram
        End Get
        Set(ByVal value As Crm.ClsWindowsProgram)
            _WindowsProgram = value
        End Set
    End Property

    ''' <summary>
    ''' WindowsProgram must be assigned first, because it is handed to the control here.
    ''' </summary>
    Public Sub StatusUpdate(ByVal WindowProgramID As Guid)
        WindowsProgramDetail.WindowsProgram = WindowsProgram
        WindowsProgramDetail.ShowForUpdate(WindowProgramID)
    End Sub

    Public Sub StatusAddNew()
        WindowsProgramDetail.WindowsProgram = WindowsProgram
        ' Default values are passed on only when adding a new record.
        WindowsProgramDetail.DefaulValues = DefaulValues
        WindowsProgramDetail.ShowForAddNew()
    End Sub

    Private _WindowProgramID As Guid
    Public Property WindowProgramID() As Guid
        Get
            Return _WindowProgramID
        End Get
        Set(ByVal value As Guid)
            _WindowProgramID = value
        End Set
    End Property

    Private Sub WindowsProgramDetail_HideScreenOk(ByVal WindowProgramID As Guid) Handles WindowsProgramDetail.HideScreenOk
        _WindowProgramID = WindowProgramID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub WindowsProgramDetail_HideScreenCancel() Handles WindowsProgramDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Escape cancels the same way as the control's own cancel.
    ''' </summary>
    Private Sub Window_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If
    End Sub

End Class

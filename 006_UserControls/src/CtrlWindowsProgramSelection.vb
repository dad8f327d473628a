''' <summary>
''' Side panel and list of the Windows programs to pick from (ScrWindowsProgramSelection).
''' </summary>
Public Class CtrlWindowsProgramSelection
    Inherits CtrlSelectionList

    Public Sub New()
        MyBase.New("WindowProgramID", "Name", "Program", True)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsWindowsProgram
        If ConnectionString <> "" Then
            Records.ConnectionStringDatabase = ConnectionString
        End If
        Return Records.GetListWindowsProgram(Criteria)
    End Function

    ''' <summary>
    ''' The key of the selected row, or Guid.Empty when none is selected.
    ''' </summary>
    Public Function GetWindowProgramID() As System.Guid
        If IsItemSelected() Then
            Return CType(SelectedID(), System.Guid)
        End If
        Return System.Guid.Empty
    End Function
End Class

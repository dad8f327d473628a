''' <summary>
''' Dialog with the groups grid, opened from the detail editors' group button so that an
''' administrator can add or change groups. The editors reload their group list afterwards.
''' </summary>
Partial Public Class ScrGroupsGrid2
    Inherits System.Windows.Window

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Loads the groups into the grid, as the groups tab of the main window does.
        GroupsGrid.initCtrl()
    End Sub

    ''' <summary>
    ''' Escape closes the dialog.
    ''' </summary>
    Private Sub Window_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            Me.Close()
        End If
    End Sub

End Class

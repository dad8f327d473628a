Public Class Solo

    ''' <summary>
    ''' The window holds only WindowsFormsHost1, and this constructor puts no control in it.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class

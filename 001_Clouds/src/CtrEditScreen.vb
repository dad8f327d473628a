''' <summary>
''' The page of an EditControl tab; TabItemsCol.SpecificEdit puts the maintenance screen in Content.
''' </summary>
Public Class CtrEditScreen
    Inherits System.Windows.Controls.UserControl
End Class

Partial Public Class Main
    Inherits System.Windows.Window

End Class

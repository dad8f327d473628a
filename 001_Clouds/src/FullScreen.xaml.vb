''' <summary>
''' A borderless, maximised window that shows a tab's content on the whole screen (ContentC);
''' TabItemsCol.FullScreen moves the content in and back.
''' </summary>
Public Class FullScreen

End Class

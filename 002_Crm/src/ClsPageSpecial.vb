''' <summary>
''' The special pages. The program only creates an instance, after the database upgrade; nothing
''' reads or writes through it.
''' </summary>
Public Class ClsPageSpecial
End Class

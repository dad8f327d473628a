''' <summary>
''' The empty panel that CtrlScreenSettingsDetail lays under its options (row 3). It has no
''' content or members of its own.
''' </summary>
Partial Public Class Overzicht

End Class

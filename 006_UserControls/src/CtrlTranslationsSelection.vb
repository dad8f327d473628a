''' <summary>
''' List of the translations to pick from (ScrTranslationsSelection).
''' </summary>
Public Class CtrlTranslationsSelection
    Inherits CtrlSelectionList

    Public Sub New()
        MyBase.New("TranslationsID", "Name", "Translation", False)
    End Sub

    Protected Overrides Function GetList(ByVal Criteria As String) As System.Data.DataView
        Dim Records As New Crm.ClsTranslations
        If ConnectionString <> "" Then
            Records.ConnectionStringDatabase = ConnectionString
        End If
        Return Records.GetListTranslations(Criteria)
    End Function

    ''' <summary>
    ''' The key of the selected row, or Guid.Empty when none is selected.
    ''' </summary>
    Public Function GetTranslationsID() As System.Guid
        If IsItemSelected() Then
            Return CType(SelectedID(), System.Guid)
        End If
        Return System.Guid.Empty
    End Function
End Class

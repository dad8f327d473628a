' Wraps a translation detail control in a window that either edits an existing translation or
' enters a new one. The caller assigns Translations, and DefaulValues for a new record, then calls
' StatusUpdate or StatusAddNew, which pass them on to the inner control and open it in the
' matching mode. The inner control's HideScreenOk and HideScreenCancel events decide the outcome.
' On OK the window stores the returned Guid and sets Tag to "OK"; on cancel it sets Tag to
' "CANCEL". In both cases the window hides, and the caller reads Tag and TranslationsID
' afterwards.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports APTextBox
Partial Public Class ScrTranslationsDetail
    Inherits System.Windows.Window
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Default field values for a new record; only StatusAddNew passes them to the inner control.
    ''' </summary>
    Public DefaulValues As New Hashtable
    Private _ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        setscreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub setscreen()
        ' Uses the inner control's declared size, not its rendered size. For example, a control
        ' 600 by 400 gives a window 615 by 425.
        Width = TranslationsDetail.Width + 15
        Height = TranslationsDetail.Height + 25

    End Sub
    Private _Translations As Crm.ClsTranslations
    Public Property Translations() As Crm.ClsTranslations
        Get
            Return _Translations
        End Get
        Set(ByVal value As Crm.ClsTranslations)
            _Translations = value
        End Set
    End Property

    Private status As Mode
    Private Enum Mode As Integer
        Update = 1
        Addnew = 2
    End Enum

    Sub StatusUpdate(ByVal TranslationsID As Guid)
        ' Translations must already be assigned, because it is copied to the inner control before
        ' the control is shown for the given ID.
        TranslationsDetail.Translations = Translations
        TranslationsDetail.ShowForUpdate(TranslationsID)

    End Sub
    Sub StatusAddNew()
        status = Mode.Addnew
        TranslationsDetail.Translations = Translations
        ' DefaulValues is handed over here, so callers must fill it before calling StatusAddNew.
        TranslationsDetail.DefaulValues = DefaulValues
        TranslationsDetail.ShowForAddNew()

    End Sub
    Private _TranslationsID As Guid = Nothing
    Public Property TranslationsID() As Guid
        Get
            Return _TranslationsID
        End Get
        Set(ByVal value As Guid)
            _TranslationsID = value
        End Set
    End Property
    Private Sub TranslationsDetail_HideScreenOk(ByVal TranslationsID As System.Guid) Handles TranslationsDetail.HideScreenOk
        ' Writes the backing field directly, then marks the outcome in Tag before hiding.
        _TranslationsID = TranslationsID
        Tag = "OK"
        Me.Hide()

    End Sub
    Private Sub TranslationsDetail_HideScreenCancel() Handles TranslationsDetail.HideScreenCancel
        CancelClick()

    End Sub
    Sub CancelClick()
        ' TranslationsID keeps whatever value it had before, so callers should check Tag first.
        Tag = "CANCEL"
        Me.Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' Hidden keeps the button's layout space, whereas Collapsed would not. The inner
            ' button is switched before the value is stored.
            If value = True Then
                Me.TranslationsDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                Me.TranslationsDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Escape cancels in the same way as the inner control's cancel event.
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Escape Then
        End If
    End Sub

End Class

Imports Albatross.Security
Imports Xunit

''' <summary>
''' The trial and registration check of 005 as it stands. Each test starts from a clean set of
''' stored values for the Snippets tool and removes them again.
''' </summary>
Public Class SecurityTests
    Implements IDisposable

    Private ReadOnly Security As New ClsSecurity(ClsSecurity.EnumApplicationType.Snippets, False)

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            DeleteSetting(Security.Application)
        Catch ex As ArgumentException
        End Try
    End Sub

    <Fact>
    Public Sub FreshTrialRunsAndIsCounted()
        Assert.True(Security.HandleRegistration())
        Assert.Equal(1L, Security.Counter)
    End Sub

    <Fact>
    Public Sub TrialPastMaxTimeuseIsRefusedWithoutScreen()
        Security.WriteRegister(Security.Application, Security.Section, Security.Key, (Security.MaxTimeuse + 1).ToString)
        Assert.False(Security.HandleRegistration())
        Assert.Equal(CLng(Security.MaxTimeuse + 1), Security.Counter)
    End Sub

    <Fact>
    Public Sub StoredKeyOfAnotherComputerIsRefused()
        Security.WriteRegister(Security.Application, Security.Section, Security.RegisterKey, "0000000000")
        Assert.True(Security.IsRegistered())
        Assert.False(Security.IsRegistrationOK())
        Assert.False(Security.HandleRegistration())
    End Sub

End Class

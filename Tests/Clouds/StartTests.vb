Imports Xunit

''' <summary>
''' The database on the command line of Clouds.exe, in the two forms the program starts itself
''' with: quoted by scripting.DataBase, bare by startnewsession.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub CommandLineGivesDatabaseAndEncryption()
        Dim Encrypted As Boolean
        Assert.Equal("C:\My Documents\Clouds\", Clouds.Start.StartDatabase("""C:\My Documents\Clouds\\"" /ED", Encrypted))
        Assert.True(Encrypted)
        Assert.Equal("C:\My Documents\Clouds\clouds.alb", Clouds.Start.StartDatabase("C:\My Documents\Clouds\clouds.alb", Encrypted))
        Assert.False(Encrypted)
        Assert.Equal("", Clouds.Start.StartDatabase("", Encrypted))
    End Sub

End Class

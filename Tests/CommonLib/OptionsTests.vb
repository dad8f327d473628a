Imports Xunit

''' <summary>
''' The setting that options keeps per user on this computer rather than in the open database.
''' </summary>
Public Class OptionsTests

    <Fact>
    Public Sub ConnectionsDatabaseChosenInSettingsIsKeptForTheNextStart()
        Try
            options.ConnectionDatabase = "D:\Data\my connections.alb"
            Assert.Equal("D:\Data\my connections.alb", GetSetting("Clouds", "Settings", "ConnectionDatabase"))
            Assert.Equal("D:\Data\my connections.alb", options.ConnectionDatabase)
        Finally
            DeleteSetting("Clouds", "Settings", "ConnectionDatabase")
        End Try
        Assert.Equal(options.MapDocuments & "connections.alb", options.ConnectionDatabase)
    End Sub

End Class

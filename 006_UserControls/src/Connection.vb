''' <summary>
''' The connections of the local connections database, as the grids' export to another database
''' and the news panel use them.
''' </summary>
Public Class Connection

    ''' <summary>
    ''' Lets the user pick a connection and returns its connection string, or "" when the choice
    ''' is cancelled.
    ''' </summary>
    Public Shared Function SelectConnection() As String
        Dim Scr As New ScrConnectionsSelection(Crm.ClsGlobal.ConnectionDatabase)
        Scr.setEditInvisible()
        Scr.LoadAlfabet()
        Scr.Owner = Application.Current.MainWindow
        Scr.ShowDialog()
        If Not Scr.ReturnOk Then Return ""

        Dim Conn As New Crm.ClsConnections(Crm.ClsGlobal.ConnectionDatabase)
        If Not Conn.Fetch(Scr.ConnectionID) Then Return ""
        If Conn.AccesDatabase <> "" Then Return Crm.ClsGlobal.ToConnectionstring(Conn.AccesDatabase)
        If Conn.ConnectionString <> "" Then Return Crm.ClsGlobal.ToConnectionstring(Conn.ConnectionString)
        Return Crm.ClsGlobal.ToConnectionstring(New CommonLib.CryptoCore().DecryptString(Conn.Encryption))
    End Function

    ''' <summary>The news panel is loading its feeds now, so the pending refresh of the feeds is done.</summary>
    Public Shared Sub RssRefreshNoNeeded()
        Refresh.Refresh_RssFeed = False
    End Sub

End Class

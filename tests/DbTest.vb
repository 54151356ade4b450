Imports System.Data.SQLite
Imports System.IO

''' <summary>
''' The application database, the user folder and the user database.
''' </summary>
Public Class DbTest
    Public Sub New()
        ' With this flag off, ChiudiConnServer moves no file, so every test starts without the
        ' copy-back that ChiudiConnessioneServer switches on.
        ZenvozoIO.bDatiServer = False
        ZenvozoIO.ImpostaDB()
    End Sub

    Private Function Esegui(ByVal cnn As SQLiteConnection, ByVal sql As String) As Object
        ' SQLite returns count(*) as a Long, hence the 4L and 1L that the tests compare with.
        Return New SQLiteCommand(sql, cnn).ExecuteScalar
    End Function

    Private Function PrimaRiga(ByVal percorso As String) As String
        ' Backslashes are turned into forward slashes before reading, so a path built with "\"
        ' still opens where the separator is "/".
        Return File.ReadAllLines(percorso.Replace("\", "/"))(0)
    End Function

    <Fact>
    Public Sub ImpostaDatabase()
        Assert.Equal(ConnectionState.Open, ZenvozoIO.conn.State)
        Assert.Equal(4L, Esegui(ZenvozoIO.conn, "SELECT count(*) FROM prov"))
        Assert.Equal(ConnectionState.Open, ZenvozoIO.connUte.State)
        Assert.EndsWith("Software ZENVOZO", ZenvozoIO.percorsoUte)
        ' The first line of percorsoDb.txt in the user folder names the folder of the user
        ' database; by default that is the user folder itself.
        Assert.Equal(ZenvozoIO.percorsoUte, PrimaRiga(ZenvozoIO.percorsoUte & "\percorsoDb.txt"))
        Assert.Equal(ZenvozoIO.percorsoUte, ZenvozoIO.percorsoDb)
        ' A user folder that has its database keeps it.
        Esegui(ZenvozoIO.connUte, "CREATE TABLE IF NOT EXISTS prova (a)")
        ' A second ImpostaDB must keep the existing user database: the table created just above is
        ' still there afterwards.
        ZenvozoIO.ImpostaDB()
        Assert.Equal(1L, Esegui(ZenvozoIO.connUte, "SELECT count(*) FROM sqlite_master WHERE name = 'prova'"))
    End Sub

    <Fact>
    Public Sub SpostaDatabase()
        Dim nuova As String = Path.Combine(Path.GetTempPath, "condiviso")
        Directory.CreateDirectory(nuova)
        ' Moving the database writes the new folder into percorsoDb.txt, puts zenvozoU.db there
        ' and leaves connUte open on it.
        ZenvozoIO.SpostaDb(nuova & "/zenvozoU.db")
        Try
            Assert.Equal(nuova, ZenvozoIO.percorsoDb)
            Assert.Equal(nuova, PrimaRiga(ZenvozoIO.percorsoUte & "\percorsoDb.txt"))
            Assert.True(File.Exists(Path.Combine(nuova, "zenvozoU.db")))
            Assert.Equal(ConnectionState.Open, ZenvozoIO.connUte.State)
            ' The next start reads the shared folder from percorsoDb.txt.
            ZenvozoIO.ImpostaDB()
            Assert.Equal(nuova, ZenvozoIO.percorsoDb)
        Finally
            ' Moved back in Finally, so the other tests find the user database in the user folder
            ' even when an assertion fails.
            ZenvozoIO.SpostaDb(ZenvozoIO.percorsoUte & "\zenvozoU.db")
        End Try
        Assert.Equal(ZenvozoIO.percorsoUte, ZenvozoIO.percorsoDb)
    End Sub

    <Fact>
    Public Sub ChiudiConnessioneServer()
        Dim locale As String = Path.Combine(Path.GetTempPath, "zenvozoU.db")
        Dim condiviso As String = (ZenvozoIO.percorsoDb & "\zenvozoU.db").Replace("\", "/")
        Dim segno As String = (ZenvozoIO.percorsoDb & "\zenvozoU.temp").Replace("\", "/")
        ' The local copy sits in the temp folder, and the empty .temp file beside the shared
        ' database is the marker that the copy-back removes.
        File.WriteAllText(locale, "copia locale")
        File.WriteAllText(segno, "")
        ' Off: nothing moves.
        ZenvozoIO.ChiudiConnServer()
        Assert.NotEqual("copia locale", File.ReadAllText(condiviso))
        Assert.True(File.Exists(segno))
        ' On: the local copy goes back over the shared one and the marker goes.
        ZenvozoIO.bDatiServer = True
        Try
            ZenvozoIO.ChiudiConnServer()
            Assert.Equal("copia locale", File.ReadAllText(condiviso))
            Assert.False(File.Exists(segno))
        Finally
            ' The flag is reset and the files are deleted even on failure, so the server mode set
            ' above does not carry over to other tests.
            ZenvozoIO.bDatiServer = False
            File.Delete(condiviso)
            File.Delete(locale)
        End Try
    End Sub
End Class

Imports System.Data.SQLite
Imports System.IO

''' <summary>
''' Makes the keyed files of DATI from their SQL text, with ZenvozoIO.psswd as the key:
''' zenvozo.db from zenvozo.sql, then datiOrari.mdb from datiOrari.sql with zenvozo.db attached
''' as z. The only argument is the DATI folder.
''' </summary>
Module CreaDati
    Sub Main(ByVal args() As String)
        Dim db As String = Path.Combine(args(0), "zenvozo.db")
        Esegui(db, Path.Combine(args(0), "zenvozo.sql"), Nothing)
        Esegui(Path.Combine(args(0), "datiOrari.mdb"), Path.Combine(args(0), "datiOrari.sql"), db)
    End Sub

    Private Sub Esegui(ByVal fileDb As String, ByVal fileSql As String, ByVal allegato As String)
        If File.Exists(fileDb) Then File.Delete(fileDb)
        Dim builder As New SQLiteConnectionStringBuilder
        builder.DataSource = fileDb
        builder.Password = ZenvozoIO.psswd
        Using conn As New SQLiteConnection(builder.ConnectionString)
            conn.Open()
            If allegato IsNot Nothing Then
                Dim att As New SQLiteCommand("ATTACH DATABASE @file AS z KEY @key", conn)
                att.Parameters.AddWithValue("@file", allegato)
                att.Parameters.AddWithValue("@key", ZenvozoIO.psswd)
                att.ExecuteNonQuery()
            End If
            Dim cmd As New SQLiteCommand(File.ReadAllText(fileSql), conn)
            cmd.ExecuteNonQuery()
        End Using
        Console.WriteLine(fileDb)
    End Sub
End Module

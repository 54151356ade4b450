' Reads and writes the program's SQLite databases, and imports from Access files through OleDb.
' ImpostaDB must run first. It sets the application folder, the user folder and the shared folder
' named in percorsoDb.txt, opens conn on the application database, then calls ApriConnUte to open
' connUte on the user database. ApriConnUte may move that database into the local Temp folder
' while it is in use, and ChiudiConnServer later writes it back. The Salva and Apri routines map
' materials, walls, ground-contact data and windows to and from tables on the connection passed
' in. The CreaTab and Agg routines create or extend tables when a write reports a missing table or
' column.
Imports System.IO
Imports System.Data.SQLite
Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' NotInheritable and with only Shared members, so the paths, connections and flag below form one
''' process-wide state that every caller reads and changes.
''' </summary>
Public NotInheritable Class ZenvozoIO
    'stringa connessione database
    'conn e' rivolto a risorse dell'applicazione (base e template)
    'connUte e' rivolto alle risorse dell'utente

    Public Shared percorsoAppl As String
    ''' <summary>
    ''' Set by ImpostaDB to the user folder under My Documents, or to the folder picked in the
    ''' dialog; percorsoDb.txt is read from and written to this folder by both ImpostaDB and
    ''' SpostaDb.
    ''' </summary>
    Public Shared percorsoUte As String 'percorso database utente
    ''' <summary>
    ''' Holds the first line of percorsoDb.txt after ImpostaDB, and the folder of the chosen file
    ''' after SpostaDb; ApriConnUte and ChiudiConnServer build their file paths by appending
    ''' "\zenvozoU.db" or "\zenvozoU.temp" to it.
    ''' </summary>
    Public Shared percorsoDb As String 'percorso database condiviso


    ''' <summary>
    ''' Application database, opened in ImpostaDB on DATI\zenvozo.db under percorsoAppl. ImpostaDB
    ''' replaces this initial object with a new instance before opening it.
    ''' </summary>
    Public Shared conn As New SQLiteConnection
    ''' <summary>
    ''' ApriConnUte assigns a new SQLiteConnection on every call, so a reference taken earlier still
    ''' points at the previous connection object.
    ''' </summary>
    Public Shared connUte As New SQLiteConnection
    Public Shared connImport As New OleDbConnection

    ''' <summary>
    ''' ApriConnUte resets it to False before each open attempt, so after a reopen on the shared
    ''' file a later ChiudiConnServer copies nothing back.
    ''' </summary>
    Public Shared bDatiServer As Boolean = False 'flag se si stanno usando dati server

    'password database dati e utente
    Public Shared psswd As String = "DB_PASSWORD_PLACEHOLDER"


    ''' <summary>
    ''' Must run before any other member that uses the connections or paths. The steps run in this
    ''' order: application folder, user folder, conn, creation of the user folder, a default
    ''' percorsoDb.txt, reading the shared folder from that file, then ApriConnUte. Each failing
    ''' step shows a numbered message, from "impostaDB 1" to "impostaDB 6", and the routine goes on,
    ''' so a later step may run with a path that was never set.
    ''' </summary>
    Public Shared Sub ImpostaDB()
        Dim fileInput As StreamReader

        Try
            ' DirectoryPath is the folder of the running executable; both DATI\zenvozo.db and the
            ' base DATI\zenvozoU.db are looked up beneath it.
            percorsoAppl = My.Application.Info.DirectoryPath
        Catch eGen As Exception
            MessageBox.Show("impostaDB 1 " + eGen.Message)
        End Try
        Try
            ' The user folder is "Software ZENVOZO" under My Documents. Both percorsoDb.txt and,
            ' by default, the user database live there.
            percorsoUte = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Software ZENVOZO"
        Catch eGen As Exception
            ' The folder dialog is used only when the exception message matches the pattern
            ' "Documenti"; any other failure shows a message and leaves percorsoUte unset.
            If eGen.Message Like "Documenti" Then
                Dim pathWork As New FolderBrowserDialog
                pathWork.Description = "Selezionare la cartella contenente il database utente"
                pathWork.ShowDialog()
                percorsoUte = pathWork.SelectedPath
            Else
                MessageBox.Show("impostaDB 2 " + eGen.Message)
            End If
        End Try
        'percorso applicazione
        percorsoDb = percorsoUte
        'apre DB chiave primaria
        conn = New SQLiteConnection
        ' Only conn carries psswd; the connection strings that ApriConnUte builds for connUte have
        ' no Password part. Version=3 selects the SQLite 3 format.
        conn.ConnectionString = "Data Source=" + percorsoAppl + "\DATI\zenvozo.db;Version=3;" + "Password=" + psswd + ";"
        Try
            ' A failed open is only reported; conn stays closed, and later commands on it fail
            ' where they run.
            conn.Open()
        Catch eGen As Exception
            MessageBox.Show("impostaDB 3 " + eGen.Message)
        End Try

        'crea directory documenti utente se non esiste
        If Not My.Computer.FileSystem.DirectoryExists(percorsoUte) Then
            Try
                ' CreateDirectory also creates any missing parent folders along the path.
                My.Computer.FileSystem.CreateDirectory(percorsoUte)
            Catch eGen As Exception
                MessageBox.Show("impostaDB 4 " + eGen.Message)
            End Try
        End If
        'crea file testo percorso database condiviso
        If Not My.Computer.FileSystem.FileExists(percorsoUte & "\percorsoDb.txt") Then
            Try
                ' The file is written only when missing, so a shared folder chosen earlier through
                ' SpostaDb survives restarts; on first run it points the shared folder at the user
                ' folder itself.
                Dim fileOutput As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(percorsoUte & "\percorsoDb.txt", False)
                fileOutput.WriteLine(percorsoUte)
                fileOutput.Close()
            Catch eGen As Exception
                MessageBox.Show("impostaDB 5 " + eGen.Message)
            End Try
        End If

        'imposta percorso db condiviso
        fileInput = My.Computer.FileSystem.OpenTextFileReader(percorsoUte & "\percorsoDb.txt")
        Try
            ' Only the first line is used, and it replaces the default that percorsoDb took from
            ' percorsoUte above.
            percorsoDb = fileInput.ReadLine
            fileInput.Close()
        Catch eGen As Exception
            MessageBox.Show("impostaDB 6 " + eGen.Message)
        End Try

        ' The user database is opened only after percorsoDb has its final value, because
        ' ApriConnUte reads it.
        ApriConnUte()

    End Sub

    ''' <summary>
    ''' Opens connUte on zenvozoU.db in the shared folder percorsoDb. If that file is missing it is
    ''' first copied from the application DATI folder. If it will not open, the database is moved to
    ''' the local Temp folder and opened there, with bDatiServer set to True so that
    ''' ChiudiConnServer later puts it back.
    ''' </summary>
    Public Shared Sub ApriConnUte()
        'se directory utente non contiene nessun database lo copia da quello base
        If Not My.Computer.FileSystem.FileExists(percorsoDb & "\zenvozoU.db") Then
            ' A missing zenvozoU.db together with an existing zenvozoU.temp is the sign that
            ' another user has moved the database to their own Temp folder. In that case connUte
            ' is closed and left unopened, and no copy from the base database is made, so the
            ' other user's copy is not overwritten when it comes back.
            If My.Computer.FileSystem.FileExists(percorsoDb & "\zenvozoU.temp") Then
                MessageBox.Show("Il database è in uso da altro utente. Impossibile proseguire.", "Database condiviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                If connUte.State = ConnectionState.Open Then
                    connUte.Close()
                End If
                Exit Sub
            Else
                Try
                    ' Seeds the shared folder with the base user database shipped in DATI. If the
                    ' copy fails, the message is shown and the open below still runs on the
                    ' missing path.
                    My.Computer.FileSystem.CopyFile(percorsoAppl & "\DATI\zenvozoU.db", percorsoDb & "\zenvozoU.db")
                Catch eGen As Exception
                    MessageBox.Show("apri conn 1 " + eGen.Message)
                End Try

            End If
        End If
        'apre DB utente
        connUte = New SQLiteConnection
        ' A fresh connection object replaces the one in connUte; the previous object is not closed
        ' here.
        connUte.ConnectionString = "Data Source=" & percorsoDb & "\zenvozoU.db;Version=3;"
        bDatiServer = False
        Try
            ' Any exception from Open sends control into the Temp fallback below; a successful
            ' open here leaves bDatiServer False.
            connUte.Open()
        Catch eGen As Exception
            ' bDatiServer is set as soon as the database has moved to Temp, so that ChiudiConnServer
            ' copies back even if a later step in this block fails, and never deletes the shared
            ' file when the move failed and Temp holds no copy.
            Try
                ' A copy left in Temp by an earlier session is deleted first, because MoveFile
                ' without the overwrite argument throws when the target exists. ChiudiConnServer
                ' copies rather than moves, so such a copy is normally there.
                If My.Computer.FileSystem.FileExists(My.Computer.FileSystem.SpecialDirectories.Temp & "\zenvozoU.db") Then _
                    My.Computer.FileSystem.DeleteFile(My.Computer.FileSystem.SpecialDirectories.Temp & "\zenvozoU.db")
                Try
                    ' zenvozoU.temp is a full copy of the database that stays in the shared
                    ' folder as the in-use marker for other users. If a marker already exists,
                    ' CopyFile throws; the message is shown and the move still goes ahead.
                    My.Computer.FileSystem.CopyFile(percorsoDb & "\zenvozoU.db", percorsoDb & "\zenvozoU.temp")
                Catch eGen5 As Exception
                    MessageBox.Show("apri conn 2 " + eGen5.Message)
                End Try
                ' After the move the shared folder holds only zenvozoU.temp, which is the state
                ' that the check at the top of this method reports to other users.
                My.Computer.FileSystem.MoveFile(percorsoDb & "\zenvozoU.db", My.Computer.FileSystem.SpecialDirectories.Temp & "\zenvozoU.db")
                bDatiServer = True
                Try
                    connUte.ConnectionString = "Data Source=" & My.Computer.FileSystem.SpecialDirectories.Temp & "\zenvozoU.db;Version=3;"
                    ' If this second open fails too, bDatiServer stays True and connUte stays
                    ' closed, so ChiudiConnServer will still write the Temp file back.
                    connUte.Open()
                Catch eGen4 As Exception
                    MessageBox.Show("apri conn 4 " + eGen4.Message)
                End Try
            Catch eGen3 As Exception
                MessageBox.Show("apri conn 3 " + eGen3.Message)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Does anything only when bDatiServer is True, that is when connUte was opened on the Temp
    ''' copy. It writes that copy back over the shared zenvozoU.db and then removes the marker.
    ''' </summary>
    Public Shared Sub ChiudiConnServer()
        'in caso il database ute è per server
        If bDatiServer Then
            Try
                ' The shared file is deleted first, because CopyFile without the overwrite
                ' argument throws when the target exists.
                If My.Computer.FileSystem.FileExists(percorsoDb & "\zenvozoU.db") Then _
                    My.Computer.FileSystem.DeleteFile(percorsoDb & "\zenvozoU.db")
                ' CopyFile, not MoveFile, so the Temp copy stays until the next ApriConnUte
                ' fallback deletes it. The routine does not close connUte itself.
                My.Computer.FileSystem.CopyFile(My.Computer.FileSystem.SpecialDirectories.Temp & "\zenvozoU.db", percorsoDb & "\zenvozoU.db")
                ' The marker goes last, so other users keep seeing the database as in use until
                ' the copy is back. If the copy throws, this step is skipped and the marker stays.
                If My.Computer.FileSystem.FileExists(percorsoDb & "\zenvozoU.temp") Then _
                    My.Computer.FileSystem.DeleteFile(percorsoDb & "\zenvozoU.temp")
            Catch eGen As Exception
                MessageBox.Show("chiudi conn " & eGen.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' sPath is the full path of a database file. Its folder becomes the new shared location, is
    ''' saved in percorsoDb.txt, and is reopened. For example "C:\Dati\zenvozoU.db" gives
    ''' "C:\Dati". An empty sPath throws at the first line. A path with no \ or / leaves lun at 0,
    ''' so percorsoDb becomes empty.
    ''' </summary>
    Public Shared Sub SpostaDb(ByVal sPath As String)
        Dim car As Char = sPath.Chars(sPath.Length - 1)
        Dim lun As Integer
        Dim fileOutput As StreamWriter
        ' Scans backwards so that lun ends at the last separator. For "D:\a\b/c.db" that is the
        ' "/" at index 6, giving "D:\a\b".
        For i As Integer = sPath.Length - 1 To 0 Step -1
            car = sPath.Chars(i)
            If car = "\"c Or car = "/"c Then
                lun = i
                Exit For
            End If
        Next
        percorsoDb = sPath.Substring(0, lun)
        ' The file is overwritten, not appended, so the ReadLine in ImpostaDB picks up the new
        ' folder on the next start.
        fileOutput = My.Computer.FileSystem.OpenTextFileWriter(percorsoUte & "\percorsoDb.txt", False)
        fileOutput.WriteLine(percorsoDb)
        fileOutput.Close()
        ' Reopening takes the usual path. A new folder with no zenvozoU.db receives the base copy,
        ' and a zenvozoU.temp marker there stops the open.
        ApriConnUte()
    End Sub

    ''' <summary>
    ''' Fills an existing ClsMateriale from one materiali row of an Access file reached through
    ''' OleDb. mat.cat must be set beforehand, because it selects the row together with ID. Most
    ''' optional fields are read in their own Try, so a column missing from an older layout leaves
    ''' only that field unchanged.
    ''' </summary>
    Public Shared Sub ApriMaterialeMdb(ByRef mat As ClsMateriale, ByVal ID As Integer, ByRef cnn As OleDbConnection)
        Dim cmd As New OleDbCommand
        Dim rd As OleDbDataReader
        Dim sel As String


        'apertura database principale may = database da modificare


        sel = "SELECT * FROM materiali WHERE cat = '" & mat.cat & "' AND ID = " & ID
        cmd.Connection = cnn
        cmd.CommandText = sel
        Try
            ' A layout without an ID column fails here, and the query is retried on the ind column
            ' with the same number.
            rd = cmd.ExecuteReader
        Catch eGen As Exception
            'trattamento errore strutture vecchie database fatto per gest norme oppure UTE
            sel = "SELECT * FROM materiali WHERE cat = '" & mat.cat & "' AND ind = " & ID
            cmd.CommandText = sel
            rd = cmd.ExecuteReader
        End Try


        ' The result of Read is not checked, so with no matching row the first field access throws
        ' to the caller.
        rd.Read()
        Try
            ' descr is tried first; nome is the fallback column for the description in other
            ' layouts.
            mat.descr = rd("descr").ToString
        Catch eGen As Exception
            mat.descr = rd("nome").ToString
        End Try

        Try
            mat.Spess = CDbl(rd("spess"))
        Catch eGen As Exception

        End Try


        ' rho is read outside any Try, so it is a required column.
        mat.Rho = rd("rho")
        Try
            ' C is multiplied by CalToJ on the way in. SalvaMateriale divides by the same constant
            ' when writing, so a stored value survives a save and a reload unchanged.
            mat.C = rd("C") * CalToJ
        Catch eGen As Exception

        End Try

        Try
            mat.Mu = rd("mu")
        Catch eGen As Exception

        End Try

        ' INA materials take no lambda. Instead Vent is 1 when the row's ID column equals 2 and 0
        ' otherwise; for example a row with ID 7 gives Vent 0.
        If mat.cat = "INA" Then
            Try
                If CInt(rd("ID")) = 2 Then
                    mat.Vent = 1
                Else
                    mat.Vent = 0
                End If
            Catch eGen As Exception

            End Try
        Else
            Try
                mat.Lambda = rd("lambda")
            Catch eGen As Exception

            End Try

        End If

        rd.Close()
    End Sub


    'creazione tabella materiali per Database UTE
    Public Shared Sub CreaTabMateriali(ByRef cnn As SQLiteConnection)
        Dim cmd As SQLiteCommand
        Dim sSql As String

        ' Builds the current materiali layout in one statement. A table created here already has
        ' every column that AggLamdaDmat and SalvaMateriale would otherwise add, except azienda,
        ' which SalvaMateriale adds on its first save with a non-empty azienda.
        sSql = "CREATE TABLE materiali("
        sSql = sSql & "ID int DEFAULT 0,"
        sSql = sSql & "nr int DEFAULT 0,"
        sSql = sSql & "cat varchar(3),"
        sSql = sSql & "descr varchar(255),"
        sSql = sSql & "spess double DEFAULT 0,"
        sSql = sSql & "rho double DEFAULT 0,"
        sSql = sSql & "lambda double DEFAULT 0,"
        sSql = sSql & "c double DEFAULT 0,"
        sSql = sSql & "mu double DEFAULT 0,"
        sSql = sSql & "lambdaD Double DEFAULT 0,"
        sSql = sSql & "tipo Integer DEFAULT 0,"
        sSql = sSql & "Tprog Double DEFAULT 0,"
        sSql = sSql & "fT Double DEFAULT 0,"
        sSql = sSql & "W100 Double DEFAULT 0,"
        sSql = sSql & "URrif Double DEFAULT 0,"
        sSql = sSql & "Wrif Double DEFAULT 0,"
        sSql = sSql & "fw Double DEFAULT 0,"
        sSql = sSql & "URprog Double DEFAULT 0,"
        sSql = sSql & "rigDin Double DEFAULT 0)"

        Try
            ' Every error is swallowed, so calling this on a file that already has the table
            ' changes nothing.
            cmd = New SQLiteCommand(sSql, cnn)
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try


    End Sub


    'aggiunta campi lambdaD fT e Tprog
    Public Shared Sub AggLamdaDmat(ByRef cnn As SQLiteConnection)
        ' Called from SalvaMateriale when an update of the lambda-conversion columns fails. Each
        ' ALTER runs in its own Try, so a column that already exists only makes its own statement
        ' fail and the rest are still added.
        Dim cmd As New SQLiteCommand(cnn)
        Dim bNuovoLambdaD As Boolean = False
        Dim bNuovoW100 As Boolean = False

        cmd.CommandText = "ALTER TABLE materiali ADD lambdaD Double DEFAULT 0"
        Try
            cmd.ExecuteNonQuery()
            ' The flag is raised only when lambdaD is new; in a file that already has the column,
            ' the ALTER throws before this line.
            bNuovoLambdaD = True
        Catch ex As Exception

        End Try
        cmd.CommandText = "ALTER TABLE materiali ADD tipo Integer DEFAULT 0"
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        cmd.CommandText = "ALTER TABLE materiali ADD Tprog Double DEFAULT 0"
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        cmd.CommandText = "ALTER TABLE materiali ADD fT Double DEFAULT 0"
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        cmd.CommandText = "ALTER TABLE materiali ADD W100 Double DEFAULT 0, URrif Double DEFAULT 0, Wrif Double DEFAULT 0, fw Double DEFAULT 0, URprog Double DEFAULT 0"
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        cmd.CommandText = "ALTER TABLE materiali ADD W100 Double DEFAULT 0"
        Try
            cmd.ExecuteNonQuery()
            ' Same rule for the W100 group: the flag marks a freshly added W100 column, and it
            ' drives the reset of that group further down.
            bNuovoW100 = True
        Catch ex As Exception

        End Try
        cmd.CommandText = "ALTER TABLE materiali ADD URrif Double DEFAULT 0"
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        cmd.CommandText = "ALTER TABLE materiali ADD Wrif Double DEFAULT 0"
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        cmd.CommandText = "ALTER TABLE materiali ADD fw Double DEFAULT 0"
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        cmd.CommandText = "ALTER TABLE materiali ADD URprog Double DEFAULT 0"
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' These set the new columns to 0 on every row, so each runs only when its columns have
        ' just been added: values already stored stay.
        If bNuovoLambdaD Then
            cmd.CommandText = "UPDATE materiali SET lambdaD=0, tipo=0, Tprog=0, fT=0"
            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        End If

        If bNuovoW100 Then
            cmd.CommandText = "UPDATE materiali SET W100=0, URrif=0, Wrif=0, fw=0, URprog=0"
            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        End If

    End Sub


    'creazione tabella pareti per Database UTE
    Public Shared Sub CreaTabPareti(ByRef cnn As SQLiteConnection)
        Dim cmd As SQLiteCommand
        Dim sSql As String

        'variabili in struttura clsParete
        sSql = "CREATE TABLE pareti ("
        sSql = sSql & "IDpar INT DEFAULT 0,"
        sSql = sSql & "cat varChar(6),"
        sSql = sSql & "tipoDato TINYINT DEFAULT 0,"
        sSql = sSql & "tipo INT DEFAULT 0,"
        sSql = sSql & "indDB INT DEFAULT 0,"
        sSql = sSql & "indSpess INT DEFAULT 0,"
        sSql = sSql & "descr TEXT,"
        sSql = sSql & "descrDett TEXT,"
        sSql = sSql & "orient INT DEFAULT 0,"
        ' bSupE defaults to 4 here. When SalvaParete adds the column to an older file, it also
        ' sets 4 on the existing rows, so old and new files agree.
        sSql = sSql & "bSupE TINYINT DEFAULT 4,"
        sSql = sSql & "bSupI TINYINT DEFAULT 0,"
        sSql = sSql & "spess DOUBLE DEFAULT 0,"
        sSql = sSql & "massaSup DOUBLE DEFAULT 0,"
        sSql = sSql & "U DOUBLE DEFAULT 0,"
        sSql = sSql & "indPte TINYINT DEFAULT 0,"
        sSql = sSql & "areaTot DOUBLE DEFAULT 0,"
        sSql = sSql & "chiInt DOUBLE DEFAULT 0,"
        sSql = sSql & "chiEst DOUBLE DEFAULT 0,"
        sSql = sSql & "indCol TINYINT DEFAULT 0,"
        sSql = sSql & "alpha DOUBLE DEFAULT 0,"
        sSql = sSql & "eps DOUBLE DEFAULT 0,"
        sSql = sSql & "incl DOUBLE DEFAULT 0,"
        sSql = sSql & "Rw DOUBLE DEFAULT 0,"
        sSql = sSql & "Lnw DOUBLE DEFAULT 0,"
        sSql = sSql & "datoAdd DOUBLE DEFAULT 0,"
        sSql = sSql & "tipoMass TINYINT DEFAULT 0,"
        sSql = sSql & "file varChar(255))"

        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            ' Errors, including an existing table, are shown to the user here, unlike
            ' CreaTabMateriali and CreaTabSdVar, which swallow them.
            MessageBox.Show(eGen.Message)
        End Try

        ' paretiMat is created in the same call, so a file that receives its pareti table here
        ' also gets the layer table that SalvaParMat writes to.
        CreaTabParetiMat(cnn)
    End Sub


    Public Shared Sub CreaTabParetiMat(ByRef cnn As SQLiteConnection)
        Dim cmd As SQLiteCommand
        Dim sSql As String


        'creazione tabella
        sSql = "CREATE TABLE paretiMat("
        sSql = sSql & "IDPar int DEFAULT 0,"
        sSql = sSql & "nr int DEFAULT 0,"
        sSql = sSql & "IDmat int DEFAULT 0,"
        sSql = sSql & "cat varchar(3),"
        sSql = sSql & "descr text DEFAULT '',"
        sSql = sSql & "descrMulti text DEFAULT '',"
        sSql = sSql & "spess double DEFAULT 0,"
        sSql = sSql & "lambda double DEFAULT 0,"
        sSql = sSql & "rho double DEFAULT 0,"
        sSql = sSql & "c double DEFAULT 0,"
        sSql = sSql & "mu double DEFAULT 0,"
        sSql = sSql & "epsInt double DEFAULT 0,"
        sSql = sSql & "epsEst double DEFAULT 0,"
        sSql = sSql & "vent tinyint DEFAULT 0,"
        sSql = sSql & "areaVent double DEFAULT 0,"
        sSql = sSql & "bUte tinyint DEFAULT 0)"


        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            MessageBox.Show(eGen.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Writes one wall: a new pareti row for IDpar, its layers through SalvaParMat and its
    ''' ground-contact data through SalvaControTerra. The INSERT names only base columns. Each newer
    ''' column is written by its own UPDATE; where it has a Catch, that Catch adds the column, sets
    ''' it to a default on all rows and repeats the write for this IDpar. No earlier row with the
    ''' same IDpar is removed, so each UPDATE applies to every row carrying that IDpar.
    ''' </summary>
    Public Shared Sub SalvaParete(ByRef cnn As SQLiteConnection, ByRef pa As ClsParete, ByVal IDpar As Integer)
        Dim cmd As New SQLiteCommand(cnn)

        'tabella pareti
        With pa
            Try
                cmd.CommandText = "INSERT INTO pareti (IDpar,tipoDato,descr,orient,spess,massaSup,U,indPte,areaTot,chiInt,chiEst,indCol,alpha,eps) VALUES (" _
                    & IDpar & "," _
                    & .tipoDato & ",'" _
                    & Apo2(.descr) & "'," _
                    & .Orient & "," _
                    & VirgPunto(.Spess.ToString) & "," _
                    & VirgPunto(.MassaSup.ToString) & "," _
                    & VirgPunto(.U.ToString) & "," _
                    & .IndPte & "," _
                    & VirgPunto(.AreaTot.ToString) & "," _
                    & VirgPunto(.ChiInt.ToString) & "," _
                    & VirgPunto(.ChiEst.ToString) & "," _
                    & .IndCol & "," _
                    & VirgPunto(.Alpha.ToString) & "," _
                    & VirgPunto(.Eps.ToString) & ")"
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                ' Only a missing table leads to the retry; any other INSERT failure is swallowed,
                ' and the UPDATEs below may then find no row to change.
                If eGen.Message Like "*no such table*" Then
                    CreaTabPareti(cnn)
                    cmd.CommandText = "INSERT INTO pareti (IDpar,tipoDato,descr,orient,spess,massaSup,U,indPte,areaTot,chiInt,chiEst,indCol,alpha,eps) VALUES (" _
                        & IDpar & "," _
                        & .tipoDato & ",'" _
                        & Apo2(.descr) & "'," _
                        & .Orient & "," _
                        & VirgPunto(.Spess.ToString) & "," _
                        & VirgPunto(.MassaSup.ToString) & "," _
                        & VirgPunto(.U.ToString) & "," _
                        & .IndPte & "," _
                        & VirgPunto(.AreaTot.ToString) & "," _
                        & VirgPunto(.ChiInt.ToString) & "," _
                        & VirgPunto(.ChiEst.ToString) & "," _
                        & .IndCol & "," _
                        & VirgPunto(.Alpha.ToString) & "," _
                        & VirgPunto(.Eps.ToString) & ")"
                    cmd.ExecuteNonQuery()
                End If
            End Try

            Try
                cmd.CommandText = "UPDATE pareti SET azienda='" _
                   & Apo2(.azienda) & "' WHERE IDpar=" _
                   & IDpar
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                ' The message test relies on SQLite naming the missing column in its error text;
                ' with any other error, azienda is not stored and the routine goes on.
                If eGen.Message Like "*azienda*" Then
                    cmd.CommandText = "ALTER TABLE pareti ADD azienda TEXT DEFAULT ''"
                    cmd.ExecuteNonQuery()
                    ' Existing rows get an explicit empty value as soon as the column appears,
                    ' before this wall's own value is written.
                    cmd.CommandText = "UPDATE pareti SET azienda=''"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE pareti SET azienda='" _
          & Apo2(.azienda) & "' WHERE IDpar=" _
          & IDpar
                    cmd.ExecuteNonQuery()
                End If
            End Try

            'aggiunta nome file (aggiornamento prior..)
            Try
                cmd.CommandText = "UPDATE pareti SET file='" _
                   & Apo2(.file) & "' WHERE IDpar=" _
                   & IDpar
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                ' Unlike the azienda block, any error here is treated as a missing column, and a
                ' failure of the ALTER itself propagates out of SalvaParete.
                cmd.CommandText = "ALTER TABLE pareti ADD file TEXT DEFAULT ''"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE pareti SET file=''"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE pareti SET file='" _
                 & Apo2(.file) & "' WHERE IDpar=" _
                 & IDpar
                cmd.ExecuteNonQuery()
            End Try

            'nuove variabili calcolo inerzia termica
            Try
                cmd.CommandText = "UPDATE pareti SET YieH=" & VirgPunto(.Yie.ToString) & ", YieC=" & VirgPunto(.YieEst.ToString) & " WHERE IDpar=" & IDpar
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                'eccezione per aggiunta campi inerzie
                Try
                    ' YieH takes .Yie and YieC takes .YieEst. Each column is added in its own Try,
                    ' so one that already exists does not stop the other.
                    cmd.CommandText = "ALTER TABLE pareti ADD YieH DOUBLE DEFAULT 0"
                    cmd.ExecuteNonQuery()
                Catch
                End Try
                Try
                    cmd.CommandText = "ALTER TABLE pareti ADD YieC DOUBLE DEFAULT 0"
                    cmd.ExecuteNonQuery()
                Catch
                End Try
                Try
                    ' All rows are reset to 0 and then this wall's values are written; because
                    ' this runs only after the first UPDATE failed, rows saved before the columns
                    ' existed end up at 0.
                    cmd.CommandText = "UPDATE pareti SET YieH=0, YieC=0"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "UPDATE pareti SET YieH=" & VirgPunto(.Yie.ToString) & ", YieC=" & VirgPunto(.YieEst.ToString) & " WHERE IDpar=" & IDpar
                    cmd.ExecuteNonQuery()
                Catch
                End Try
            End Try
            'gestione campo trasm piana
            Try
                cmd.CommandText = "UPDATE pareti SET bIrr=" & .bIrr & " WHERE IDpar=" & IDpar
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                Try
                    ' bIrr is added with default 1 and every existing row is set to 1, so walls
                    ' saved before the column existed read back as 1.
                    cmd.CommandText = "ALTER TABLE pareti ADD bIrr TINYINT DEFAULT 1"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE pareti SET bIrr=1"

                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE pareti SET bIrr=" & .bIrr & " WHERE IDpar=" & IDpar
                    cmd.ExecuteNonQuery()
                Catch
                End Try
            End Try

            'aggiunta campo vano chiuso
            Try
                cmd.CommandText = "UPDATE pareti SET bChius=" & .bChius & " WHERE IDpar=" & IDpar
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                Try
                    ' Older rows receive 0 for bChius, the same value as the column default.
                    cmd.CommandText = "ALTER TABLE pareti ADD bChius TINYINT DEFAULT 0"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE pareti SET bChius=0"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE pareti SET bChius=" & .bChius & " WHERE IDpar=" & IDpar
                    cmd.ExecuteNonQuery()
                Catch
                End Try
            End Try

            'aggiunto campo superfice interna
            Try
                cmd.CommandText = "UPDATE pareti SET bSupE=" & .BsupE & ", bSupI=" & .BsupI & " WHERE IDpar=" & IDpar
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                Try
                    ' Both ALTERs share one Try: if bSupE already exists, the ALTER for bSupI is
                    ' skipped in that pass.
                    cmd.CommandText = "ALTER TABLE pareti ADD bSupE TINYINT DEFAULT 0"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "ALTER TABLE pareti ADD bSupI TINYINT DEFAULT 0"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE pareti SET bSupE=4, bSupI=0"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE pareti SET bSupE=" & .BsupE & ", bSupI=" & .BsupI & " WHERE IDpar=" & IDpar
                    cmd.ExecuteNonQuery()
                Catch
                End Try

            End Try


            'parete tabella
            cmd.CommandText = "UPDATE pareti SET indDB=" _
                & .indDB & ", indSpess=" _
                & .indSpess & ", indCol=" _
                & .IndCol _
          & " WHERE IDpar=" _
          & IDpar
            ' This UPDATE has no Catch, so a failure here leaves SalvaParete before the acoustic
            ' fields, layers and ground-contact data are saved.
            cmd.ExecuteNonQuery()
            ' SalvaPareteAcu relies on the row inserted above, because all of its writes are
            ' UPDATEs filtered on IDpar.
            SalvaPareteAcu(cnn, pa, IDpar)
        End With
        ' Layers are written after the wall row; SalvaParMat first deletes this IDpar's previous
        ' layer rows.
        SalvaParMat(cnn, pa, IDpar)
        ' Ground-contact data is saved for every wall, from pa.condSup.controTerra.
        SalvaControTerra(cnn, pa.condSup.controTerra, IDpar)
    End Sub


    ''' <summary>
    ''' Completes a pareti row already inserted by SalvaParete with the stored cat, the detailed
    ''' description and the acoustic values of par.acu. Which acoustic columns are written depends
    ''' on the original par.cat, not on the code stored in the cat column. Some columns are written
    ''' twice, and the later value replaces the earlier one.
    ''' </summary>
    Public Shared Sub SalvaPareteAcu(ByRef cnn As SQLiteConnection, ByRef par As ClsParete, ByVal IDpar As Integer)
        Dim cmd As SQLiteCommand
        Dim cat As String = par.cat

        ' Parete becomes TPU and Solaio becomes TSU. An empty cat is decided by orientation:
        ' Orient 90 gives TPU, Orient 0 gives TSU. Any other cat is stored unchanged.
        Select Case cat
            Case "Parete"
                cat = "TPU"
            Case "Solaio"
                cat = "TSU"
            Case ""
                If par.Orient > 0 Then
                    cat = "TPU"
                Else
                    cat = "TSU"
                End If

        End Select


        cmd = New SQLiteCommand("", cnn)
        cmd.CommandText = "UPDATE pareti SET cat='" _
            & cat & "' WHERE IDpar=" _
            & IDpar
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            ' The column is added only when the message mentions cat, but the UPDATE is retried in
            ' every case, so a second failure leaves this method with an exception.
            If eGen.Message Like "*cat*" Then
                Try
                    Dim cmd2 = New SQLiteCommand("ALTER TABLE pareti ADD cat VARCHAR(6)", cnn)
                    cmd2.ExecuteNonQuery()
                    cmd2.CommandText = "UPDATE pareti SET cat=''"
                    cmd2.ExecuteNonQuery()
                Catch
                End Try
            End If
            cmd.ExecuteNonQuery()
        End Try

        ' An empty descrDett writes nothing, so the column keeps whatever the insert left there.
        If Not par.descrDett = "" Then
            cmd.CommandText = "UPDATE pareti SET descrDett='" _
                & ZenvozoUtil.Apo2(par.descrDett) & "' WHERE IDpar=" _
                & IDpar
            Try
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                Try
                    Dim cmd2 = New SQLiteCommand("ALTER TABLE pareti ADD descrDett TEXT", cnn)
                    cmd2.ExecuteNonQuery()
                    cmd2.CommandText = "UPDATE pareti SET descrDett=''"
                    cmd2.ExecuteNonQuery()
                    cmd.ExecuteNonQuery()
                Catch
                End Try

            End Try
        End If

        With par.acu

            ' A zero Rw is not written; the column then keeps its default of 0.
            If Not .Rw = 0 Then
                cmd.CommandText = "UPDATE pareti SET Rw = " _
                    & VirgPunto(.Rw.ToString) & " WHERE IDpar=" _
                    & IDpar
                Try
                    cmd.ExecuteNonQuery()
                Catch eGen As Exception
                    Try
                        Dim cmd2 = New SQLiteCommand("ALTER TABLE pareti ADD Rw DOUBLE DEFAULT 0", cnn)
                        cmd2.ExecuteNonQuery()
                        cmd2.CommandText = "UPDATE pareti SET Rw = 0"
                        cmd2.ExecuteNonQuery()

                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                End Try
            End If

            ' Lnw takes .Lnw for every category that does not end in M. For example TPU and AMU
            ' get it, AM does not.
            If Not par.cat Like "*M" Then
                'salva campo Lnw
                cmd.CommandText = "UPDATE pareti SET Lnw=" _
                     & VirgPunto(.Lnw.ToString) _
                     & " WHERE IDpar=" _
                     & IDpar
                Try
                    cmd.ExecuteNonQuery()
                Catch eGen As Exception
                    Try
                        Dim cmd2 = New SQLiteCommand("ALTER TABLE pareti ADD Lnw DOUBLE DEFAULT 0", cnn)
                        cmd2.ExecuteNonQuery()
                        cmd2.CommandText = "UPDATE pareti SET Lnw = 0"
                        cmd2.ExecuteNonQuery()
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                End Try
            End If
            ' Categories ending in MU or MA reuse the Lnw column for .DeltaLw, replacing what the
            ' previous block stored; for AMU the column ends up holding DeltaLw.
            If par.cat Like "*MU" Or par.cat Like "*MA" Then
                'salva campo[0] delta Lw
                cmd.CommandText = "UPDATE pareti SET Lnw=" _
                     & VirgPunto(.DeltaLw.ToString) _
                     & " WHERE IDPar=" _
                     & IDpar
                Try
                    cmd.ExecuteNonQuery()
                Catch eGen As Exception
                    Try
                        Dim cmd2 = New SQLiteCommand("ALTER TABLE pareti ADD Lnw DOUBLE DEFAULT 0", cnn)
                        cmd2.ExecuteNonQuery()
                        cmd2.CommandText = "UPDATE pareti SET Lnw = 0"
                        cmd2.ExecuteNonQuery()

                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                End Try
            End If

            ' Categories starting with A reuse Rw for .DeltaRw, replacing the value written above
            ' when Rw was non-zero. This UPDATE has no migration step, and its errors are dropped.
            If par.cat Like "A*" Then 'serie pareti mobili
                'salva campo[0] delta Rw
                cmd.CommandText = "UPDATE pareti SET Rw=" _
                     & VirgPunto(.DeltaRw.ToString) _
                     & " WHERE IDPar=" _
                     & IDpar
                Try
                    cmd.ExecuteNonQuery()
                Catch eGen As Exception
                End Try

                'salva campo variabile secondo caso
                If par.cat Like "AM*" Then
                    ' datoAdd takes .RigDin for categories starting with AM. Other A categories
                    ' take .Item(0) when TipoDeltaR is 2 or 12, and .RigDin otherwise; for example
                    ' TipoDeltaR 12 stores Item(0).
                    cmd.CommandText = "UPDATE pareti SET datoAdd=" _
                     & VirgPunto(.RigDin.ToString) _
                     & " WHERE IDpar=" _
                     & IDpar
                Else
                    If .TipoDeltaR = 2 Or .TipoDeltaR = 12 Then
                        cmd.CommandText = "UPDATE pareti SET datoAdd=" _
                             & VirgPunto(.Item(0).ToString) _
                             & " WHERE IDpar=" _
                             & IDpar
                    Else
                        cmd.CommandText = "UPDATE pareti SET datoAdd=" _
                             & VirgPunto(.RigDin.ToString) _
                             & " WHERE IDpar=" _
                             & IDpar
                    End If
                End If
                Try
                    cmd.ExecuteNonQuery()
                Catch eGen As Exception
                    Try
                        Dim cmd2 = New SQLiteCommand("ALTER TABLE pareti ADD datoAdd DOUBLE DEFAULT 0", cnn)
                        cmd2.ExecuteNonQuery()
                        cmd2.CommandText = "UPDATE pareti SET datoAdd = 0"
                        cmd2.ExecuteNonQuery()

                        cmd.ExecuteNonQuery()
                    Catch
                    End Try

                End Try

                'salva tipo delta R
                Try
                    ' Both type codes are written together; if the first ALTER fails because
                    ' tipoDeltaL already exists, tipoDeltaR is not added in that pass.
                    cmd.CommandText = "UPDATE pareti SET tipoDeltaL=" & .TipoDeltaL & ", tipoDeltaR=" & .TipoDeltaR & " WHERE IDpar=" & IDpar
                    cmd.ExecuteNonQuery()
                Catch eGen As Exception
                    Try
                        cmd.CommandText = "ALTER TABLE pareti ADD tipoDeltaL TINYINT DEFAULT 0"
                        cmd.ExecuteNonQuery()
                        cmd.CommandText = "ALTER TABLE pareti ADD tipoDeltaR TINYINT DEFAULT 0"
                        cmd.ExecuteNonQuery()

                        cmd.CommandText = "UPDATE pareti SET tipoDeltaL = 0, tipoDeltaR=0"
                        cmd.ExecuteNonQuery()

                        cmd.CommandText = "UPDATE pareti SET tipoDeltaL=" & .TipoDeltaL & ", tipoDeltaR=" & .TipoDeltaR & " WHERE IDpar=" & IDpar
                        cmd.ExecuteNonQuery()

                    Catch
                    End Try

                End Try

                'salva descrizione materiale resiliente
                Try
                    ' When descrMatRes is added, existing rows are not reset, and only this wall's
                    ' value is written.
                    cmd.CommandText = "UPDATE pareti SET descrMatRes='" & ZenvozoUtil.Apo2(.descrMatRes) & "' WHERE IDpar=" & IDpar
                    cmd.ExecuteNonQuery()
                Catch eGen As Exception
                    Try
                        cmd.CommandText = "ALTER TABLE pareti ADD descrMatRes TEXT"
                        cmd.ExecuteNonQuery()
                        cmd.CommandText = "UPDATE pareti SET descrMatRes='" & ZenvozoUtil.Apo2(.descrMatRes) & "' WHERE IDpar=" & IDpar
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                End Try
            End If
        End With
    End Sub


    ''' <summary>
    ''' Replaces all layer rows of one wall. It deletes every paretiMat row with this IDpar, then
    ''' inserts one row per ClsMateriale in pa.materiali, with nr counting from 1 in list order.
    ''' descrMulti, areaVent and IDmat are set by separate UPDATEs keyed on IDpar and nr, each
    ''' adding its column on failure. An empty materiali list leaves the wall with no layer rows.
    ''' </summary>
    Public Shared Sub SalvaParMat(ByRef cnn As SQLiteConnection, ByRef pa As ClsParete, ByVal IDpar As Integer)
        Dim cmd As New SQLiteCommand("DELETE FROM paretiMat WHERE IDpar=" & IDpar, cnn)
        Dim nr As Integer

        ' The DELETE has no Catch, so a file without paretiMat raises here; the table comes from
        ' CreaTabPareti.
        cmd.ExecuteNonQuery()

        For Each mat As ClsMateriale In pa.materiali
            ' nr is the 1-based position: the first layer gets 1 and the third gets 3. The UPDATEs
            ' below use nr with IDpar to find the row just inserted.
            nr += 1
            With mat
                'salva tipo materiale strati
                cmd.CommandText = "INSERT INTO paretiMat (IDpar,nr,cat,descr,spess,lambda,rho,C,mu,vent,epsInt,epsEst,bUte) " _
                    & "VALUES (" & IDpar & "," _
                    & nr & ",'" _
                    & .cat & "','" _
                    & Apo2(.descr) & "'," _
                    & VirgPunto(.Spess.ToString) & "," _
                    & VirgPunto(.Lambda.ToString) & "," _
                    & VirgPunto(.Rho.ToString) & "," _
                    & VirgPunto(.C.ToString) & "," _
                    & VirgPunto(.Mu.ToString) & "," _
                    & .Vent & "," _
                    & VirgPunto(.EpsInt.ToString) & "," _
                    & VirgPunto(.EpsEst.ToString) & "," _
                    & .bUte & ")"
                ' The INSERT leaves out descrMulti, areaVent and IDmat, which the three UPDATEs
                ' that follow fill in.
                cmd.ExecuteNonQuery()
                Try
                    cmd.CommandText = "UPDATE paretiMat SET descrMulti='" _
                   & Apo2(mat.descrMulti) & "' WHERE IDpar=" _
                   & IDpar & " AND nr=" & nr
                    cmd.ExecuteNonQuery()
                Catch eGen As Exception
                    'coda vecchia
                    cmd.CommandText = "ALTER TABLE paretiMat ADD descrMulti TEXT DEFAULT ''"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE paretiMat SET descrMulti=''"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE paretiMat SET descrMulti='" _
                  & Apo2(mat.descrMulti) & "' WHERE IDpar=" _
                  & IDpar & " AND nr=" & nr
                    cmd.ExecuteNonQuery()
                End Try


                Try
                    cmd.CommandText = "UPDATE paretiMat SET areavent = " _
                   & VirgPunto(mat.areaVent.ToString) & " WHERE IDpar = " _
                   & IDpar & " AND nr=" & nr
                    cmd.ExecuteNonQuery()
                Catch eGen As Exception
                    'coda vecchia
                    cmd.CommandText = "ALTER TABLE paretiMat ADD areaVent DOUBLE DEFAULT 0"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE paretiMat SET areavent = 0"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE paretiMat SET areavent = " _
               & VirgPunto(mat.areaVent.ToString) & " WHERE IDpar = " _
                  & IDpar & " AND nr=" & nr
                    cmd.ExecuteNonQuery()
                End Try
                Try
                    cmd.CommandText = "UPDATE paretiMat SET IDmat = " _
                   & mat.ID & " WHERE IDpar = " _
                   & IDpar & " AND nr=" & nr
                    cmd.ExecuteNonQuery()
                Catch eGen As Exception
                    'coda vecchia
                    cmd.CommandText = "ALTER TABLE paretiMat ADD IDmat INT DEFAULT 0"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE paretiMat SET IDmat = 0"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE paretiMat SET IDmat = " _
                   & mat.ID & " WHERE IDpar = " _
                   & IDpar & " AND nr=" & nr
                    cmd.ExecuteNonQuery()

                End Try
            End With
        Next

    End Sub


    ''' <summary>
    ''' Reads all layers of a manufacturer material from Access, in nr order when the layout has nr.
    ''' With no rows it returns Nothing.
    ''' </summary>
    Public Shared Function ApriMatAzienda(ByVal ID As Integer, ByRef cnn As OleDbConnection) As ClsMateriale()
        ' ORDER BY nr keeps the layers in saved order. A layout without nr makes this query fail,
        ' and the plain query below then returns rows in storage order.
        Dim cmd As New OleDbCommand("SELECT * FROM materiali WHERE ID = " & ID & " ORDER BY nr", cnn)
        Dim rd As OleDbDataReader
        Dim mat() As ClsMateriale
        Dim ind As Integer

        'apertura mat principale (database principale)
        Try
            rd = cmd.ExecuteReader
        Catch eGen As Exception
            'creato per trattamento vecchia struttura materiali may per gestione norme, database UTE 
            cmd.CommandText = "SELECT * FROM materiali WHERE ID = " & ID
            rd = cmd.ExecuteReader
        End Try


        ' Starts as Nothing, so a query with no rows returns Nothing rather than an empty array.
        mat = Nothing

        While rd.Read
            ' The array grows by one element per row: after three rows it has indexes 0 to 2.
            ReDim Preserve mat(ind)
            mat(ind) = New ClsMateriale
            'materiale database principale
            mat(ind).azienda = rd("azienda").ToString
            mat(ind).cat = rd("cat").ToString
            mat(ind).descr = rd("descr").ToString
            mat(ind).Rho = rd("rho")
            Try
                mat(ind).C = rd("C") * CalToJ
            Catch eGen As Exception

            End Try
            Try
                mat(ind).Mu = rd("mu")
            Catch eGen As Exception

            End Try
            mat(ind).Lambda = rd("lambda")
            mat(ind).Spess = rd("spess")
            ' rigDin is read only for RES layers.
            If mat(ind).cat = "RES" Then
                Try
                    mat(ind).RigDin = rd("rigDin")
                Catch ex As Exception

                End Try
            End If

            ind = ind + 1
        End While
        rd.Close()
        If mat Is Nothing Then Return mat

        For i As Integer = 0 To mat.Length - 1
            ' A Mu of -1 marks a material whose sd values come from the sdvar table. They are
            ' looked up by the material ID, so every such layer gets the same curve; the OleDb
            ' overload is used because cnn is an OleDbConnection.
            If mat(i).Mu = -1 Then
                ApriSdVar(mat(i), ID, cnn)
            End If
        Next

        Return mat
    End Function


    ''' <summary>
    ''' Loads a material from a SQLite catalogue as an array of layers indexed by nr. The optional
    ''' arguments choose the query. With neither norma nor azienda, it matches cat and ID. A
    ''' non-empty azienda wins and matches azienda and ID in nr order. Otherwise it matches cat,
    ''' norma and ID. Unlike ApriMatAzienda, a query with no rows returns a one-element array
    ''' holding a new ClsMateriale.
    ''' </summary>
    Public Shared Function ApriMateriale(ByVal cat As String, ByVal ID As Integer, ByRef cnn As SQLiteConnection, Optional ByVal norma As String = "", Optional ByVal azienda As String = "") As ClsMateriale()
        Dim sel As String
        Dim cmd As New SQLiteCommand
        Dim rd As SQLiteDataReader

        If norma = "" And azienda = "" Then
            sel = "SELECT * FROM materiali WHERE cat = @cat AND ID = " & ID
            cmd.Parameters.AddWithValue("@cat", cat)
        ElseIf azienda <> "" Then
            sel = "SELECT * FROM materiali WHERE  azienda=@azienda AND ID = " & ID & " ORDER BY nr"
            cmd.Parameters.AddWithValue("@azienda", azienda)
        Else
            sel = "SELECT * FROM materiali WHERE cat = @cat AND norma=@norma AND ID = " & ID
            cmd.Parameters.AddWithValue("@cat", cat)
            cmd.Parameters.AddWithValue("@norma", norma)
        End If
        cmd.Connection = cnn
        cmd.CommandText = sel

        Try
            rd = cmd.ExecuteReader
        Catch eGen As Exception
            ' A missing table is created and the same query retried, which then returns no rows;
            ' any other error is retried too, and propagates if it repeats.
            If eGen.Message Like "*no such table*" Then
                CreaTabMateriali(cmd.Connection)
            End If
            rd = cmd.ExecuteReader

        End Try

        'apertura database principale may = database da modificare
        Dim ind As Integer
        Dim aMat(0) As ClsMateriale
        aMat(0) = New ClsMateriale

        While rd.Read
            Try
                ' A layout without nr puts every row at index 0, each overwriting the one before.
                ind = rd("nr")
            Catch eGen As Exception
                ind = 0
            End Try

            ' A row with nr k > 0 resizes the array to k + 1 elements and creates element k, so
            ' layers are expected in increasing nr: rows with nr 0, 1, 2 give a three-element
            ' array. Only the azienda query asks for ORDER BY nr.
            If ind > 0 Then

                ReDim Preserve aMat(ind)
                aMat(ind) = New ClsMateriale
            End If
            ' nr -1 is treated as the main row, at index 0.
            If ind = -1 Then
                ind = 0
            End If

            aMat(ind).cat = rd("cat").ToString
            aMat(ind).descr = rd("descr").ToString
            If ind > 0 Then
                ' Later layers carry the main row's description in descrMulti, which relies on the
                ' nr 0 row having been read first.
                aMat(ind).descrMulti = aMat(0).descr
            End If
            Try
                aMat(ind).azienda = rd("azienda").ToString
            Catch eGen As Exception

            End Try

            Try
                aMat(ind).Spess = rd("spess")
            Catch eGen As Exception
                aMat(ind).Spess = 0
            End Try

            aMat(ind).Rho = rd("rho")
            ' Unlike the OleDb readers, C and mu are required here.
            aMat(ind).C = rd("C") * CalToJ
            aMat(ind).Mu = rd("mu")

            ' INA layers get no lambda; Vent comes from the description text. A descr containing
            ' fortemente gives 2, one containing debolmente gives 1, and any other gives 0.
            If aMat(ind).cat = "INA" Then
                If aMat(ind).descr Like "*fortemente*" Then
                    aMat(ind).Vent = 2
                ElseIf aMat(ind).descr Like "*debolmente*" Then
                    aMat(ind).Vent = 1
                Else
                    aMat(ind).Vent = 0
                End If

            Else
                aMat(ind).Lambda = rd("lambda")
            End If

            If aMat(ind).cat = "RES" Then
                Try
                    aMat(ind).RigDin = rd("rigDin")
                Catch eGen As Exception
                End Try
            End If

            ' The lambda-conversion columns are read only for the user catalogue, where norma is
            ' empty or ute. CreaTabMateriali creates these columns and AggLamdaDmat adds them to
            ' older files.
            If norma = "" Or norma = "ute" Then
                With aMat(ind).convLambda
                    .LambdaD = rd("lambdaD")
                    .Tprog = rd("Tprog")
                    .Tipo = rd("tipo")
                    .Ft = rd("fT")
                    .W100 = rd("w100")
                    .UrRif = rd("URrif")
                    .Wrif = rd("Wrif")
                    .Fw = rd("fw")
                    .UrProg = rd("URprog")
                End With
            End If

        End While

        rd.Close()

        ' Each layer with Mu -1 gets its sd curve from sdvar through the material ID, so all such
        ' layers receive the same curve.
        For i = 0 To aMat.Length - 1
            If aMat(i).Mu = -1 Then
                ApriSdVar(aMat(i), ID, cnn)
            End If
        Next

        Return aMat

    End Function


    ''' <summary>
    ''' Fills mat.ur and mat.sd in parallel from the sdvar rows of this ID, sorted by increasing ur,
    ''' so index i of both arrays describes one point. If the query fails, for example because sdvar
    ''' does not exist, mat is left unchanged; with no rows the arrays are not touched either.
    ''' SalvaMuVar writes the rows read here.
    ''' </summary>
    Private Shared Sub ApriSdVar(ByRef mat As ClsMateriale, ByVal ID As Integer, ByRef cnn As SQLiteConnection)
        Dim cmd As New SQLiteCommand("SELECT * FROM sdvar WHERE IDmat=" & ID & " ORDER BY ur", cnn)
        Dim rd As SQLiteDataReader
        Dim i As Integer
        Try
            rd = cmd.ExecuteReader
        Catch eGen As Exception
            Exit Sub
        End Try
        Do While rd.Read
            ' ReDim Preserve grows both arrays by one per row: three rows leave both with indexes
            ' 0 to 2.
            ReDim Preserve mat.ur(i)
            ReDim Preserve mat.sd(i)
            mat.ur(i) = rd("ur")
            mat.sd(i) = rd("sd")
            i += 1
        Loop
        rd.Close()
    End Sub


    ''' <summary>
    ''' Same reading as the SQLite overload, for Access files reached through OleDb; the overload is
    ''' picked by the type of cnn, so ApriMatAzienda uses this one.
    ''' </summary>
    Private Shared Sub ApriSdVar(ByRef mat As ClsMateriale, ByVal ID As Integer, ByRef cnn As OleDbConnection)
        Dim cmd As New OleDbCommand("SELECT * FROM sdvar WHERE IDmat=" & ID & " ORDER BY ur", cnn)
        Dim rd As OleDbDataReader
        Dim i As Integer
        Try
            rd = cmd.ExecuteReader
        Catch eGen As Exception
            Exit Sub
        End Try
        Do While rd.Read
            ReDim Preserve mat.ur(i)
            ReDim Preserve mat.sd(i)
            mat.ur(i) = rd("ur")
            mat.sd(i) = rd("sd")
            i += 1
        Loop
        rd.Close()
    End Sub


    ''' <summary>
    ''' Inserts one materiali row for ID and mat.cat, then fills newer columns with UPDATEs keyed on
    ''' ID and cat, adding any column an older file lacks. nr is the layer number of a multi-layer
    ''' material; 0 means a single layer and leaves the nr column alone. A Mu of -1 also saves the
    ''' sd curve through SalvaMuVar.
    ''' </summary>
    Public Shared Sub SalvaMateriale(ByRef cnn As SQLiteConnection, ByRef mat As ClsMateriale, ByVal ID As Integer, Optional ByVal nr As Integer = 0)
        Dim cmd As New SQLiteCommand(cnn)

        With mat
            Try
                ' C is divided by CalToJ before storing, the inverse of the multiplication the
                ' readers apply.
                cmd.CommandText = "INSERT INTO materiali (ID,cat,descr,spess,rho,lambda,mu,C) VALUES (" _
                    & ID & ",'" _
                    & .cat & "', '" _
                    & Apo2(.descr) & "'," _
                    & VirgPunto(.Spess.ToString) & "," _
                    & VirgPunto(.Rho.ToString) & "," _
                    & VirgPunto(.Lambda.ToString) & "," _
                    & VirgPunto(.Mu.ToString) & "," _
                    & VirgPunto((.C / CalToJ).ToString) & ")"
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                If eGen.Message Like "*no such table*" Then
                    CreaTabMateriali(cnn)
                    cmd.CommandText = "INSERT INTO materiali (ID,cat,descr,spess,rho,lambda,mu,C) VALUES (" _
                    & ID & ",'" _
                    & .cat & "', '" _
                    & Apo2(.descr) & "'," _
                    & VirgPunto(.Spess.ToString) & "," _
                    & VirgPunto(.Rho.ToString) & "," _
                    & VirgPunto(.Lambda.ToString) & "," _
                    & VirgPunto(.Mu.ToString) & "," _
                    & VirgPunto((.C / CalToJ).ToString) & ")"
                    cmd.ExecuteNonQuery()

                End If
            End Try

            ' azienda is written only when non-empty. A missing column is added with default UTE,
            ' and the rows of this ID and cat are set to UTE before the real value replaces it.
            If Not .azienda = "" Then
                Try
                    cmd.CommandText = "UPDATE materiali SET azienda='" & _
                            Apo2(.azienda) & "' WHERE ID=" & ID & " AND cat='" & mat.cat & "'"
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    'eccezzione gestisce database coda vecchio (ver 2.1.2) 
                    cmd.CommandText = "ALTER TABLE materiali ADD azienda VARCHAR(255) DEFAULT 'UTE'"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE materiali SET azienda='UTE' WHERE ID=" & ID & " AND cat='" & mat.cat & "'"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE materiali SET azienda='" & _
                                               Apo2(.azienda) & "' WHERE ID=" & ID & " AND cat='" & mat.cat & "'"
                    cmd.ExecuteNonQuery()
                End Try
            End If

            If nr <> 0 Then
                Try
                    ' Only rows still at nr 0 are renumbered, which is the row just inserted;
                    ' earlier layers with the same ID and cat already have their nr. Saving layers
                    ' 1, 2 and 3 in turn leaves nr 1, 2 and 3.
                    cmd.CommandText = "UPDATE materiali SET nr=" & nr & " WHERE ID=" & _
                                ID & " AND cat='" & mat.cat & "' AND nr=0"
                    cmd.ExecuteNonQuery()
                Catch eGen As Exception
                    cmd.CommandText = "ALTER TABLE materiali ADD nr INTEGER DEFAULT 0"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE materiali SET nr=0"
                    cmd.ExecuteNonQuery()
                    ' Right after the column is added, every row is 0, so this condition drops AND
                    ' nr=0 and sets all rows of this ID and cat.
                    cmd.CommandText = "UPDATE materiali SET nr=" & nr & " WHERE ID=" & _
                                ID & " AND cat='" & mat.cat & "'"
                    cmd.ExecuteNonQuery()
                End Try

            End If


            With .convLambda
                Try
                    cmd.CommandText = "UPDATE materiali SET lambdaD=" & VirgPunto(.LambdaD.ToString) & ",tipo=" & .Tipo & ",Tprog=" & VirgPunto(.Tprog.ToString) & ",fT=" & VirgPunto(.Ft.ToString) & " WHERE ID=" & _
                             ID & " AND cat='" & mat.cat & "'"
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    ' Any failure is treated as missing columns: AggLamdaDmat adds them and the
                    ' UPDATE is repeated once, and a second failure propagates.
                    AggLamdaDmat(cnn)
                    cmd.CommandText = "UPDATE materiali SET lambdaD=" & VirgPunto(.LambdaD.ToString) & ",tipo=" & .Tipo & ",Tprog=" & VirgPunto(.Tprog.ToString) & ",fT=" & VirgPunto(.Ft.ToString) & " WHERE ID=" & _
                           ID & " AND cat='" & mat.cat & "'"
                    cmd.ExecuteNonQuery()
                End Try

                Try
                    cmd.CommandText = "UPDATE materiali SET W100=" & VirgPunto(.W100.ToString) & ", URrif=" & VirgPunto(.UrRif.ToString) & ", Wrif=" & VirgPunto(.Wrif.ToString) & ", fw=" & VirgPunto(.Fw.ToString) & ", URprog=" & VirgPunto(.UrProg.ToString) & " WHERE ID=" & _
                              ID & " AND cat='" & mat.cat & "'"
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    AggLamdaDmat(cnn)
                    cmd.CommandText = "UPDATE materiali SET W100=" & VirgPunto(.W100.ToString) & ", URrif=" & VirgPunto(.UrRif.ToString) & ", Wrif=" & VirgPunto(.Wrif.ToString) & ", fw=" & VirgPunto(.Fw.ToString) & ", URprog=" & VirgPunto(.UrProg.ToString) & " WHERE ID=" & _
                      ID & " AND cat='" & mat.cat & "'"
                    cmd.ExecuteNonQuery()
                End Try

            End With

            ' rigDin is stored only for RES materials, the same category the readers load it for.
            If mat.cat = "RES" Then
                Try
                    cmd.CommandText = "UPDATE materiali SET rigDin=" & VirgPunto(mat.RigDin.ToString) & " WHERE ID=" & _
                            ID & " AND cat='" & mat.cat & "'"
                    cmd.ExecuteNonQuery()
                Catch eGen1 As Exception
                    'aggiornamento database
                    cmd.CommandText = "ALTER TABLE materiali ADD rigDin DOUBLE DEFAULT 0"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE materiali SET rigDin=0"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE materiali SET rigDin=" & VirgPunto(mat.RigDin.ToString) & " WHERE ID=" & _
                            ID & " AND cat='" & mat.cat & "'"
                    cmd.ExecuteNonQuery()

                End Try
            End If

            If mat.Mu = -1 Then
                SalvaMuVar(cnn, mat, ID)
            End If
        End With

    End Sub


    ''' <summary>
    ''' Replaces the sd curve of material ID in sdvar. It deletes the material's rows, creating the
    ''' table when it is missing, then inserts one row per index of mat.ur with the sd at the same
    ''' index. Any failure in the loop ends the insertion quietly and keeps the rows written so far,
    ''' for example when mat.sd is shorter than mat.ur.
    ''' </summary>
    Public Shared Sub SalvaMuVar(ByRef cnn As SQLiteConnection, ByRef mat As ClsMateriale, ByVal ID As Integer)
        'tabella con dati SqrtMu variabile in database
        Dim cmd As New SQLiteCommand(cnn)

        Try
            cmd.CommandText = "DELETE FROM sdvar WHERE IDmat=" & ID
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            ' Only a missing table leads to creation and a second DELETE; other DELETE errors are
            ' dropped, and the inserts still run.
            If eGen.Message Like "*no such table*" Then
                'crea tabella valori sqr radzza Mu in catalogo materiali
                CreaTabSdVar(cnn)
                cmd.CommandText = "DELETE FROM sdvar WHERE IDmat=" & ID
                cmd.ExecuteNonQuery()
            End If
        End Try

        Try
            For i As Integer = 0 To mat.ur.Length - 1
                cmd.CommandText = "INSERT INTO sdvar (IDmat,ur,sd) VALUES (" _
                    & ID & "," _
                    & VirgPunto(mat.ur(i).ToString) & "," _
                    & VirgPunto(mat.sd(i).ToString) & ")"
                cmd.ExecuteNonQuery()
            Next
        Catch eGen As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Creates sdvar, which holds one row per point: IDmat links to the material ID, and ur and sd
    ''' are the pair read into mat.ur and mat.sd. Errors are swallowed, so calling it on a file that
    ''' has the table does nothing.
    ''' </summary>
    Public Shared Sub CreaTabSdVar(ByRef cnn As SQLiteConnection)
        Dim sSql As String
        Dim cmd As SQLiteCommand

        'creazione tabella
        sSql = "CREATE TABLE sdvar ("
        sSql = sSql & "IDmat INTEGER DEFAULT (0),"
        sSql = sSql & "ur DOUBLE DEFAULT (0),"
        sSql = sSql & "sd DOUBLE DEFAULT (0))"

        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Loads the ground-contact data that SalvaControTerra saved for one wall into ct. Only the
    ''' first row with that IDpar is read; with none, ct is unchanged. Any error, such as a missing
    ''' table or column, is swallowed, and the fields read before it keep their new values.
    ''' </summary>
    Public Shared Sub ApriControTerra(ByRef ct As clsControTerra, ByRef cnn As SQLiteConnection, ByVal ID As Integer)
        Dim sel As String
        Dim cmd As New SQLiteCommand("", cnn)
        Dim rd As SQLiteDataReader

        sel = "SELECT * FROM controterra WHERE IDpar=" & ID

        cmd.CommandText = sel

        'apertura dati controterra
        Try
            rd = cmd.ExecuteReader
            If rd.HasRows Then
                rd.Read()
                ct.bVesp = rd("bVesp")
                ct.P = rd("P")
                ct.z = rd("z")
                ct.h = rd("h")
                ct.spess = rd("spess")
                ct.area = rd("area")
                ct.Upav = rd("Upav") 'upav
                ct.tipoTerr = rd("tipoTerr")
                ct.lambda = rd("lambda")
                ct.tipoScherm = rd("tipoScherm")
                ct.fw = rd("fw")
                ct.eps = rd("eps")
                ct.vVent = rd("vVent")
            End If
            rd.Close()
        Catch eGen As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Rewrites the terra rows for one ID and one configuration type, su.ambConf. It deletes them,
    ''' then inserts the floor as tipoPar 1 and the wall as tipoPar 2, plus the suspended floor as
    ''' tipoPar 3 when ambConf is 1. The shared columns lungh, tipoTerr and lambda hold different
    ''' values for each tipoPar.
    ''' </summary>
    Public Shared Sub SalvaTerra(ByRef cnn As SQLiteConnection, ByRef su As ClsTerra, ByVal ID As Integer)
        Dim cmd As New SQLiteCommand(cnn)
        Dim par As ClsParete

        'cancella terreno
        cmd.CommandText = "DELETE FROM terra WHERE ID=" & ID & " AND tipo=" & su.ambConf
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            ' After the table is created, the DELETE runs again on the now empty table; errors
            ' other than a missing table are dropped.
            If eGen.Message Like "*no such table*" Then
                CreaTabTerra(cnn)
                cmd.ExecuteNonQuery()
            End If
        End Try

        'scrittura dati terreno
        par = su.pavimento
        ' For the floor row, lungh holds su.P and lambda holds su.terra.Lambda.
        cmd.CommandText = "INSERT INTO terra (ID,tipo,tipoPar,tipoDato,descr,spess,chi,U,area,lungh,tipoTerr,lambda) VALUES (" _
            & ID & "," _
            & su.ambConf & "," _
            & 1 & "," _
            & par.tipoDato & ",'" _
            & Apo2(par.descr) & "'," _
            & VirgPunto(par.Spess.ToString) & "," _
            & VirgPunto(par.ChiInt.ToString) & "," _
            & VirgPunto(par.U.ToString) & "," _
            & VirgPunto(par.AreaTot.ToString) & "," _
            & VirgPunto(su.P.ToString) & "," _
            & su.TipoTerr & "," _
            & VirgPunto(su.terra.Lambda.ToString) & ")"
        cmd.ExecuteNonQuery()

        par = su.muro
        ' For the wall row, lungh holds su.Z, and tipoTerr and lambda keep their defaults.
        cmd.CommandText = "INSERT INTO terra (ID,tipo,tipoPar,tipoDato,descr,spess,chi,U,area,lungh) VALUES (" _
            & ID & "," _
            & su.ambConf & "," _
            & 2 & "," _
            & par.tipoDato & ",'" _
            & Apo2(par.descr) & "'," _
            & VirgPunto(par.Spess.ToString) & "," _
            & VirgPunto(par.ChiInt.ToString) & "," _
            & VirgPunto(par.U.ToString) & "," _
            & VirgPunto(par.AreaTot.ToString) & "," _
            & VirgPunto(su.Z.ToString) & ")"
        cmd.ExecuteNonQuery()


        If su.ambConf = 1 Then
            par = su.pavSosp
            ' For the suspended floor, lungh holds su.H, tipoTerr holds su.TipoScherm, lambda
            ' holds su.Fw, V holds su.Vvent and eps holds su.Eps. With ambConf 0, only rows 1 and
            ' 2 are written.
            cmd.CommandText = "INSERT INTO terra (ID,tipo,tipoPar,tipoDato,descr,spess,chi,U,area,lungh,tipoTerr,lambda,V,eps) VALUES (" _
                & ID & "," _
                & su.ambConf & "," _
                & 3 & "," _
                & par.tipoDato & ",'" _
                & Apo2(par.descr) & "'," _
                & VirgPunto(par.Spess.ToString) & "," _
                & VirgPunto(par.ChiInt.ToString) & "," _
                & VirgPunto(par.U.ToString) & "," _
                & VirgPunto(par.AreaTot.ToString) & "," _
                & VirgPunto(su.H.ToString) & "," _
                & su.TipoScherm & "," _
                & VirgPunto(su.Fw.ToString) & "," _
                & VirgPunto(su.Vvent.ToString) & "," _
                & VirgPunto(su.Eps.ToString) & ")"
            cmd.ExecuteNonQuery()
        End If

    End Sub


    ''' <summary>
    ''' Replaces the controterra row of one wall: it deletes the row, inserts the first ten columns,
    ''' then sets tipoScherm, fw, eps and Vvent with a second statement. Neither statement has a
    ''' Catch, so a layout lacking any of these columns raises to the caller.
    ''' </summary>
    Public Shared Sub SalvaControTerra(ByRef cnn As SQLiteConnection, ByRef ct As clsControTerra, ByVal ID As Integer)
        Dim cmd As New SQLiteCommand(cnn)

        'salva controterra
        cmd.CommandText = "DELETE FROM controterra WHERE IDpar=" & ID
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            If eGen.Message Like "*no such table*" Then
                CreaTabControterra(cnn)
                cmd.ExecuteNonQuery()
            End If
        End Try

        With ct
            cmd.CommandText = "INSERT INTO controterra (IDpar,bVesp,P,z,h,spess,area,Upav,tipoTerr,lambda) VALUES (" _
             & ID & "," _
             & .bVesp & "," _
             & VirgPunto(.P.ToString) & "," _
             & VirgPunto(.z.ToString) & "," _
             & VirgPunto(.h.ToString) & "," _
             & VirgPunto(.spess.ToString) & "," _
             & VirgPunto(.area.ToString) & "," _
             & VirgPunto(.Upav.ToString) & "," _
             & .tipoTerr & "," _
             & VirgPunto(.lambda.ToString) & ")"
            cmd.ExecuteNonQuery()

            cmd.CommandText = "UPDATE controterra SET tipoScherm=" _
                 & .tipoScherm & ", fw=" _
                 & VirgPunto(.fw.ToString) & ", eps=" _
                 & VirgPunto(.eps.ToString) & ", Vvent=" _
                 & VirgPunto(.vVent.ToString) _
               & " WHERE IDpar=" _
               & ID
            cmd.ExecuteNonQuery()
        End With

    End Sub


    ''' <summary>
    ''' Creates condint with defaults that a row takes when only IDpar is given, for example Tint
    ''' 20, PhiI 65 and ricAria 0.3. Errors are swallowed.
    ''' </summary>
    Public Shared Sub CreaTabCondInt(ByRef cnn As SQLiteConnection)
        Dim sSql As String

        'locali e classificazione
        sSql = "CREATE TABLE condint ("
        sSql = sSql & "IDpar INTEGER DEFAULT (0),"
        sSql = sSql & "bDefault TINYINT DEFAULT (1),"
        sSql = sSql & "tipoCondInt TINYINT DEFAULT (0),"
        sSql = sSql & "indClass TINYINT DEFAULT (3),"
        sSql = sSql & "Tint DOUBLE DEFAULT (20),"
        sSql = sSql & "PhiI DOUBLE DEFAULT (65),"
        sSql = sSql & "prodVap DOUBLE DEFAULT (0.25),"
        sSql = sSql & "vol DOUBLE DEFAULT (0),"
        sSql = sSql & "nCost TINYINT DEFAULT (1),"
        sSql = sSql & "ricAria DOUBLE DEFAULT (0.3),"
        sSql = sSql & "ricAria0 DOUBLE DEFAULT (0.2),"
        sSql = sSql & "ricAria1 DOUBLE DEFAULT (0.4),"
        sSql = sSql & "tipoAmbNrisc TINYINT DEFAULT (0),"
        sSql = sSql & "btr DOUBLE DEFAULT (1))"

        Dim cmd As New SQLiteCommand(sSql, connUte)

        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Creates the table that ApriControTerra reads and SalvaControTerra writes, with every column
    ''' defaulting to 0; errors, such as an existing table, are swallowed.
    ''' </summary>
    Public Shared Sub CreaTabControterra(ByRef cnn As SQLiteConnection)
        Dim sSql As String

        'creazione tabella
        sSql = "CREATE TABLE controterra ("
        sSql = sSql & "IDpar INTEGER DEFAULT (0),"
        sSql = sSql & "bVesp TINYINT DEFAULT (0),"
        sSql = sSql & "P DOUBLE DEFAULT (0),"
        sSql = sSql & "z DOUBLE DEFAULT (0),"
        sSql = sSql & "h DOUBLE DEFAULT (0),"
        sSql = sSql & "spess DOUBLE DEFAULT (0),"
        sSql = sSql & "area DOUBLE DEFAULT (0),"
        sSql = sSql & "Upav DOUBLE DEFAULT (0),"
        sSql = sSql & "tipoTerr TINYINT DEFAULT (0),"
        sSql = sSql & "lambda DOUBLE DEFAULT (0),"
        sSql = sSql & "tipoScherm TINYINT DEFAULT (0),"
        sSql = sSql & "fw DOUBLE DEFAULT (0),"
        sSql = sSql & "eps DOUBLE DEFAULT (0),"
        sSql = sSql & "Vvent DOUBLE DEFAULT (0))"

        Dim cmd As New SQLiteCommand(sSql, cnn)

        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Creates terra; descr has no declared type, which SQLite accepts. If the table already exists
    ''' it is emptied instead, so a call on a file that has the table leaves it without rows.
    ''' </summary>
    Public Shared Sub CreaTabTerra(ByRef cnn As SQLiteConnection)
        Dim sSql As String

        'creazione tabella
        sSql = "CREATE TABLE terra ("
        sSql = sSql & "ID INT DEFAULT 0,"
        sSql = sSql & "tipo TINYINT DEFAULT 0,"
        sSql = sSql & "tipoPar TINYINT DEFAULT 0,"
        sSql = sSql & "tipoDato TINYINT DEFAULT 0,"
        sSql = sSql & "descr,"
        sSql = sSql & "spess DOUBLE DEFAULT 0,"
        sSql = sSql & "chi DOUBLE DEFAULT 0,"
        sSql = sSql & "U DOUBLE DEFAULT 0,"
        sSql = sSql & "area DOUBLE DEFAULT 0,"
        sSql = sSql & "lungh DOUBLE DEFAULT 0,"
        sSql = sSql & "tipoTerr TINYINT DEFAULT 0,"
        sSql = sSql & "lambda DOUBLE DEFAULT 0,"
        sSql = sSql & "V DOUBLE DEFAULT 0,"
        sSql = sSql & "eps DOUBLE DEFAULT 0)"

        Dim cmd As New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            If eGen.Message Like "*already exists*" Then
                cmd.CommandText = "DELETE FROM terra" 'la tabella terra nel database utente non è usata tranne che per far vedere descrizione
                cmd.ExecuteNonQuery()
            End If
        End Try

    End Sub

    'aggiunge campi geomerici finestra
    Private Shared Sub AggGeomFin(ByRef cnn As SQLiteConnection)
        Dim cmd As SQLiteCommand
        Dim sSql As String

        ' Adds the window geometry columns one at a time, each in its own Try, so columns that
        ' already exist are skipped.
        sSql = "ALTER TABLE finestre ADD tipo TINYINT DEFAULT 0"

        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try

        sSql = "ALTER TABLE finestre ADD opa  TINYINT DEFAULT 0"
        cmd.CommandText = sSql
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try

        sSql = "ALTER TABLE finestre ADD Lw DOUBLE DEFAULT 0"
        cmd.CommandText = sSql
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try

        sSql = "ALTER TABLE finestre ADD Hw DOUBLE DEFAULT 0"
        cmd.CommandText = sSql
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try

        sSql = "ALTER TABLE finestre ADD Lg DOUBLE DEFAULT 0"
        cmd.CommandText = sSql
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try

        sSql = "ALTER TABLE finestre ADD Hg DOUBLE DEFAULT 0"
        cmd.CommandText = sSql
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try

        sSql = "ALTER TABLE finestre ADD Hg2 DOUBLE DEFAULT 0"
        cmd.CommandText = sSql
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try
        ' Every row is then set to 0 in all seven columns, including rows that already had them.
        ' SalvaFinestra calls this only after its geometry UPDATE fails, then repeats that UPDATE
        ' for the current window.
        cmd.CommandText = "UPDATE finestre SET tipo=0, opa=0, Lw=0, Hw=0, Lg=0, Hg=0, Hg2=0"
        cmd.ExecuteNonQuery()

    End Sub


    'creazione tabella cataloghi finestre
    Public Shared Sub CreaTabFinestre(ByRef cnn As SQLiteConnection)
        Dim cmd As SQLiteCommand
        Dim sSql As String

        'tabella finestre
        sSql = "CREATE TABLE finestre ("
        sSql = sSql & "IDfin INT DEFAULT 0,"
        sSql = sSql & "descr VARCHAR(255),"
        sSql = sSql & "area DOUBLE DEFAULT 0,"
        sSql = sSql & "Ff DOUBLE DEFAULT 0,"
        sSql = sSql & "per DOUBLE DEFAULT 0,"
        sSql = sSql & "U DOUBLE DEFAULT 0,"
        sSql = sSql & "g DOUBLE DEFAULT 0,"
        sSql = sSql & "eps DOUBLE DEFAULT 0,"
        sSql = sSql & "tipoDato TINYINT DEFAULT 0,"
        sSql = sSql & "indSpess TINYINT DEFAULT 0,"
        sSql = sSql & "indEps TINYINT DEFAULT 0,"
        sSql = sSql & "indGas TINYINT DEFAULT 0,"
        sSql = sSql & "tipo TINYINT DEFAULT 0,"
        sSql = sSql & "opa  TINYINT DEFAULT 0,"
        sSql = sSql & "Lw DOUBLE DEFAULT 0,"
        sSql = sSql & "Hw DOUBLE DEFAULT 0,"
        sSql = sSql & "Lg DOUBLE DEFAULT 0,"
        sSql = sSql & "Hg DOUBLE DEFAULT 0,"
        sSql = sSql & "Hg2 DOUBLE DEFAULT 0,"
        sSql = sSql & "tipoCalcScherm TINYINT DEFAULT 0,"
        sSql = sSql & "tau DOUBLE DEFAULT 0,"
        sSql = sSql & "rho DOUBLE DEFAULT 0,"
        sSql = sSql & "tipoTapp TINYINT DEFAULT 0,"
        sSql = sSql & "perm TINYINT DEFAULT 0,"
        sSql = sSql & "deltaR DOUBLE DEFAULT 0,"
        sSql = sSql & "tipoTenda TINYINT DEFAULT 0,"
        sSql = sSql & "trasm TINYINT DEFAULT 0,"
        sSql = sSql & "bEsterna TINYINT DEFAULT 0,"
        sSql = sSql & "rid DOUBLE DEFAULT 0)"


        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            ' An existing finestre table is emptied rather than recreated; the same happens below
            ' for finOrient.
            If eGen.Message Like "*already exists*" Then
                cmd.CommandText = "DELETE FROM finestre"
                cmd.ExecuteNonQuery()
            End If
        End Try


        'tabella orientamenti finestre
        sSql = "CREATE TABLE finOrient ("
        sSql = sSql & "IDfin INT DEFAULT 0,"
        sSql = sSql & "orient INT DEFAULT 0,"
        sSql = sSql & "nr INT DEFAULT 0,"
        sSql = sSql & "angOstrEst DOUBLE DEFAULT 0,"
        sSql = sSql & "angAggOrizz DOUBLE DEFAULT 0,"
        sSql = sSql & "angAggVert DOUBLE DEFAULT 0)"

        cmd.CommandText = sSql
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            If eGen.Message Like "*already exists*" Then
                cmd.CommandText = "DELETE FROM finOrient"
                cmd.ExecuteNonQuery()
            End If
        End Try

    End Sub


    'creazione tabella telai finestre
    Private Shared Sub CreaTabFinTelai(ByRef cnn As SQLiteConnection)
        Dim sSql As String
        Dim cmd As SQLiteCommand

        'tabella telai (solo uno)
        sSql = "CREATE TABLE finTelai ("
        ' One frame row per IDfin. SalvaFinTelaio inserts only IDfin and sets the rest with
        ' UPDATEs, so every other column starts from these defaults.
        sSql = sSql & "IDfin INT DEFAULT 0, "
        sSql = sSql & "descr TEXT DEFAULT '', "
        sSql = sSql & "tipoDato TINYINT DEFAULT 0, "
        sSql = sSql & "mat TINYINT DEFAULT 0, "
        sSql = sSql & "tipoMat TINYINT DEFAULT 0, "
        sSql = sSql & "spess DOUBLE DEFAULT 0, "
        sSql = sSql & "AprE DOUBLE DEFAULT 0, "
        sSql = sSql & "AprI DOUBLE DEFAULT 0, "
        sSql = sSql & "AsvE DOUBLE DEFAULT 0, "
        sSql = sSql & "AsvI DOUBLE DEFAULT 0, "
        sSql = sSql & "Af DOUBLE DEFAULT 0, "
        sSql = sSql & "Uf DOUBLE DEFAULT 0)"

        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try

    End Sub


    'creazione tabella vetrocamera finestre
    Private Shared Sub CreaTabFinTrasp(ByRef cnn As SQLiteConnection)
        Dim sSql As String
        Dim cmd As SQLiteCommand

        'tabella trasparente (solo uno per finestra)
        sSql = "CREATE TABLE finTrasp ("
        sSql = sSql & "descr TEXT DEFAULT '',"
        sSql = sSql & "IDfin INT DEFAULT 0,"
        sSql = sSql & "nrVetri TINYINT DEFAULT 0,"
        sSql = sSql & "incl DOUBLE DEFAULT 0,"
        sSql = sSql & "g DOUBLE DEFAULT 0,"
        sSql = sSql & "Ag DOUBLE DEFAULT 0,"
        sSql = sSql & "Ug DOUBLE DEFAULT 0,"
        ' bCalcU and bCalcG default to 1, the same value the migration in SalvaFinTrasp gives
        ' existing rows.
        sSql = sSql & "bCalcU TINYINT DEFAULT 1,"
        sSql = sSql & "bCalcG TINYINT DEFAULT 1)"

        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try

    End Sub


    'creazione tabella vetri finestre
    Private Shared Sub CreaTabFinVetri(ByRef cnn As SQLiteConnection)
        Dim sSql As String
        Dim cmd As SQLiteCommand

        'tabella vetri composizione vetro
        sSql = "CREATE TABLE finVetri ("
        ' finVetri created here has no epsEst or epsInt; SalvaFinTrasp adds both, with default
        ' 0.837, the first time it stores emissivities.
        sSql = sSql & "IDfin INT DEFAULT 0,"
        sSql = sSql & "nr INT DEFAULT 0,"
        sSql = sSql & "descr VARCHAR(255),"
        sSql = sSql & "spess DOUBLE DEFAULT 0,"
        sSql = sSql & "lambda DOUBLE DEFAULT 0,"
        sSql = sSql & "eps DOUBLE DEFAULT 0,"
        sSql = sSql & "tau DOUBLE DEFAULT 0,"
        sSql = sSql & "rho DOUBLE DEFAULT 0)"


        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try

    End Sub


    'creazione tabella vetri vetrate
    Public Shared Sub CreaTabVetri(ByRef cnn As SQLiteConnection)
        Dim sSql As String
        Dim cmd As SQLiteCommand

        'tabella vetri out composizione vetro
        sSql = "CREATE TABLE vetri ("
        ' Unlike finVetri, this table has epsEst and epsInt from the start, both defaulting to
        ' 0.837, and provDato defaults to ute.
        sSql = sSql & "ID INT DEFAULT 0,"
        sSql = sSql & "provDato VARCHAR(10) DEFAULT 'ute',"
        sSql = sSql & "azienda VARCHAR(255) DEFAULT '',"
        sSql = sSql & "descr VARCHAR(255),"
        sSql = sSql & "spess DOUBLE DEFAULT 0,"
        sSql = sSql & "lambda DOUBLE DEFAULT 0,"
        sSql = sSql & "epsEst DOUBLE DEFAULT 0.837,"
        sSql = sSql & "epsInt DOUBLE DEFAULT 0.837,"
        sSql = sSql & "tau DOUBLE DEFAULT 0,"
        sSql = sSql & "rho DOUBLE DEFAULT 0)"


        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
        End Try

    End Sub


    'creazione tabella intercapedini finestre
    Private Shared Sub CreaTabFinInterc(ByRef cnn As SQLiteConnection)
        Dim sSql As String
        Dim cmd As SQLiteCommand

        'tabella interccapedini vetrocamera
        sSql = "CREATE TABLE finInterc ("
        ' nr numbers the gaps from 1, one fewer than the panes; IDgas, spess and R are written by
        ' SalvaFinTrasp and read back into trasp.IntGas.
        sSql = sSql & "IDfin INT DEFAULT 0,"
        sSql = sSql & "nr INT DEFAULT 0,"
        sSql = sSql & "IDgas TINYINT DEFAULT 0,"
        sSql = sSql & "spess DOUBLE DEFAULT 0,"
        sSql = sSql & "R DOUBLE DEFAULT 0)"

        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try

    End Sub


    'creazione tabella giunti finestre
    Private Shared Sub CreaTabFinGiunti(ByRef cnn As SQLiteConnection)
        Dim sSql As String
        Dim cmd As SQLiteCommand

        'tabella giunti
        sSql = "CREATE TABLE finGiunti ("
        sSql = sSql & "IDfin INT DEFAULT 0,"
        ' tipo 1 rows belong to giuntoTrasp and tipo 2 rows to giuntoPann, as SalvaFinGiunti and
        ' ApriFinGiunti use them; bMiglio is kept only for tipo 1.
        sSql = sSql & "tipo TINYINT DEFAULT 0,"
        sSql = sSql & "psi DOUBLE DEFAULT 0,"
        sSql = sSql & "lungh DOUBLE DEFAULT 0,"
        sSql = sSql & "bMiglio TINYINT DEFAULT 0)"

        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try

    End Sub


    'creazione tabella pannelli finestre
    Private Shared Sub CreaTabPannelli(ByRef cnn As SQLiteConnection)
        Dim sSql As String
        Dim cmd As SQLiteCommand

        'tabella pannello
        sSql = "CREATE TABLE pannelli ("
        ' Older files lack area; SalvaFinPann adds it on its first failed update.
        sSql = sSql & "IDfin INT DEFAULT 0,"
        sSql = sSql & "descr VARCHAR(255),"
        sSql = sSql & "spess DOUBLE DEFAULT 0,"
        sSql = sSql & "massaSup DOUBLE DEFAULT 0,"
        sSql = sSql & "area DOUBLE DEFAULT 0,"
        sSql = sSql & "U DOUBLE DEFAULT 0)"

        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try
    End Sub


    'creazione tabella materiali pannelli finestre
    Private Shared Sub CreaTabPannMat(ByRef cnn As SQLiteConnection)
        Dim sSql As String
        Dim cmd As SQLiteCommand

        'tabella tipi materiale nei strati pannello
        sSql = "CREATE TABLE pannMat ("
        ' Each layer stores massaSup and res; ApriFinPann turns them back into Rho and Lambda by
        ' dividing with spess.
        sSql = sSql & "IDfin INT DEFAULT 0,"
        sSql = sSql & "nr INT DEFAULT 0,"
        sSql = sSql & "cat VARCHAR(10),"
        sSql = sSql & "descr VARCHAR(255),"
        sSql = sSql & "spess DOUBLE DEFAULT 0,"
        sSql = sSql & "massaSup DOUBLE DEFAULT 0,"
        sSql = sSql & "res DOUBLE DEFAULT 0,"
        sSql = sSql & "vent TINYINT DEFAULT 0,"
        sSql = sSql & "epsInt DOUBLE DEFAULT 0,"
        sSql = sSql & "epsEst DOUBLE DEFAULT 0,"
        sSql = sSql & "bUte TINYINT DEFAULT 0)"

        cmd = New SQLiteCommand(sSql, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Writes one window: a new finestre row for IDfin, then its frame, glazing, joints and panel
    ''' through the SalvaFin routines, in that order. Each of those first deletes its own rows for
    ''' IDfin. Columns missing from older files are handled as in SalvaParete: an UPDATE's Catch
    ''' adds the column and repeats the write.
    ''' </summary>
    Public Shared Sub SalvaFinestra(ByRef cnn As SQLiteConnection, ByRef fi As ClsFinestra, ByVal IDfin As Integer)
        Dim cmd As New SQLiteCommand(cnn)

        'tabella finestre
        With fi
            cmd.CommandText = "INSERT INTO finestre (IDfin,descr,area,Ff,U,eps,g) VALUES (" _
               & IDfin & ",'" _
               & Apo2(.descr) & "'," _
               & VirgPunto(.Area.ToString) & "," _
               & VirgPunto(.Ff.ToString) & "," _
               & VirgPunto(.U.ToString) & "," _
               & VirgPunto(.Eps.ToString) & "," _
               & VirgPunto(.trasp.G.ToString) & ")"
            Try
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                ' A missing table is created and the INSERT retried; other INSERT errors are
                ' dropped.
                If eGen.Message Like "*no such table*" Then
                    CreaTabFinestre(cnn)
                    cmd.ExecuteNonQuery()
                End If

            End Try
            cmd.CommandText = "UPDATE finestre SET tipoDato=" _
                & fi.TipoDato & " WHERE IDfin=" _
                & IDfin
            ' Files older than the tipoDato column keep the same value in bCalcU; ApriFinestra
            ' reads tipoDato first and falls back to bCalcU.
            Try
                'salva tipoDato solo nelle finestre esterne
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                'eccezione per aggiungere il campo se non esiste, per versioni precedenti 1.1.2 USE FORM CALC 1 e FORM CATAL
                cmd.CommandText = "UPDATE finestre SET bCalcU=" _
                    & fi.TipoDato & " WHERE IDfin=" _
                    & IDfin
                cmd.ExecuteNonQuery()
            End Try

            cmd.CommandText = "UPDATE finestre SET indSpess=" _
             & fi.IndSpess & ", indEps=" _
             & fi.IndEps & ", indGas=" _
             & fi.IndGas _
           & " WHERE IDfin=" _
           & IDfin
            ' This UPDATE has no Catch, so a failure propagates out of SalvaFinestra before the
            ' child tables are written.
            cmd.ExecuteNonQuery()

            ' Shutter values come from .oscur and screen values from .scherm; scherm.Fshut is
            ' stored in the rid column.
            cmd.CommandText = "UPDATE finestre SET tipoTapp=" _
               & .oscur.tipoTapp & ", perm=" _
               & .oscur.perm & ", deltaR=" _
               & VirgPunto(.oscur.DeltaR.ToString) & ", tipoTenda=" _
               & .scherm.Tipo & ", trasm=" _
               & .scherm.Btrasm & ", bEsterna=" _
               & .scherm.Besterna & ", rid=" _
               & VirgPunto(.scherm.Fshut.ToString) _
             & " WHERE IDfin=" _
             & IDfin
            cmd.ExecuteNonQuery()


            'campi gestione secondo calc Tau
            Try
                cmd.CommandText = "UPDATE finestre SET tipoCalcScherm=" & .scherm.TipoCalc & ", tau=" & VirgPunto(.scherm.Tau.ToString) & ", rho=" & VirgPunto(.scherm.Rho.ToString) & " WHERE IDfin=" & IDfin
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                ' The three screen columns are added in sequence without separate Trys, so if one
                ' already exists the remaining ALTERs and the retry are skipped, and the exception
                ' leaves SalvaFinestra.
                cmd.CommandText = "ALTER TABLE finestre ADD tipoCalcScherm TINYINT DEFAULT 0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "ALTER TABLE finestre ADD tau DOUBLE DEFAULT 0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "ALTER TABLE finestre ADD rho DOUBLE DEFAULT 0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE finestre SET tipoCalcScherm=0, tau=0, rho=0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE finestre SET tipoCalcScherm=" & .scherm.TipoCalc & ", tau=" & VirgPunto(.scherm.Tau.ToString) & ", rho=" & VirgPunto(.scherm.Rho.ToString) & " WHERE IDfin=" & IDfin
                cmd.ExecuteNonQuery()
            End Try

        End With

        With fi

            cmd.CommandText = "UPDATE finestre SET tipo=" _
                & .Tipo & ",opa=" _
                & .BOpa & ",Lw=" _
                & VirgPunto(.Lw.ToString) & ",Hw=" _
                & VirgPunto(.Hw.ToString) & ",Lg=" _
                & VirgPunto(.Lg.ToString) & ",Hg=" _
                & VirgPunto(.Hg.ToString) & ",Hg2=" _
                & VirgPunto(.Hg2.ToString) _
              & " WHERE IDfin=" _
              & IDfin
            Try
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                'eccezione per gestione campi geometrici
                AggGeomFin(cnn)
                cmd.ExecuteNonQuery()
            End Try

        End With

        'salva telaio
        SalvaFinTelaio(cnn, fi.telaio, IDfin)
        'salva trasparente
        SalvaFinTrasp(cnn, fi.trasp, IDfin)

        'salva giunti
        SalvaFinGiunti(cnn, fi, IDfin)

        'salva pannello
        SalvaFinPann(cnn, fi.pann, IDfin)

    End Sub


    ''' <summary>
    ''' Replaces a window's panel: the pannelli row and its pannMat layer rows for IDfin, with nr
    ''' counting from 1. The panel is a ClsParete, and each layer stores MassaSup and Res rather
    ''' than Rho and Lambda.
    ''' </summary>
    Private Shared Sub SalvaFinPann(ByRef cnn As SQLiteConnection, ByRef pann As ClsParete, ByVal IDfin As Integer)
        Dim cmd As New SQLiteCommand("DELETE FROM pannelli WHERE IDfin = " & IDfin, cnn)
        Dim mat As ClsMateriale

        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            ' After the table is created the DELETE is not repeated, since a new table has no rows
            ' to remove.
            If eGen.Message Like "*no such table*" Then
                CreaTabPannelli(cnn)
            End If
        End Try

        'tabella pannelli
        With pann
            cmd.CommandText = "INSERT INTO pannelli (IDfin,descr,spess,massaSup,U) VALUES (" _
                & IDfin & ",'" _
                & Apo2(.descr) & "'," _
                 & VirgPunto(.Spess.ToString) & "," _
                & VirgPunto(.MassaSup.ToString) & "," _
                & VirgPunto(.U.ToString) & ")"
            ' The INSERT leaves out area, which the next UPDATE sets from .AreaTot, adding the
            ' column first in older files.
            cmd.ExecuteNonQuery()
            Try
                cmd.CommandText = "UPDATE pannelli SET area=" _
               & VirgPunto(.AreaTot.ToString) & " WHERE IDfin=" _
               & IDfin
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                cmd.CommandText = "ALTER TABLE pannelli ADD area DOUBLE DEFAULT 0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE pannelli SET area=0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE pannelli SET area=" _
               & VirgPunto(.AreaTot.ToString) & " WHERE IDfin=" _
               & IDfin
                cmd.ExecuteNonQuery()
            End Try
        End With

        cmd.CommandText = "DELETE FROM pannMat WHERE IDfin = " & IDfin
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            If eGen.Message Like "*no such table*" Then
                CreaTabPannMat(cnn)
            End If
        End Try

        'tabella materiali pannello
        For i As Integer = 1 To pann.materiali.Count
            ' materiali is read by index: i runs from 1 to Count, and layer i - 1 is stored with
            ' nr i.
            mat = pann.materiali(i - 1)
            cmd.CommandText = "INSERT INTO pannMat (IDfin,nr,cat,descr,spess,massaSup,res,vent,epsInt,epsEst,bUte) VALUES (" _
                & IDfin & "," _
                & i & ",'" _
                & mat.cat & "','" _
                & Apo2(mat.descr) & "'," _
                & VirgPunto(mat.Spess.ToString) & "," _
                & VirgPunto(mat.MassaSup.ToString) & "," _
                & VirgPunto(mat.Res.ToString) & "," _
                & mat.Vent & "," _
                & VirgPunto(mat.EpsInt.ToString) & "," _
                & VirgPunto(mat.EpsEst.ToString) & "," _
                & mat.bUte & ")"
            cmd.ExecuteNonQuery()
        Next

    End Sub


    ''' <summary>
    ''' Replaces the joint rows of a window. BOpa decides which joints are stored: below 2 the
    ''' glazing joint is saved as tipo 1, above 0 the panel joint as tipo 2. BOpa 0 stores only tipo
    ''' 1, 1 stores both, and 2 stores only tipo 2.
    ''' </summary>
    Private Shared Sub SalvaFinGiunti(ByRef cnn As SQLiteConnection, ByRef fi As ClsFinestra, ByVal IDfin As Integer)
        Dim cmd As New SQLiteCommand("DELETE FROM finGiunti WHERE IDfin = " & IDfin, cnn)

        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            If eGen.Message Like "*no such table*" Then
                CreaTabFinGiunti(cnn)
            End If
        End Try
        'giunto trasparente
        If fi.BOpa < 2 Then
            Dim gi As clsGiunto = fi.giuntoTrasp
            cmd.CommandText = ("INSERT INTO finGiunti (IDfin,tipo,psi,lungh,bMiglio) VALUES (" _
                 & IDfin & "," _
                 & 1 & "," _
                 & VirgPunto(gi.psi.ToString) & "," _
                 & VirgPunto(gi.lungh.ToString) & "," _
                 & gi.bMiglio & ")")
            cmd.ExecuteNonQuery()
        End If
        'giunto pannello
        If fi.BOpa > 0 Then
            Dim gi As clsGiunto = fi.giuntoPann
            ' The panel joint row leaves out bMiglio, so it keeps the column default of 0;
            ' ApriFinGiunti reads bMiglio only for tipo 1.
            cmd.CommandText = ("INSERT INTO finGiunti (IDfin,tipo,psi,lungh) VALUES (" _
             & IDfin & "," _
             & 2 & "," _
             & VirgPunto(gi.psi.ToString) & "," _
             & VirgPunto(gi.lungh.ToString) & ")")
            cmd.ExecuteNonQuery()
        End If
    End Sub


    ''' <summary>
    ''' Replaces a window's glazing data: one finTrasp row, the panes in finVetri with nr 1 to
    ''' NrVetri, and the gaps in finInterc with nr 1 to NrVetri - 1. For NrVetri 3 that is three
    ''' panes and two gaps.
    ''' </summary>
    Private Shared Sub SalvaFinTrasp(ByRef cnn As SQLiteConnection, ByRef trasp As ClsTrasp, ByVal IDfin As Integer)
        Dim cmd As New SQLiteCommand("DELETE FROM finTrasp WHERE IDfin = " & IDfin, cnn)

        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            If eGen.Message Like "*no such table*" Then
                CreaTabFinTrasp(cnn)
            End If
        End Try

        With trasp
            ' The glazing area goes into Ag and its U into Ug, the columns ApriFinTrasp reads them
            ' from.
            cmd.CommandText = "INSERT INTO finTrasp (IDfin,nrVetri,incl,Ag,Ug) VALUES (" _
             & IDfin & "," _
             & .NrVetri & "," _
             & VirgPunto(.Incl.ToString) & "," _
             & VirgPunto(.Area.ToString) & "," _
             & VirgPunto(.U.ToString) & ")"
            cmd.ExecuteNonQuery()
            Try
                cmd.CommandText = "UPDATE finTrasp SET descr='" _
                  & Apo2(.descr) & "' WHERE IDfin=" _
                  & IDfin
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                cmd.CommandText = "ALTER TABLE finTrasp ADD descr TEXT DEFAULT ''"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE finTrasp SET descr=''"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE finTrasp SET descr='" _
                  & Apo2(.descr) & "' WHERE IDfin=" _
                  & IDfin
                cmd.ExecuteNonQuery()
            End Try
            Try
                'campo g
                cmd.CommandText = "UPDATE finTrasp SET g=" _
                    & VirgPunto(.G.ToString) & " WHERE IDfin=" _
                    & IDfin
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                ' Adding g does not reset other rows; they keep the column default of 0.
                cmd.CommandText = "ALTER TABLE finTrasp ADD g DOUBLE DEFAULT 0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE finTrasp SET g=" _
                    & VirgPunto(.G.ToString) & " WHERE IDfin=" _
                    & IDfin
                cmd.ExecuteNonQuery()
            End Try
            'campi numeriche bCalc 
            Try
                cmd.CommandText = "UPDATE finTrasp SET bCalcU=" _
                    & .bCalcU.ToString & ", bCalcG=" _
                    & .bCalcG.ToString & " WHERE IDfin=" _
                    & IDfin
                cmd.ExecuteNonQuery()
            Catch eGen As Exception
                ' Both bCalc columns are added with default 1, and existing rows are set to 1
                ' before this window's flags are written.
                cmd.CommandText = "ALTER TABLE finTrasp ADD bCalcU TINYINT DEFAULT 1"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "ALTER TABLE finTrasp ADD bCalcG TINYINT DEFAULT 1"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE finTrasp SET bCalcU=1, bCalcG=1"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE finTrasp SET bCalcU=" _
                    & .bCalcU.ToString & ", bCalcG=" _
                    & .bCalcG.ToString & " WHERE IDfin=" _
                    & IDfin
                cmd.ExecuteNonQuery()
            End Try
        End With

        cmd.CommandText = "DELETE FROM finVetri WHERE IDfin = " & IDfin
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            If eGen.Message Like "*no such table*" Then
                CreaTabFinVetri(cnn)
            End If
        End Try
        With trasp
            ' trasp.Item(i) is indexed from 1, matching the nr stored here and the trasp(nr)
            ' lookups in ApriFinTrasp and ApriFinestraMdb.
            For i As Integer = 1 To .NrVetri
                With .Item(i)
                    cmd.CommandText = "INSERT INTO finVetri (IDfin,nr,descr,spess,lambda,tau,rho) VALUES (" _
                   & IDfin & "," _
                   & i & ",'" _
                   & Apo2(.descr) & "'," _
                   & VirgPunto(.spess.ToString) & "," _
                   & VirgPunto(.lambda.ToString) & "," _
                   & VirgPunto(.tau.ToString) & "," _
                   & VirgPunto(.rho.ToString) & ")"
                    cmd.ExecuteNonQuery()
                    Try
                        cmd.CommandText = "UPDATE finVetri SET epsEst=" _
                    & VirgPunto(.epsEst.ToString) & ",epsInt=" _
                    & VirgPunto(.epsInt.ToString) & " WHERE IDfin=" _
                    & IDfin & " AND nr=" & i
                        cmd.ExecuteNonQuery()
                    Catch eGen As Exception
                        ' Each emissivity column is added in its own Try, so a file that has one
                        ' of them still gets the other.
                        Try
                            cmd.CommandText = "ALTER TABLE finVetri ADD epsEst DOUBLE DEFAULT 0.837"
                            cmd.ExecuteNonQuery()
                        Catch
                        End Try
                        Try
                            cmd.CommandText = "ALTER TABLE finVetri ADD epsInt DOUBLE DEFAULT 0.837"
                            cmd.ExecuteNonQuery()
                        Catch
                        End Try

                        ' After the migration every pane row of every window is set to 0.837, and
                        ' then this pane's values are stored.
                        cmd.CommandText = "UPDATE finVetri SET epsEst=0.837,epsInt=0.837"
                        cmd.ExecuteNonQuery()

                        cmd.CommandText = "UPDATE finVetri SET epsEst=" _
                         & VirgPunto(.epsEst.ToString) & ",epsInt=" _
                         & VirgPunto(.epsInt.ToString) & " WHERE IDfin=" _
                         & IDfin & " AND nr=" & i
                        cmd.ExecuteNonQuery()
                    End Try

                End With
            Next
        End With

        cmd.CommandText = "DELETE FROM finInterc WHERE IDfin = " & IDfin
        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            If eGen.Message Like "*no such table*" Then
                CreaTabFinInterc(cnn)
                cmd.ExecuteNonQuery()
            End If
        End Try

        With trasp
            'intercapedini gas
            For i As Integer = 1 To .NrVetri - 1
                ' IntGas is read with indexes 1 to NrVetri - 1, the same nr that ApriFinTrasp uses
                ' to place gaps back.
                Dim ig As clsIntercGas = .IntGas(i)
                cmd.CommandText = "INSERT INTO finInterc (IDfin,nr,IDgas,spess,R) VALUES (" _
                    & IDfin & "," _
                    & i & "," _
                    & ig.IDgas & "," _
                    & VirgPunto(ig.spess.ToString) & "," _
                    & VirgPunto(ig.R.ToString) & ")"
                cmd.ExecuteNonQuery()
            Next
        End With

    End Sub


    ''' <summary>
    ''' Replaces a window's frame row: it deletes the row, inserts one with only IDfin, and fills
    ''' the rest with UPDATEs. The columns map as mat from indMat, AprE from Afe, AprI from Afi,
    ''' AsvE from Afde, AsvI from Afdi, Af from area and Uf from U; ApriFinTelai reads them back the
    ''' same way.
    ''' </summary>
    Private Shared Sub SalvaFinTelaio(ByRef cnn As SQLiteConnection, ByRef tel As clsTelaio, ByVal IDfin As Integer)
        Dim cmd As New SQLiteCommand("DELETE FROM finTelai WHERE IDfin = " & IDfin, cnn)

        Try
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            If eGen.Message Like "*no such table*" Then
                CreaTabFinTelai(cnn)
            End If
        End Try

        ' The row is created with IDfin alone, so that the UPDATEs below, all keyed on IDfin, have
        ' a row to change.
        cmd.CommandText = "INSERT INTO finTelai (IDfin) VALUES (" & IDfin & ")"
        cmd.ExecuteNonQuery()

        Try
            cmd.CommandText = "UPDATE finTelai SET descr='" & Apo2(tel.descr) & "' WHERE IDfin=" & IDfin
            cmd.ExecuteNonQuery()
        Catch eGen As Exception
            cmd.CommandText = "ALTER TABLE finTelai ADD descr TEXT DEFAULT ''"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE finTelai SET descr='' "
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE finTelai SET descr='" & Apo2(tel.descr) & "' WHERE IDfin=" & IDfin
            cmd.ExecuteNonQuery()
        End Try

        'valori telai (un singolo telaio)
        With tel
            cmd.CommandText = "UPDATE finTelai SET mat = " _
            & .indMat & ", spess = " _
            & VirgPunto(.spess.ToString) & ", AprE = " _
            & VirgPunto(.Afe.ToString) & ", AprI = " _
            & VirgPunto(.Afi.ToString) & ", AsvE = " _
            & VirgPunto(.Afde.ToString) & ", AsvI = " _
            & VirgPunto(.Afdi.ToString) & ", Af= " _
            & VirgPunto(.area.ToString) & ", Uf = " _
            & VirgPunto(.U.ToString) & " WHERE IDfin = " _
            & IDfin
            ' This UPDATE has no Catch; tipoMat and tipoDato are written separately below, because
            ' older files may lack them.
            cmd.ExecuteNonQuery()
            'gestione tipo materiale fino alla versione ute 2.1.10
            'tipoDato e tipoMat
            Try
                cmd.CommandText = "UPDATE finTelai SET tipoMat = " _
            & .tipoMat & " WHERE IDfin = " _
            & IDfin
                cmd.ExecuteNonQuery()
            Catch eGen1 As Exception
                cmd.CommandText = "ALTER TABLE finTelai ADD tipoMat TINYINT DEFAULT 0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE finTelai SET tipoMat = 0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE finTelai SET tipoMat = " _
             & .tipoMat & " WHERE IDfin = " _
             & IDfin
                cmd.ExecuteNonQuery()
            End Try
            'gestione tipo dato fino alla versione ute 2.1.10
            'tipoDato e tipoMat
            Try
                cmd.CommandText = "UPDATE finTelai SET tipoDato = " _
            & .tipoDato & " WHERE IDfin = " _
            & IDfin
                cmd.ExecuteNonQuery()
            Catch eGen1 As Exception
                cmd.CommandText = "ALTER TABLE finTelai ADD tipoDato TINYINT DEFAULT 0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE finTelai SET tipoDato = 0"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE finTelai SET tipoDato = " _
             & .tipoDato & " WHERE IDfin = " _
             & IDfin
                cmd.ExecuteNonQuery()
            End Try

        End With

    End Sub


    ''' <summary>
    ''' Fills a ClsFinestra from an Access file through OleDb. That layout keys every table on ID
    ''' rather than IDfin, and names some columns differently from the SQLite tables: the window
    ''' area is Aw, the gas column is gas, the layer description is nome and the panel layer
    ''' resistance is Res. Unlike ApriFinestra, it does not call CalcFw or CalcUcorr.
    ''' </summary>
    Public Shared Sub ApriFinestraMdb(ByRef fin As ClsFinestra, ByVal ID As Integer, ByRef cnn As OleDbConnection)
        Dim cmd As New OleDbCommand("SELECT * FROM finestre WHERE ID = " & ID, cnn)
        Dim rd As OleDbDataReader

        'apertura database principale may = database da modificare
        rd = cmd.ExecuteReader
        ' Read is not checked, so with no window row for this ID the first field read throws to
        ' the caller.
        rd.Read()
        With fin
            .descr = rd("descr").ToString
            Try
                ' The seven geometry fields share one Try, so a file lacking one of them stops the
                ' block at that field, and the rest keep their previous values.
                .Tipo = rd("tipo")
                .BOpa = rd("opa")
                .Lw = rd("Lw")
                .Hw = rd("Hw")
                .Lg = rd("Lg")
                .Hg = rd("Hg")
                .Hg2 = rd("Hg2")
            Catch eGen As Exception

            End Try
            .Area = rd("Aw")
            .U = rd("U")
        End With
        rd.Close()

        'apertura telaio
        cmd.CommandText = "SELECT * FROM finTelai WHERE ID = " & ID
        rd = cmd.ExecuteReader
        If rd.HasRows = True Then
            rd.Read()
            With fin.telaio
                .indMat = rd("mat")
                Try
                    .tipoDato = rd("tipoMat")
                Catch eGen As Exception

                End Try
                .spess = rd("spess")
                .Afe = rd("AprE")
                .Afi = rd("AprI")
                .Afde = rd("AsvE")
                .Afdi = rd("AsvI")
                .U = rd("Uf")
            End With
        End If
        rd.Close()

        'apertura ColVetro
        cmd.CommandText = "SELECT * FROM finVetri WHERE ID = " & ID & " ORDER BY nr"
        rd = cmd.ExecuteReader
        'apertura database principale may = database da modificare
        While rd.Read
            ' trasp is indexed by the nr column, so each pane lands at the position it was
            ' numbered with.
            With fin.trasp(rd("nr"))
                .descr = rd("descr").ToString
                .spess = rd("spess")
                .lambda = rd("lambda")
                Try
                    .epsInt = rd("epsInt")
                    .epsEst = rd("epsEst")
                Catch eGen As Exception
                    ' Layouts with a single eps column give both faces the same emissivity.
                    .epsInt = rd("eps")
                    .epsEst = rd("eps")
                End Try
                .tau = rd("tau")
                .rho = rd("rho")
            End With
        End While
        rd.Close()

        'apertura ColInterc
        cmd.CommandText = "SELECT * FROM finInterc WHERE ID = " & ID & " ORDER BY nr"
        rd = cmd.ExecuteReader
        'apertura database principale may = database da modificare
        While rd.Read
            With fin.trasp.IntGas(rd("nr"))
                .IDgas = rd("gas")
                .spess = rd("spess")
                .R = rd("R")
            End With
        End While
        rd.Close()

        'apertura dati trasparente
        cmd.CommandText = "SELECT * FROM finTrasp WHERE ID = " & ID
        rd = cmd.ExecuteReader
        If rd.HasRows = True Then
            rd.Read()
            With fin.trasp
                .NrVetri = rd("nrVetri")
                .Incl = rd("incl")
                .U = rd("Ug")
            End With
        End If
        rd.Close()


        'apertura dati giunto
        cmd.CommandText = "SELECT * FROM finGiunti WHERE ID = " & ID
        rd = cmd.ExecuteReader
        'apertura database principale may = database da modificare
        While rd.Read
            Dim g As clsGiunto
            ' tipo 2 rows fill giuntoPann and any other tipo fills giuntoTrasp; bMiglio is read
            ' only for tipo 1.
            If CDbl(rd("tipo")) = 2 Then
                g = fin.giuntoPann
            Else
                g = fin.giuntoTrasp
            End If
            With g
                If CInt(rd("tipo")) = 1 Then
                    .bMiglio = rd("bMiglio")
                End If
                .psi = rd("psi")
                .lungh = rd("lungh")
            End With

        End While
        rd.Close()

        'apertura pannello
        cmd.CommandText = "SELECT * FROM pannelli WHERE ID = " & ID
        rd = cmd.ExecuteReader
        If rd.HasRows = True Then
            rd.Read()
            With fin.pann
                .descr = rd("descr").ToString
                .U = rd("U")
            End With
        End If
        rd.Close()

        'apertura database principale may = database da modificare
        cmd.CommandText = "SELECT * FROM pannMat WHERE ID = " & ID & " ORDER BY nr"
        rd = cmd.ExecuteReader
        While rd.Read
            Dim mat As New ClsMateriale
            mat.cat = rd("cat").ToString
            mat.descr = rd("nome").ToString
            mat.Spess = rd("spess")
            ' Density is derived as massaSup / spess, and for non-INA layers Lambda as spess /
            ' Res. For example, spess 0.02 with massaSup 10 gives Rho 500, and with Res 0.5 gives
            ' Lambda 0.04.
            mat.Rho = rd("massaSup") / rd("spess")
            If mat.cat = "INA" Then
                mat.Vent = rd("Vent")
                mat.EpsEst = rd("epsEst") 'emis est
                mat.EpsInt = rd("epsInt") 'emis int
            Else
                mat.Lambda = rd("spess") / rd("Res")
            End If
            mat.bUte = rd("bUte")

            ' Layers are appended to fin.pann.materiali, which is not cleared first.
            fin.pann.materiali.Add(mat)
        End While
        rd.Close()

    End Sub


    ''' <summary>
    ''' Loads one window saved by SalvaFinestra from SQLite, then recomputes derived values. Frame
    ''' and glazing are read before CalcFw runs, and joints and panel before CalcUcorr. Columns that
    ''' older files may lack are read inside Try blocks, with tipoDato falling back to bCalcU.
    ''' </summary>
    Public Shared Sub ApriFinestra(ByRef fin As ClsFinestra, ByVal ID As Integer, ByRef cnn As SQLiteConnection)
        Dim cmd As New SQLiteCommand("SELECT * FROM finestre WHERE IDfin = " & ID, cnn)
        Dim rd As SQLiteDataReader

        rd = cmd.ExecuteReader
        ' No row for this IDfin makes the descr read throw, because the result of Read is ignored.
        rd.Read()
        With fin
            .descr = rd("descr").ToString
            ' If a geometry column is missing, the block stops there and the remaining geometry
            ' fields keep their previous values.
            Try
                .Tipo = rd("tipo")
                .BOpa = rd("opa")
                .Lw = rd("Lw")
                .Hw = rd("Hw")
                .Lg = rd("Lg")
                .Hg = rd("Hg")
                .Hg2 = rd("Hg2")
            Catch eGen As Exception

            End Try
            .Area = rd("area")
            Try
                .TipoDato = rd("tipoDato")
            Catch eGen As Exception
                .TipoDato = rd("bCalcU") 'prior 1.1.2
            End Try

            .IndSpess = rd("indSpess")
            .IndEps = rd("indEps")
            .IndGas = rd("indGas")
            .Ff = rd("Ff")
            .U = rd("U")
            .Eps = rd("eps")
            .oscur.tipoTapp = rd("tipoTapp")
            .oscur.perm = rd("perm")
            .oscur.DeltaR = rd("deltaR")
            .scherm.Tipo = rd("tipoTenda")
            .scherm.Btrasm = rd("trasm")
            .scherm.Besterna = rd("bEsterna")
            Try
                .scherm.TipoCalc = rd("tipoCalcScherm")
                .scherm.Tau = rd("tau")
                .scherm.Rho = rd("rho")
            Catch eGen As Exception
                'prior 1.1.9
            End Try
            ' Fshut comes from rid, the column SalvaFinestra writes it to.
            .scherm.Fshut = rd("rid")
        End With

        rd.Close()

        'apertura telaio
        ApriFinTelai(cnn, fin.telaio, ID)
        'apertura trasparente
        ApriFinTrasp(cnn, fin.trasp, ID)

        'calcolo fw
        fin.CalcFw()
        'apertura giunto
        ApriFinGiunti(cnn, fin, ID)
        'apertura pannello
        ApriFinPann(cnn, fin.pann, ID)

        'calcolo u corretto
        fin.CalcUcorr()

    End Sub


    ''' <summary>
    ''' Reads back what SalvaFinPann writes: the pannelli row and the pannMat layers in nr order. A
    ''' missing table or row leaves the panel as it was.
    ''' </summary>
    Private Shared Sub ApriFinPann(ByRef cnn As SQLiteConnection, ByRef pann As ClsParete, ByVal ID As Integer)
        Try
            Dim cmd As New SQLiteCommand("SELECT * FROM pannelli WHERE IDfin = @IDfin", cnn)
            cmd.Parameters.AddWithValue("@IDfin", ID)
            Dim rd As SQLiteDataReader

            rd = cmd.ExecuteReader
            If rd.HasRows = True Then
                rd.Read()
                With pann
                    .descr = rd("descr").ToString
                    ' spess, massaSup, U and area are required here; a missing area column raises
                    ' into the outer Catch after descr, Spess, MassaSup and U have been set.
                    .Spess = rd("spess")
                    .MassaSup = rd("massaSup")
                    .U = rd("U")
                    .Item(0) = rd("area")
                End With
            End If
            rd.Close()

            cmd.CommandText = "SELECT * FROM pannMat WHERE IDfin = @IDfin ORDER BY nr"
            rd = cmd.ExecuteReader
            While rd.Read
                Dim mat As New ClsMateriale
                mat.cat = rd("cat").ToString
                mat.descr = rd("descr").ToString
                mat.Spess = rd("spess")
                ' Same conversion as in ApriFinestraMdb: Rho from massaSup / spess and, except for
                ' INA layers, Lambda from spess / res.
                mat.Rho = rd("massaSup") / rd("spess")
                If mat.cat = "INA" Then
                    mat.Vent = rd("vent")
                    mat.EpsEst = rd("epsEst")
                    mat.EpsInt = rd("epsInt")
                Else
                    mat.Lambda = rd("spess") / rd("res")
                End If
                mat.bUte = rd("bUte")
                ' Layers are appended; pann.materiali is not cleared here.
                pann.materiali.Add(mat)
            End While
            rd.Close()
        Catch eGen As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Reads the joint rows saved by SalvaFinGiunti. A tipo 2 row fills giuntoPann and any other
    ''' fills giuntoTrasp, with bMiglio read only for tipo 1. A missing table or column ends the
    ''' loop quietly, keeping what was already read.
    ''' </summary>
    Private Shared Sub ApriFinGiunti(ByRef cnn As SQLiteConnection, ByRef fin As ClsFinestra, ByVal ID As Integer)
        Try
            Dim cmd As New SQLiteCommand("SELECT * FROM finGiunti WHERE IDfin = " & ID, cnn)
            Dim rd As SQLiteDataReader

            rd = cmd.ExecuteReader
            'apertura dati giunto
            While rd.Read

                Dim gi As clsGiunto
                If CInt(rd("tipo")) = 2 Then
                    gi = fin.giuntoPann
                Else
                    gi = fin.giuntoTrasp
                End If
                With gi
                    If CInt(rd("tipo")) = 1 Then
                        .bMiglio = rd("bMiglio")
                    End If
                    .psi = rd("psi")
                    .lungh = rd("lungh")
                End With
            End While
            rd.Close()
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Reads the panes, gaps and glazing row saved by SalvaFinTrasp, each part in its own Try, so a
    ''' failure in one part does not stop the others. Panes and gaps are placed by their nr column
    ''' through the 1-based indexers of trasp.
    ''' </summary>
    Private Shared Sub ApriFinTrasp(ByRef cnn As SQLiteConnection, ByRef trasp As ClsTrasp, ByVal ID As Integer)
        Dim cmd As New SQLiteCommand("", cnn)
        Dim rd As SQLiteDataReader

        'apertura composizione vetrata
        Try
            cmd.CommandText = "SELECT * FROM finVetri WHERE IDfin = " & ID & " ORDER BY nr"
            rd = cmd.ExecuteReader
            While rd.Read
                With trasp(rd("nr"))
                    .descr = rd("descr").ToString
                    .spess = rd("spess")
                    .lambda = rd("lambda")
                    Try
                        .epsInt = rd("epsInt")
                        .epsEst = rd("epsEst")
                    Catch
                        ' Files with a single eps column give both faces the same value.
                        .epsInt = rd("eps")
                        .epsEst = rd("eps")
                    End Try
                    .tau = rd("tau")
                    .rho = rd("rho")
                End With
            End While
            rd.Close()
        Catch eGen As Exception

        End Try

        Try
            'apertura ColInterc
            cmd.CommandText = "SELECT * FROM finInterc WHERE IDfin = " & ID & " ORDER BY nr"
            rd = cmd.ExecuteReader
            'apertura database principale may = database da modificare
            While rd.Read
                With trasp.IntGas(rd("nr"))
                    .IDgas = rd("IDgas")
                    .spess = rd("spess")
                    .R = rd("R")
                End With
            End While
            rd.Close()
        Catch eGen As Exception

        End Try


        'apertura dati trasparente
        Try
            cmd.CommandText = "SELECT * FROM finTrasp WHERE IDfin = " & ID
            rd = cmd.ExecuteReader
            If rd.HasRows = True Then
                rd.Read()
                With trasp
                    Try
                        .descr = rd("descr").ToString
                    Catch
                    End Try
                    Try
                        .bCalcG = rd("bCalcG")
                        .bCalcU = rd("bCalcU")
                    Catch
                    End Try
                    .NrVetri = rd("nrVetri")
                    .Incl = rd("incl")

                    .G = rd("g")
                    .U = rd("Ug")
                    ' Ag is taken only when positive, so a stored 0 keeps the area already in
                    ' trasp.
                    If CDbl(rd("Ag")) > 0 Then
                        .Area = rd("Ag")
                    End If
                End With
            End If
            rd.Close()

        Catch eGen As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Reads the frame row saved by SalvaFinTelaio. descr, tipoMat and tipoDato are optional and
    ''' the rest are required; any other failure is swallowed, and the fields read before it keep
    ''' their new values.
    ''' </summary>
    Private Shared Sub ApriFinTelai(ByRef cnn As SQLiteConnection, ByRef tel As clsTelaio, ByVal ID As Integer)
        Try
            Dim cmd As New SQLiteCommand("SELECT * FROM finTelai WHERE IDfin = " & ID, cnn)
            Dim rd As SQLiteDataReader

            rd = cmd.ExecuteReader
            'apertura dati telaio
            If rd.HasRows = True Then
                rd.Read()
                With tel
                    Try
                        .descr = rd("descr").ToString
                    Catch
                    End Try

                    .indMat = rd("mat")
                    Try
                        .tipoMat = rd("tipoMat")
                    Catch eGen As Exception

                    End Try
                    Try
                        .tipoDato = rd("tipoDato")
                    Catch eGen As Exception
                    End Try
                    .spess = rd("spess")
                    .area = rd("Af") 'area telaio + vetro
                    .Afe = rd("AprE")
                    .Afi = rd("AprI")
                    .Afde = rd("AsvE")
                    .Afdi = rd("AsvI")
                    .U = rd("Uf")
                End With
            End If
            rd.Close()

        Catch eGen As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Creates the anagr table. The statement has no Try, so a file that already has the table
    ''' makes the call raise to its caller.
    ''' </summary>
    Public Shared Sub CreaTabAnagr(ByRef cnn As SQLiteConnection)
        Dim sSql As String

        sSql = "CREATE TABLE anagr ("
        sSql = sSql & "ID INTEGER DEFAULT (0),"
        sSql = sSql & "committente TEXT,"
        sSql = sSql & "indirizzo TEXT,"
        sSql = sSql & "telefono TEXT,"
        sSql = sSql & "email TEXT,"
        sSql = sSql & "esecutore TEXT,"
        sSql = sSql & "commento TEXT)"

        Dim cmd As New SQLiteCommand(sSql, cnn)

        cmd.ExecuteNonQuery()
    End Sub


    ''' <summary>
    ''' Creates prog with defaults such as Tint 20, PhiI 65 and ricAria 0.3, the same figures
    ''' condint uses. Like CreaTabAnagr, it raises when the table already exists.
    ''' </summary>
    Public Shared Sub CreaTabProg(ByRef cnn As SQLiteConnection)
        Dim sSql As String

        sSql = "CREATE TABLE prog ("
        sSql = sSql & "descr TEXT,"
        sSql = sSql & "IDprov INTEGER DEFAULT (0),"
        sSql = sSql & "IDcom INTEGER DEFAULT (0),"
        sSql = sSql & "alt DOUBLE DEFAULT (0),"
        sSql = sSql & "tipoCondInt TINYINT DEFAULT (1),"
        sSql = sSql & "indClass TINYINT DEFAULT (0),"
        sSql = sSql & "Tint DOUBLE DEFAULT (20),"
        sSql = sSql & "PhiI DOUBLE DEFAULT (65),"
        sSql = sSql & "prodVap DOUBLE DEFAULT (0.25),"
        sSql = sSql & "ricAria DOUBLE DEFAULT (0.3),"
        sSql = sSql & "vol DOUBLE DEFAULT (0))"


        Dim cmd As New SQLiteCommand(sSql, cnn)

        cmd.ExecuteNonQuery()
    End Sub


End Class

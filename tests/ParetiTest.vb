Imports System.Data.SQLite
Imports System.IO

''' <summary>
''' Walls, materials and ground records in the user database, materials
''' from the norm catalogue of DATI/zenvozo.db and from Access catalogues.
''' </summary>
Public Class ParetiTest
    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so ImpostaDB runs before each one;
    ''' every test afterwards uses ZenvozoIO.connUte or ZenvozoIO.conn as already usable connections
    ''' without opening them itself.
    ''' </summary>
    Public Sub New()
        ZenvozoIO.ImpostaDB()
    End Sub

    ''' <summary>
    ''' The first row of a query, its values as invariant text.
    ''' </summary>
    Private Function Riga(ByVal cnn As SQLiteConnection, ByVal sql As String) As String()
        ' Reads only the first row and fails the test, with the query as the message, when there
        ' is none. Every value is turned into invariant text so decimals compare as "0.32" on any
        ' machine locale, and a NULL column becomes an empty string.
        Using rd As SQLiteDataReader = New SQLiteCommand(sql, cnn).ExecuteReader
            Assert.True(rd.Read, sql)
            ' VB arrays take an upper bound, so FieldCount - 1 gives one slot per column.
            Dim valori(rd.FieldCount - 1) As String
            For i As Integer = 0 To rd.FieldCount - 1
                valori(i) = Convert.ToString(rd(i), Globalization.CultureInfo.InvariantCulture)
            Next
            Return valori
        End Using
    End Function

    ''' <summary>
    ''' Runs a statement that returns no rows, such as setting up tables and rows.
    ''' </summary>
    Private Sub Esegui(ByVal cnn As SQLiteConnection, ByVal sql As String)
        Dim cmd As New SQLiteCommand(sql, cnn)
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Builds one layer with C fixed at 1000 and Mu at 10; tests that check those values set them
    ''' again afterwards.
    ''' </summary>
    Private Function Strato(ByVal cat As String, ByVal descr As String, ByVal spess As Double, ByVal lambda As Double, ByVal rho As Double) As ClsMateriale
        Return New ClsMateriale With {.cat = cat, .descr = descr, .Spess = spess, .Lambda = lambda, .Rho = rho, .C = 1000, .Mu = 10}
    End Function

    <Fact>
    Public Sub SalvaParete()
        ' Every field that the query below reads back is set to a different value, so a swapped
        ' column would show up in the comparison.
        Dim pa As New ClsParete(Nothing)
        With pa
            .descr = "Muro dell'ingresso" : .cat = "Parete" : .Orient = 1 : .tipoDato = 1
            .Spess = 0.32 : .MassaSup = 260 : .U = 0.35 : .azienda = "Ditta" : .file = "muro.xml"
            .Yie = 0.1 : .YieEst = 0.2 : .bIrr = 0 : .bChius = 1 : .BsupE = 3 : .BsupI = 1
            .indDB = 2 : .indSpess = 1
        End With
        ' The default indexed property takes values by index; the saved areaTot is their sum, 10 +
        ' 5 = 15.
        pa(1) = 10
        pa(3) = 5
        pa.materiali.Add(Strato("INT", "Intonaco", 0.02, 0.7, 1400))
        pa.materiali.Add(Strato("MUR", "Laterizio", 0.3, 0.25, 800))
        ' Only the second layer gets an ID, so the saved IDmat reads 7 for it and 0 for the first
        ' layer.
        pa.materiali(1).ID = 7
        pa.materiali(1).areaVent = 0.01
        pa.condSup.controTerra.P = 12
        ZenvozoIO.SalvaParete(ZenvozoIO.connUte, pa, 1)
        ' The category is not stored as given: "Parete" is written as "TPU".
        Dim r() As String = Riga(ZenvozoIO.connUte, "SELECT tipoDato, descr, orient, spess, massaSup, U, areaTot, azienda, file, YieH, YieC, bIrr, bChius, bSupE, bSupI, indDB, indSpess, cat FROM pareti WHERE IDpar = 1")
        Assert.Equal({"1", "Muro dell'ingresso", "1", "0.32", "260", "0.35", "15", "Ditta", "muro.xml", "0.1", "0.2", "0", "1", "3", "1", "2", "1", "TPU"}, r)
        ' The layers in order.
        r = Riga(ZenvozoIO.connUte, "SELECT group_concat(cat || ':' || descr || ':' || lambda || ':' || IDmat || ':' || areaVent, '|') FROM (SELECT * FROM paretiMat WHERE IDpar = 1 ORDER BY nr)")
        ' SQLite does the concatenation itself, so the first layer's zero areaVent appears as its
        ' own real text "0.0", not as "0".
        Assert.Equal("INT:Intonaco:0.7:0:0.0|MUR:Laterizio:0.25:7:0.01", r(0))
        Assert.Equal("12", Riga(ZenvozoIO.connUte, "SELECT P FROM controterra WHERE IDpar = 1")(0))
        ' Saved again, the layers are replaced.
        pa.materiali.RemoveAt(0)
        ' After the first layer is removed, the wall is saved again under the same IDpar. The
        ' counts below show that paretiMat and controterra for that wall end with one row each, so
        ' saving replaces the rows instead of adding to them.
        ZenvozoIO.SalvaParete(ZenvozoIO.connUte, pa, 1)
        Assert.Equal("1", Riga(ZenvozoIO.connUte, "SELECT count(*) FROM paretiMat WHERE IDpar = 1")(0))
        Assert.Equal("1", Riga(ZenvozoIO.connUte, "SELECT count(*) FROM controterra WHERE IDpar = 1")(0))
    End Sub

    ''' <summary>
    ''' Saves a wall of category cat with every acoustic value set and gives back cat, Rw, Lnw and
    ''' datoAdd as written.
    ''' </summary>
    Private Function Acustica(ByVal IDpar As Integer, ByVal cat As String, ByVal orient As Integer, ByVal tipoDeltaR As Byte) As String()
        ' Only cat and orient differ between calls. Every acoustic value is nonzero, so the
        ' returned row shows which value each category writes into Rw, Lnw and datoAdd.
        Dim pa As New ClsParete(Nothing)
        pa.cat = cat
        pa.Orient = orient
        With pa.acu
            .Rw = 50 : .Lnw = 60 : .DeltaLw = 20 : .DeltaRw = 5 : .RigDin = 30
            .TipoDeltaL = 1 : .TipoDeltaR = tipoDeltaR : .descrMatRes = "Gomma"
        End With
        ' The indexed value 7 comes back as datoAdd only for the "ASMA" category.
        pa.acu(0) = 7
        ZenvozoIO.SalvaParete(ZenvozoIO.connUte, pa, IDpar)
        Return Riga(ZenvozoIO.connUte, "SELECT cat, Rw, Lnw, datoAdd FROM pareti WHERE IDpar = " & IDpar)
    End Function

    <Fact>
    Public Sub AcusticaPerCategoria()
        ' The category is resolved from cat and, when cat is empty, from orient. "Parete" and an
        ' empty cat with orient 2 give TPU, while "Solaio" and an empty cat with orient 0 give
        ' TSU. In each of these cases Rw 50 and Lnw 60 are stored as set, with datoAdd 0.
        Assert.Equal({"TPU", "50", "60", "0"}, Acustica(11, "Parete", 0, 0))
        Assert.Equal({"TSU", "50", "60", "0"}, Acustica(12, "Solaio", 1, 0))
        Assert.Equal({"TPU", "50", "60", "0"}, Acustica(13, "", 2, 0))
        Assert.Equal({"TSU", "50", "60", "0"}, Acustica(14, "", 0, 0))
        ' Movable walls: Rw holds DeltaRw; ...MU and ...MA put DeltaLw in Lnw, ...M leaves it.
        Assert.Equal({"AMU", "5", "20", "30"}, Acustica(15, "AMU", 0, 2))
        ' With TipoDeltaR 2, ASMA stores Rw 5 (DeltaRw), Lnw 20 (DeltaLw) and datoAdd 7 (acu(0)).
        ' AMU stores RigDin 30 in datoAdd instead.
        Assert.Equal({"ASMA", "5", "20", "7"}, Acustica(16, "ASMA", 0, 2))
        ' ASM with TipoDeltaR 0 still stores DeltaRw 5 in Rw, but Lnw reads 0 and datoAdd takes
        ' RigDin 30.
        Assert.Equal({"ASM", "5", "0", "30"}, Acustica(17, "ASM", 0, 0))
        ' The remaining acoustic settings of wall 16 are stored alongside: TipoDeltaL, TipoDeltaR
        ' and the description of the resilient material.
        Assert.Equal({"1", "2", "Gomma"}, Riga(ZenvozoIO.connUte, "SELECT tipoDeltaL, tipoDeltaR, descrMatRes FROM pareti WHERE IDpar = 16"))
    End Sub

    <Fact>
    Public Sub PareteTabellaVecchia()
        ' A user database of an older version: pareti has only its first columns.
        Using cnn As New SQLiteConnection("Data Source=:memory:")
            cnn.Open()
            ' The table lacks azienda, cat, descrDett, datoAdd and the other later columns, yet
            ' they are read back after the save, so SalvaParete must add them before it writes.
            Esegui(cnn, "CREATE TABLE pareti (IDpar, tipoDato, descr, orient, spess, massaSup, U, indPte, areaTot, chiInt, chiEst, indCol, alpha, eps, indDB, indSpess)")
            ' paretiMat here has no descrMulti or IDmat column; the check at the end shows the
            ' save adds both.
            Esegui(cnn, "CREATE TABLE paretiMat (IDPar, nr, cat, descr, spess, lambda, rho, c, mu, epsInt, epsEst, vent, bUte)")
            Esegui(cnn, "INSERT INTO pareti (IDpar, descr) VALUES (1, 'vecchia')")
            Dim pa As New ClsParete(Nothing)
            pa.cat = "AMU"
            pa.descrDett = "Dettaglio"
            pa.azienda = "Ditta"
            pa.acu.Rw = 50
            pa.acu.RigDin = 30
            pa.materiali.Add(Strato("MUR", "Laterizio", 0.3, 0.25, 800))
            pa.materiali(0).descrMulti = "Blocco"
            ZenvozoIO.SalvaParete(cnn, pa, 2)
            ' AMU with RigDin 30 puts 30 in datoAdd. bIrr 1 and bSupE 4 come back although the
            ' wall never set them.
            Assert.Equal({"Ditta", "AMU", "Dettaglio", "30", "1", "4", "0", "0", "0"}, Riga(cnn, "SELECT azienda, cat, descrDett, datoAdd, bIrr, bSupE, bChius, tipoDeltaL, YieH FROM pareti WHERE IDpar = 2"))
            ' The rows already there take the defaults.
            Assert.Equal({"", "1", "4"}, Riga(cnn, "SELECT azienda, bIrr, bSupE FROM pareti WHERE IDpar = 1"))
            ' The layer keeps its descrMulti, and IDmat reads 0 because no ID was set on it.
            Assert.Equal({"Blocco", "0"}, Riga(cnn, "SELECT descrMulti, IDmat FROM paretiMat WHERE IDpar = 2"))
        End Using
    End Sub

    <Fact>
    Public Sub SalvaApriMateriale()
        Dim mat As ClsMateriale = Strato("MUR", "Laterizio forato", 0.25, 0.3, 800)
        mat.C = 840
        mat.Mu = 7
        With mat.convLambda
            .LambdaD = 0.28 : .Tipo = 1 : .Tprog = 10 : .Ft = 1.02 : .W100 = 2 : .UrRif = 50 : .Wrif = 3 : .Fw = 4 : .UrProg = 80
        End With
        ' The material is saved under ID 31 and read back through the same user connection.
        ZenvozoIO.SalvaMateriale(ZenvozoIO.connUte, mat, 31)
        ' ApriMateriale returns an array; a plain material is its first element.
        Dim letto As ClsMateriale = ZenvozoIO.ApriMateriale("MUR", 31, ZenvozoIO.connUte)(0)
        Assert.Equal({"MUR", "Laterizio forato"}, {letto.cat, letto.descr})
        Assert.Equal({0.25, 0.3, 800, 7}, {letto.Spess, letto.Lambda, letto.Rho, letto.Mu})
        Assert.Equal(840.0, letto.C, 9)
        With letto.convLambda
            ' All nine lambda conversion fields must survive the round trip unchanged.
            Assert.Equal({0.28, 1, 10, 1.02, 2, 50, 3, 4, 80}, {.LambdaD, .Tipo, .Tprog, .Ft, .W100, .UrRif, .Wrif, .Fw, .UrProg})
        End With
        ' Nothing saved under this ID: one blank material.
        Assert.Null(ZenvozoIO.ApriMateriale("MUR", 39, ZenvozoIO.connUte)(0).descr)
        ' RES keeps its dynamic stiffness; INA takes its ventilation from the description.
        mat = Strato("RES", "Gomma", 0.005, 0.1, 300)
        ' RigDin is set only for this RES layer, and it reads back as 12.
        mat.RigDin = 12
        ZenvozoIO.SalvaMateriale(ZenvozoIO.connUte, mat, 32)
        Assert.Equal(12.0, ZenvozoIO.ApriMateriale("RES", 32, ZenvozoIO.connUte)(0).RigDin)
        ' The INA layer is saved with lambda 0.2, but reading it back gives Vent 2 and Lambda 0,
        ' taken from the words of its description.
        ZenvozoIO.SalvaMateriale(ZenvozoIO.connUte, Strato("INA", "Intercapedine fortemente ventilata", 0.04, 0.2, 1.2), 33)
        letto = ZenvozoIO.ApriMateriale("INA", 33, ZenvozoIO.connUte)(0)
        Assert.Equal({2.0, 0.0}, {letto.Vent, letto.Lambda})
        ' Mu = -1: sd varies with ur.
        mat = Strato("ISO", "Freno al vapore", 0.001, 0.2, 900)
        ' Mu -1 makes the save keep the ur and sd arrays, which come back with the same three
        ' points in the same order.
        mat.Mu = -1
        mat.ur = {0.3, 0.6, 0.9}
        mat.sd = {10, 5, 1}
        ZenvozoIO.SalvaMateriale(ZenvozoIO.connUte, mat, 34)
        letto = ZenvozoIO.ApriMateriale("ISO", 34, ZenvozoIO.connUte)(0)
        Assert.Equal({0.3, 0.6, 0.9}, letto.ur)
        Assert.Equal({10.0, 5.0, 1.0}, letto.sd)
    End Sub

    <Fact>
    Public Sub MaterialeStratificatoAzienda()
        ' The header row nr 0, then the layers nr 1 and 2, each with the header as descrMulti.
        Dim testa As ClsMateriale = Strato("PAN", "Pannello sandwich", 0.1, 0, 100)
        Dim strati() As ClsMateriale = {Strato("LEG", "Compensato", 0.01, 0.13, 500), Strato("ISO", "Poliuretano", 0.08, 0.025, 35)}
        testa.azienda = "Ditta"
        ' Without a layer number the header is saved as row nr 0 of ID 40; the loop passes nr 1
        ' and 2 for the layers under the same ID.
        ZenvozoIO.SalvaMateriale(ZenvozoIO.connUte, testa, 40)
        For nr As Integer = 1 To 2
            strati(nr - 1).azienda = "Ditta"
            ZenvozoIO.SalvaMateriale(ZenvozoIO.connUte, strati(nr - 1), 40, nr)
        Next
        ' An empty cat and norm together with azienda "Ditta" return every row of ID 40: the
        ' header first, then the layers in nr order.
        Dim aMat() As ClsMateriale = ZenvozoIO.ApriMateriale("", 40, ZenvozoIO.connUte, "", "Ditta")
        Assert.Equal(3, aMat.Length)
        Assert.Equal({"Pannello sandwich", "Compensato", "Poliuretano"}, {aMat(0).descr, aMat(1).descr, aMat(2).descr})
        Assert.Equal({"Pannello sandwich", "Pannello sandwich"}, {aMat(1).descrMulti, aMat(2).descrMulti})
        Assert.Equal({"Ditta", "ISO"}, {aMat(2).azienda, aMat(2).cat})
        Assert.Equal(0.025, aMat(2).Lambda)
    End Sub

    <Fact>
    Public Sub MaterialeNorma()
        ' conn is the catalogue database. The norm name selects which set of materials the ID 3 is
        ' looked up in.
        Dim mat As ClsMateriale = ZenvozoIO.ApriMateriale("ISO", 3, ZenvozoIO.conn, "UNI 10351")(0)
        Assert.Equal("Polistirene espanso sinterizzato", mat.descr)
        Assert.Equal({0.05, 20, 0.04, 60}, {mat.Spess, mat.Rho, mat.Lambda, mat.Mu})
        ' The catalogue keeps C in other units; the value read is multiplied by
        ' ZenvozoUtil.CalToJ, so 0.3 gives 0.3 * CalToJ.
        Assert.Equal(0.3 * ZenvozoUtil.CalToJ, mat.C, 9)
        ' INA 5 of that norm reads with Vent 1 and Lambda 0.
        mat = ZenvozoIO.ApriMateriale("INA", 5, ZenvozoIO.conn, "UNI 10351")(0)
        Assert.Equal({1.0, 0.0}, {mat.Vent, mat.Lambda})
        ' Another norm has no such material.
        Assert.Null(ZenvozoIO.ApriMateriale("ISO", 3, ZenvozoIO.conn, "DIN 4108")(0).descr)
    End Sub

    <Fact>
    Public Sub MaterialiTabellaVecchia()
        ' An older materiali table without the lambda conversion columns.
        Esegui(ZenvozoIO.connUte, "DROP TABLE IF EXISTS materiali")
        ' The table has only the first nine columns, so SalvaMateriale must add the lambda
        ' conversion columns for LambdaD 0.6 and UrProg 70 to come back.
        Esegui(ZenvozoIO.connUte, "CREATE TABLE materiali (ID, nr, cat, descr, spess, rho, lambda, c, mu)")
        Dim mat As ClsMateriale = Strato("MUR", "Tufo", 0.3, 0.63, 1500)
        mat.convLambda.LambdaD = 0.6
        mat.convLambda.UrProg = 70
        ZenvozoIO.SalvaMateriale(ZenvozoIO.connUte, mat, 50)
        Dim letto As ClsMateriale = ZenvozoIO.ApriMateriale("MUR", 50, ZenvozoIO.connUte)(0)
        Assert.Equal({0.6, 70}, {letto.convLambda.LambdaD, letto.convLambda.UrProg})
        ' The narrowed table is dropped again so it does not stay in the user database.
        Esegui(ZenvozoIO.connUte, "DROP TABLE materiali")
        ' A table of another database that has lambdaD but not W100: the values already stored
        ' and the one just written stay.
        Using cnn As New SQLiteConnection("Data Source=:memory:")
            cnn.Open()
            ' lambdaD, tipo, Tprog and fT already exist here, while W100 and the columns after it
            ' do not.
            Esegui(cnn, "CREATE TABLE materiali (ID, nr, cat, descr, spess, rho, lambda, c, mu, lambdaD, tipo, Tprog, fT)")
            Esegui(cnn, "INSERT INTO materiali VALUES (51, 0, 'MUR', 'Pietra', 0.4, 2000, 1.7, 0.2, 50, 1.6, 1, 10, 1.05)")
            ZenvozoIO.SalvaMateriale(cnn, mat, 52)
            ' Row 51 still reads lambdaD 1.6 and tipo 1, and row 52 has 0.6 and 70. The save
            ' therefore adds only the missing columns and leaves the stored rows as they were.
            Assert.Equal({"1.6", "1", "0.6", "70"}, Riga(cnn, "SELECT (SELECT lambdaD FROM materiali WHERE ID = 51), (SELECT tipo FROM materiali WHERE ID = 51), lambdaD, URprog FROM materiali WHERE ID = 52"))
        End Using
    End Sub

    ''' <summary>
    ''' An Access catalogue of materials, made by the test as the stand-in reads it.
    ''' </summary>
    Private Sub Catalogo(ByVal nome As String, ByVal sql As String)
        Dim file As String = Path.Combine(Path.GetTempPath, nome)
        ' The old file is deleted so that CREATE TABLE runs on an empty database instead of
        ' failing on tables from an earlier run.
        If IO.File.Exists(file) Then IO.File.Delete(file)
        Using cnn As New SQLiteConnection("Data Source=" & file)
            cnn.Open()
            Esegui(cnn, sql)
        End Using
        ' Only the connection string is set; each caller opens connImport and closes it in
        ' Finally.
        ZenvozoIO.connImport.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file & ";"
    End Sub

    <Fact>
    Public Sub ImportaMateriali()
        ' The catalogue holds one insulation (ID 1) and one INA (ID 2). ID 3 is a product with two
        ' rows, written with nr 1 before nr 0. sdvar gives two sd points for ID 3 in descending
        ' ur.
        Catalogo("materiali.mdb", "
            CREATE TABLE materiali (ID, nr, azienda, cat, descr, spess, rho, lambda, C, mu, rigDin);
            INSERT INTO materiali VALUES (1, 0, 'Ditta', 'ISO', 'Lana di roccia', 0.06, 100, 0.035, 0.2, 1, 0),
                (2, 0, 'Ditta', 'INA', 'Camera d''aria', 0.03, 1.2, 0.17, 0.24, 1, 0),
                (3, 1, 'Ditta', 'RES', 'Feltro', 0.005, 200, 0.05, 0.3, 2, 15),
                (3, 0, 'Ditta', 'ISO', 'Membrana', 0.001, 900, 0.2, 0.4, -1, 0);
            CREATE TABLE sdvar (IDmat, ur, sd);
            INSERT INTO sdvar VALUES (3, 0.9, 2), (3, 0.5, 20);")
        ZenvozoIO.connImport.Open()
        Try
            Dim mat As New ClsMateriale With {.cat = "ISO"}
            ' ApriMaterialeMdb fills the object it is given, with cat already set, from the row of
            ' that ID.
            ZenvozoIO.ApriMaterialeMdb(mat, 1, ZenvozoIO.connImport)
            Assert.Equal("Lana di roccia", mat.descr)
            Assert.Equal({0.06, 100, 0.035, 1}, {mat.Spess, mat.Rho, mat.Lambda, mat.Mu})
            ' C is converted on reading, so the catalogue's 0.2 becomes 0.2 * CalToJ.
            Assert.Equal(0.2 * ZenvozoUtil.CalToJ, mat.C, 9)
            ' In a catalogue the INA with ID 2 is the ventilated one.
            mat = New ClsMateriale With {.cat = "INA"}
            ' Though the catalogue row has lambda 0.17, INA 2 reads Vent 1 and Lambda 0.
            ZenvozoIO.ApriMaterialeMdb(mat, 2, ZenvozoIO.connImport)
            Assert.Equal({1.0, 0.0}, {mat.Vent, mat.Lambda})
            ' A product of a company, its layers in nr order, the sd points sorted by ur.
            Dim aMat() As ClsMateriale = ZenvozoIO.ApriMatAzienda(3, ZenvozoIO.connImport)
            ' The rows of ID 3 come back by nr, so Membrana (nr 0) comes before Feltro (nr 1),
            ' whatever the insert order.
            Assert.Equal({"Membrana", "Feltro"}, {aMat(0).descr, aMat(1).descr})
            Assert.Equal({"Ditta", "15"}, {aMat(1).azienda, aMat(1).RigDin.ToString})
            ' The sdvar points (0.9, 2) and (0.5, 20) are sorted by ur, giving ur {0.5, 0.9} with
            ' sd {20, 2}.
            Assert.Equal({0.5, 0.9}, aMat(0).ur)
            Assert.Equal({20.0, 2.0}, aMat(0).sd)
            ' Feltro has Mu 2, so no sd points are attached and ur stays Nothing.
            Assert.Null(aMat(1).ur)
        Finally
            ZenvozoIO.connImport.Close()
        End Try
        ' An older catalogue: no nr, no C and no sd points.
        Catalogo("vecchio.mdb", "
            CREATE TABLE materiali (ID, azienda, cat, descr, spess, rho, lambda, mu);
            INSERT INTO materiali VALUES (5, 'Ditta', 'ISO', 'Sughero', 0.04, 120, 0.045, -1);")
        ZenvozoIO.connImport.Open()
        Try
            ' With no nr or C column and no sdvar table, the read still succeeds. C comes back as
            ' 0 and ur as Nothing, even though Mu is -1.
            Dim aMat() As ClsMateriale = ZenvozoIO.ApriMatAzienda(5, ZenvozoIO.connImport)
            Assert.Equal({"Sughero", "0"}, {aMat(0).descr, aMat(0).C.ToString})
            Assert.Null(aMat(0).ur)
        Finally
            ZenvozoIO.connImport.Close()
        End Try
    End Sub

    Private Function Terra() As ClsTerra
        Dim su As New ClsTerra(Nothing)
        su.pavimento.descr = "Pavimento" : su.pavimento.U = 0.5 : su.pavimento.Spess = 0.3 : su.pavimento.ChiInt = 80
        ' The floor's area is its indexed value 0, and the wall's is index 1; both come back as
        ' the area column.
        su.pavimento(0) = 100
        su.muro.descr = "Muro" : su.muro.U = 0.6 : su.muro(1) = 20
        su.pavSosp.descr = "Solaio sospeso" : su.pavSosp.U = 1.0 : su.pavSosp(0) = 100
        ' P, Z and H are saved as lungh values: P with the floor, Z with the wall and H with the
        ' suspended floor.
        su.P = 40 : su.Z = 0.5 : su.H = 0.4
        su.TipoTerr = 2
        su.TipoScherm = 1
        su.Vvent = 3
        su.Eps = 0.1
        Return su
    End Function

    <Fact>
    Public Sub SalvaTerra()
        Dim su As ClsTerra = Terra()
        ' The first save is made with the default ambConf, and the next two with ambConf 1.
        ZenvozoIO.SalvaTerra(ZenvozoIO.connUte, su, 60)
        su.ambConf = 1
        ZenvozoIO.SalvaTerra(ZenvozoIO.connUte, su, 60)
        ' Saved again, the rows of that configuration are replaced.
        ZenvozoIO.SalvaTerra(ZenvozoIO.connUte, su, 60)
        ' tipo follows the configuration. Configuration 0 wrote two rows (floor and wall) and
        ' configuration 1 three rows. The repeated save replaced its three rows, so the count
        ' stays 3 and does not become 6.
        Assert.Equal({"2", "3"}, Riga(ZenvozoIO.connUte, "SELECT sum(tipo = 0), sum(tipo = 1) FROM terra WHERE ID = 60"))
        ' The floor row holds P 40 as lungh and ChiInt 80 as chi. Lambda reads 2 although the
        ' ground's lambda was never set.
        Assert.Equal({"Pavimento", "0.3", "80", "0.5", "100", "40", "2", "2"}, Riga(ZenvozoIO.connUte, "SELECT descr, spess, chi, U, area, lungh, tipoTerr, lambda FROM terra WHERE ID = 60 AND tipo = 0 AND tipoPar = 1"))
        ' The wall row takes Z 0.5 as its lungh.
        Assert.Equal({"Muro", "0.6", "20", "0.5"}, Riga(ZenvozoIO.connUte, "SELECT descr, U, area, lungh FROM terra WHERE ID = 60 AND tipo = 0 AND tipoPar = 2"))
        ' The suspended floor's row holds TipoScherm, Fw, Vvent and Eps.
        Assert.Equal({"Solaio sospeso", "0.4", "1", "0.05", "3", "0.1"}, Riga(ZenvozoIO.connUte, "SELECT descr, lungh, tipoTerr, lambda, V, eps FROM terra WHERE ID = 60 AND tipo = 1 AND tipoPar = 3"))
    End Sub

    <Fact>
    Public Sub SalvaApriControTerra()
        Dim ct As New clsControTerra
        With ct
            .bVesp = 1 : .P = 40 : .z = 0.5 : .h = 0.4 : .spess = 0.3 : .area = 100 : .Upav = 0.5
            .tipoTerr = 2 : .lambda = 1.8 : .tipoScherm = 1 : .fw = 0.04 : .eps = 0.1 : .vVent = 3
        End With
        ' The row is stored under IDpar 70 and read back into a separate object.
        ZenvozoIO.SalvaControTerra(ZenvozoIO.connUte, ct, 70)
        Dim letto As New clsControTerra
        ZenvozoIO.ApriControTerra(letto, ZenvozoIO.connUte, 70)
        Assert.Equal({1, 40, 0.5, 0.4, 0.3, 100, 0.5}, {letto.bVesp, letto.P, letto.z, letto.h, letto.spess, letto.area, letto.Upav})
        Assert.Equal({2, 1.8, 1, 0.04, 0.1, 3}, {letto.tipoTerr, letto.lambda, letto.tipoScherm, letto.fw, letto.eps, letto.vVent})
        ' Hv is not stored but derived from the other fields, so it must match once they are all
        ' read back.
        Assert.Equal(ct.Hv, letto.Hv, 9)
        ' Reading leaves the user database free for another connection to write.
        Using altra As New SQLiteConnection("Data Source=" & (ZenvozoIO.percorsoDb & "\zenvozoU.db").Replace("\", "/") & ";Default Timeout=1")
            altra.Open()
            Esegui(altra, "DELETE FROM controterra WHERE IDpar = 0")
        End Using
        ' No row: the floor stays as it was.
        ZenvozoIO.ApriControTerra(letto, ZenvozoIO.connUte, 71)
        Assert.Equal(40.0, letto.P)
        Dim nuovo As New clsControTerra
        ZenvozoIO.ApriControTerra(nuovo, ZenvozoIO.connUte, 71)
        ' A new object keeps its own defaults, bVesp 0, P 0 and lambda 1.5.
        Assert.Equal({0, 0, 1.5}, {nuovo.bVesp, nuovo.P, nuovo.lambda})
    End Sub

    <Fact>
    Public Sub AltreTabelle()
        Using cnn As New SQLiteConnection("Data Source=:memory:")
            cnn.Open()
            ZenvozoIO.CreaTabAnagr(cnn)
            Esegui(cnn, "INSERT INTO anagr (committente) VALUES ('Rossi')")
            ' anagr gets ID 0 from a column default, not from row numbering.
            Assert.Equal({"0", "Rossi"}, Riga(cnn, "SELECT ID, committente FROM anagr"))
            ZenvozoIO.CreaTabProg(cnn)
            Esegui(cnn, "INSERT INTO prog (descr) VALUES ('Casa')")
            ' CreaTabProg gives the climate columns defaults, so a row with only descr already has
            ' Tint 20 and PhiI 65.
            Assert.Equal({"1", "20", "65", "0.25", "0.3"}, Riga(cnn, "SELECT tipoCondInt, Tint, PhiI, prodVap, ricAria FROM prog"))
            ZenvozoIO.CreaTabVetri(cnn)
            Esegui(cnn, "INSERT INTO vetri (descr) VALUES ('Float')")
            ' Both emissivities default to 0.837, the same value CalcPsi compares against for an
            ' uncoated face.
            Assert.Equal({"ute", "0.837", "0.837"}, Riga(cnn, "SELECT provDato, epsEst, epsInt FROM vetri"))
        End Using
        ' condint goes to the user database.
        Esegui(ZenvozoIO.connUte, "DROP TABLE IF EXISTS condint")
        ' The table is dropped first so CreaTabCondInt creates it again with its defaults. Nothing
        ' is passed as the connection.
        ZenvozoIO.CreaTabCondInt(Nothing)
        Esegui(ZenvozoIO.connUte, "INSERT INTO condint (IDpar) VALUES (1)")
        Assert.Equal({"1", "3", "20", "0.3", "1"}, Riga(ZenvozoIO.connUte, "SELECT bDefault, indClass, Tint, ricAria, btr FROM condint"))
    End Sub
End Class

Imports System.Data.SQLite
Imports System.IO

''' <summary>
''' Windows on a climate, with the glazing tables of DATI/zenvozo.db, saved
''' to and opened from the user database, and imported from an Access catalogue.
''' </summary>
Public Class FinestraDbTest
    ''' <summary>
    ''' Monthly climate of Rome (IndNorma 0), with the province set before the commune; every window
    ''' of this class is built on it.
    ''' </summary>
    Private clima As ClsClima

    Public Sub New()
        ZenvozoIO.ImpostaDB()
        clima = New ClsClima(ZenvozoIO.conn)
        clima.IndNorma = 0
        clima.Sigla = "RM"
        clima.IDcomune = 4
    End Sub

    ''' <summary>
    ''' One sash 1.2 x 1.5 m, glass 1.0 x 1.3 m (1.3 m² of 1.8), double glazing from the tables.
    ''' </summary>
    Private Function Finestra(ByVal tipoDato As Byte) As ClsFinestra
        ' Window 1.2 x 1.5 = 1.8 m² and glass 1.0 x 1.3 = 1.3 m², which leaves 0.5 m² of frame; 2
        ' x (1.0 + 1.3) = 4.6 m is the glass perimeter that the U check in TabelleVetri multiplies
        ' by psi.
        Dim fin As New ClsFinestra(clima)
        ' TipoDato 1 makes the glazing values come from the tables, as TabelleVetri shows against
        ' TipoDatoZero.
        fin.TipoDato = tipoDato
        fin.telaio.U = 1.4
        fin.telaio.indMat = 1
        fin.Tipo = 1
        fin.Lw = 1.2 : fin.Hw = 1.5 : fin.Lg = 1.0 : fin.Hg = 1.3
        fin.NrVetri = 2
        Return fin
    End Function

    <Fact>
    Public Sub TabelleVetri()
        Dim fin As ClsFinestra = Finestra(1)
        ' With only NrVetri 2 set, the tables give U 3.3 and g 0.75.
        Assert.Equal(3.3, fin.trasp.U)
        Assert.Equal(0.75, fin.trasp.G)
        ' Each assignment is followed directly by an assert, with no calculating call in between:
        ' the property setters themselves redo the table lookup.
        fin.IndSpess = 2
        fin.IndGas = 1
        Assert.Equal(2.7, fin.trasp.U)
        ' The low-emissivity index sets Eps to 0.2 and lowers the glass U to 1.8 and g to 0.67.
        fin.IndEps = 1
        Assert.Equal(0.2, fin.Eps)
        Assert.Equal(1.8, fin.trasp.U)
        Assert.Equal(0.67, fin.trasp.G)
        ' The window's U follows: low-E glass gives psi 0.06 on a wooden frame.
        Assert.Equal((1.3 * 1.8 + 0.5 * 1.4 + 4.6 * 0.06) / 1.8, fin.U, 9)
        ' A third pane with the same gap, gas and emissivity indices reads 1.0 from the tables.
        fin.NrVetri = 3
        Assert.Equal(1.0, fin.trasp.U)
        ' No row for this gap: U and g are 0.
        fin.IndSpess = 9
        Assert.Equal(0.0, fin.trasp.U)
        Assert.Equal(0.0, fin.trasp.G)
    End Sub

    <Fact>
    Public Sub TipoDatoZero()
        ' Without TipoDato 1 the tables are not read and U is not recomputed.
        Dim fin As ClsFinestra = Finestra(0)
        ' Without the table lookup the glass U stays at its initial 0, and so does the window's.
        Assert.Equal(0.0, fin.trasp.U)
        Assert.Equal(0.0, fin.U)
    End Sub

    <Fact>
    Public Sub ApportiSolari()
        Dim fin As ClsFinestra = Finestra(1)
        fin.IndSpess = 2
        fin.IndEps = 1
        ' Two windows in orientation 1, which doubles every gain asserted below.
        fin(1) = 2
        fin.scherm.Tipo = 1
        fin.scherm.Btrasm = 1
        fin.scherm.Besterna = 1
        ' Fw of double glazing facing south: 0.88 in January, 0.84 in July.
        Assert.Equal(0.1 * 0.67 * 0.88 * 1.3 * 2, fin.Asol(1, 1), 9)
        Assert.Equal(0.67 * 0.88 * 1.3 * 2, fin.AsolRif(1, 1), 9)
        ' AsolEst takes the orientation alone and uses July's Fw of 0.84.
        Assert.Equal(0.1 * 0.67 * 0.84 * 1.3 * 2, fin.AsolEst(1), 9)
        ' Orientation 3 holds no windows, so its gain is 0.
        Assert.Equal(0.0, fin.Asol(3, 1))
        ' A copied screen keeps its reference factor.
        fin.scherm.FshutRif = 0.5
        fin.scherm = fin.scherm.Clone
        ' After the clone replaces the screen, 0.5 x 1.533 ≈ 0.766 m² is expected, which holds
        ' only if FshutRif travels with the copy.
        Assert.Equal(0.5 * 0.67 * 0.88 * 1.3 * 2, fin.AsolRif(1, 1), 9)
        ' A panel under the glass gains nothing.
        fin.Hg2 = 0.1
        fin.BOpa = 1
        ' The same value as before the panel was added: Hg2 0.1 with BOpa 1 leaves the 1.3 m² of
        ' glass, and so the gain, unchanged.
        Assert.Equal(0.1 * 0.67 * 0.88 * 1.3 * 2, fin.Asol(1, 1), 9)
    End Sub

    ''' <summary>
    ''' A window with every part: two sashes, glass over a panel of two layers.
    ''' </summary>
    Private Function FinestraCompleta(ByVal bOpa As Byte) As ClsFinestra
        ' Two sashes on 1.6 x 2.0 m, with glass 0.6 x 1.2 and Hg2 0.5; bOpa comes from the caller,
        ' so the save test covers panel types 0, 1 and 2.
        Dim fin As ClsFinestra = Finestra(1)
        fin.descr = "Finestra d'esempio"
        fin.Tipo = 2
        fin.Lw = 1.6 : fin.Hw = 2.0 : fin.Lg = 0.6 : fin.Hg = 1.2 : fin.Hg2 = 0.5
        fin.BOpa = bOpa
        fin.IndSpess = 2
        fin.IndGas = 1
        fin.IndEps = 1
        fin(1) = 2
        With fin.trasp(1)
            .descr = "Float 4 mm" : .spess = 0.004 : .lambda = 1.0 : .epsInt = 0.2 : .tau = 0.8 : .rho = 0.08
        End With
        fin.trasp(2).descr = "Float 4 mm"
        With fin.trasp.IntGas(1)
            .IDgas = 2 : .spess = 0.016 : .R = 0.5
        End With
        fin.trasp.Incl = 90
        fin.trasp.descr = "Vetrocamera"
        fin.telaio.descr = "Legno"
        fin.telaio.spess = 0.068
        fin.telaio.Afe = 0.3
        fin.telaio.tipoMat = 2
        fin.giuntoTrasp.bMiglio = 1
        fin.giuntoPann.psi = 0.05
        fin.oscur.tipoTapp = 2
        fin.oscur.perm = 2
        ' CalcUcorr is called once the shutter data is set, and CalcGglsh once the screen data is
        ' set, so the saved window carries values computed from both.
        fin.CalcUcorr()
        ' Tau and Rho differ from those of the type's table (0.4 and 0.2).
        fin.scherm.Tipo = 2 : fin.scherm.Btrasm = 3
        fin.scherm.TipoCalc = 2
        fin.scherm.Tau = 0.2
        fin.scherm.Rho = 0.4
        fin.scherm.Besterna = 1
        fin.CalcGglsh()
        fin.pann.descr = "Pannello"
        fin.pann.Spess = 0.03
        fin.pann.U = 1.2
        fin.pann.MassaSup = 12
        ' Layers are given thickness, conductivity and density; the air layer below has no Lambda
        ' at all, and that 0 must survive the round trip.
        fin.pann.materiali.Add(New ClsMateriale With {.cat = "LEG", .descr = "Legno", .Spess = 0.02, .Lambda = 0.13, .Rho = 500})
        fin.pann.materiali.Add(New ClsMateriale With {.cat = "INA", .descr = "Aria", .Spess = 0.01, .Rho = 1.2, .Vent = 1, .EpsInt = 0.9, .EpsEst = 0.2})
        Return fin
    End Function

    <Fact>
    Public Sub SalvaApriFinestra()
        ' Each panel type is saved under its own ID, 100 to 102, so the three rounds read back
        ' three different rows.
        For bOpa As Byte = 0 To 2
            Dim fin As ClsFinestra = FinestraCompleta(bOpa)
            ZenvozoIO.SalvaFinestra(ZenvozoIO.connUte, fin, 100 + bOpa)
            Dim letta As New ClsFinestra(clima)
            ' The window is read into a fresh object on the same climate, so every value asserted
            ' below must come from the user database.
            ZenvozoIO.ApriFinestra(letta, 100 + bOpa, ZenvozoIO.connUte)
            Assert.Equal(fin.descr, letta.descr)
            Assert.Equal({2, bOpa}, {letta.Tipo, letta.BOpa})
            Assert.Equal({1.6, 2.0, 0.6, 1.2, 0.5}, {letta.Lw, letta.Hw, letta.Lg, letta.Hg, letta.Hg2})
            Assert.Equal(fin.Area, letta.Area, 9)
            Assert.Equal(fin.Ff, letta.Ff, 9)
            Assert.Equal(fin.U, letta.U, 9)
            Assert.Equal(fin.Ucorr, letta.Ucorr, 9)
            Assert.Equal({1, 2, 1}, {letta.TipoDato, letta.IndSpess, letta.IndGas})
            Assert.Equal(1, letta.IndEps)
            ' DeltaR is never set in this test; 0.16 is what the saved shutter data gives back.
            Assert.Equal({2, 2, 0.16}, {letta.oscur.tipoTapp, letta.oscur.perm, letta.oscur.DeltaR})
            Assert.Equal({2.0, 0.2, 0.4, 1}, {letta.scherm.TipoCalc, letta.scherm.Tau, letta.scherm.Rho, letta.scherm.Besterna})
            Assert.Equal(fin.scherm.Fshut, letta.scherm.Fshut, 9)
            Assert.Equal({"Legno", "2", "0.068", "0.3"}, {letta.telaio.descr, letta.telaio.tipoMat.ToString, letta.telaio.spess.ToString(Globalization.CultureInfo.InvariantCulture), letta.telaio.Afe.ToString(Globalization.CultureInfo.InvariantCulture)})
            Assert.Equal(fin.telaio.area, letta.telaio.area, 9)
            Assert.Equal({"Vetrocamera", "2"}, {letta.trasp.descr, letta.trasp.NrVetri.ToString})
            Assert.Equal({90, 1.8, 0.67}, {letta.trasp.Incl, letta.trasp.U, letta.trasp.G})
            ' epsEst is not set on the first pane, yet it reads back as 0.837.
            Assert.Equal({0.004, 1.0, 0.2, 0.837, 0.8, 0.08}, {letta.trasp(1).spess, letta.trasp(1).lambda, letta.trasp(1).epsInt, letta.trasp(1).epsEst, letta.trasp(1).tau, letta.trasp(1).rho})
            Assert.Equal("Float 4 mm", letta.trasp(2).descr)
            Assert.Equal({2, 0.016, 0.5}, {letta.trasp.IntGas(1).IDgas, letta.trasp.IntGas(1).spess, letta.trasp.IntGas(1).R})
            ' Only the joints the panel type has are saved.
            Assert.Equal(If(bOpa < 2, fin.giuntoTrasp.lungh, 0.0), letta.giuntoTrasp.lungh, 9)
            Assert.Equal(If(bOpa < 2, 1, 0), letta.giuntoTrasp.bMiglio)
            Assert.Equal(If(bOpa > 0, fin.giuntoPann.lungh, 0.0), letta.giuntoPann.lungh, 9)
            Assert.Equal(If(bOpa > 0, 0.05, 0.0), letta.giuntoPann.psi)
            Assert.Equal(fin.trasp.Area, letta.trasp.Area, 9)
            ' The panel and its layers.
            Assert.Equal({"Pannello", "0.03", "12", "1.2"}, {letta.pann.descr, letta.pann.Spess.ToString(Globalization.CultureInfo.InvariantCulture), letta.pann.MassaSup.ToString, letta.pann.U.ToString(Globalization.CultureInfo.InvariantCulture)})
            ' The panel's area is read back under orientation 0 and equals the total it had before
            ' saving.
            Assert.Equal(fin.pann.AreaTot, letta.pann(0), 9)
            Assert.Equal(2, letta.pann.materiali.Count)
            Dim strato As ClsMateriale = letta.pann.materiali(0)
            Assert.Equal({"LEG", "Legno"}, {strato.cat, strato.descr})
            Assert.Equal({0.02, 500}, {strato.Spess, strato.Rho})
            Assert.Equal(0.13, strato.Lambda, 9)
            strato = letta.pann.materiali(1)
            Assert.Equal({1, 0.9, 0.2, 0}, {strato.Vent, strato.EpsInt, strato.EpsEst, strato.Lambda})
            Assert.Equal(1.2, strato.Rho, 9)
        Next
    End Sub

    <Fact>
    Public Sub FinestraSenzaParti()
        ' Frame, glazing and panel rows missing: those parts stay as they are.
        Dim fin As ClsFinestra = FinestraCompleta(1)
        ' Saving first creates the main window row; the loop then deletes every part row of ID 200
        ' while leaving that row in place.
        ZenvozoIO.SalvaFinestra(ZenvozoIO.connUte, fin, 200)
        For Each tabella As String In {"finTelai", "finTrasp", "finVetri", "finInterc", "finGiunti", "pannelli", "pannMat"}
            Dim cmd As New SQLiteCommand("DELETE FROM " & tabella & " WHERE IDfin = 200", ZenvozoIO.connUte)
            cmd.ExecuteNonQuery()
        Next
        Dim letta As New ClsFinestra(clima)
        ZenvozoIO.ApriFinestra(letta, 200, ZenvozoIO.connUte)
        ' U still matches, so it is read from the main window row and not rebuilt from the deleted
        ' parts.
        Assert.Equal(fin.U, letta.U, 9)
        ' Parts whose rows are gone keep the defaults of a new window: Nothing for descriptions, 0
        ' for counts and psi, and an empty layer list.
        Assert.Null(letta.telaio.descr)
        Assert.Equal(0, letta.trasp.NrVetri)
        Assert.Null(letta.trasp(1).descr)
        Assert.Null(letta.pann.descr)
        Assert.Equal(0, letta.pann.materiali.Count)
        Assert.Equal(0.0, letta.giuntoPann.psi)
    End Sub

    <Fact>
    Public Sub ImportaDaCatalogo()
        ' An Access catalogue: tables keyed on ID, the area in Aw, the gas in gas, the panel layers
        ' with nome, massaSup and Res.
        Dim file As String = Path.Combine(Path.GetTempPath, "finestre.mdb")
        ' Deleted first, because the CREATE TABLE statements below fail on a file left behind by
        ' an earlier run.
        If IO.File.Exists(file) Then IO.File.Delete(file)
        ' The catalogue is written as an SQLite file under the .mdb name, since the library's
        ' OleDbConnection opens whatever file Data Source names and does not read the Provider
        ' part of the string below.
        Using cnn As New SQLiteConnection("Data Source=" & file)
            cnn.Open()
            Dim cmd As New SQLiteCommand("
                CREATE TABLE finestre (ID, descr, tipo, opa, Lw, Hw, Lg, Hg, Hg2, Aw, U);
                INSERT INTO finestre VALUES (7, 'Catalogo', 1, 1, 1.2, 2.2, 1.0, 1.3, 0.6, 2.64, 1.6);
                CREATE TABLE finTelai (ID, mat, tipoMat, spess, AprE, AprI, AsvE, AsvI, Uf);
                INSERT INTO finTelai VALUES (7, 3, 1, 0.07, 0.1, 0.2, 0.3, 0.4, 1.3);
                CREATE TABLE finVetri (ID, nr, descr, spess, lambda, eps, tau, rho);
                INSERT INTO finVetri VALUES (7, 1, 'Esterno', 0.004, 1, 0.837, 0.8, 0.07), (7, 2, 'Interno', 0.004, 1, 0.1, 0.7, 0.1);
                CREATE TABLE finInterc (ID, nr, gas, spess, R);
                INSERT INTO finInterc VALUES (7, 1, 2, 0.015, 0.6);
                CREATE TABLE finTrasp (ID, nrVetri, incl, Ug);
                INSERT INTO finTrasp VALUES (7, 2, 90, 1.1);
                CREATE TABLE finGiunti (ID, tipo, psi, lungh, bMiglio);
                INSERT INTO finGiunti VALUES (7, 1, 0.06, 4.6, 1), (7, 2, 0.04, 3.2, 0);
                CREATE TABLE pannelli (ID, descr, U);
                INSERT INTO pannelli VALUES (7, 'Pannello cieco', 0.9);
                CREATE TABLE pannMat (ID, nr, cat, nome, spess, massaSup, Res, Vent, epsEst, epsInt, bUte);
                INSERT INTO pannMat VALUES (7, 1, 'LEG', 'Multistrato', 0.02, 10, 0.15, 0, 0, 0, 0),
                    (7, 2, 'INA', 'Camera d''aria', 0.01, 0.012, 0.17, 1, 0.9, 0.9, 1);", cnn)
            cmd.ExecuteNonQuery()
        End Using
        ZenvozoIO.connImport.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file & ";"
        ZenvozoIO.connImport.Open()
        Dim fin As New ClsFinestra(clima)
        Try
            ZenvozoIO.ApriFinestraMdb(fin, 7, ZenvozoIO.connImport)
        Finally
            ' Closed in Finally, so a failed import does not leave connImport open for the next
            ' Open.
            ZenvozoIO.connImport.Close()
        End Try
        Assert.Equal("Catalogo", fin.descr)
        Assert.Equal({1, 1}, {fin.Tipo, fin.BOpa})
        ' 2.64 matches both the Aw column and 1.2 x 2.2; the glass area is 1.0 x 1.3 = 1.3.
        Assert.Equal(2.64, fin.Area, 9)
        Assert.Equal(1.3, fin.trasp.Area, 9)
        Assert.Equal(1.6, fin.U)
        Assert.Equal({3, 1}, {fin.telaio.indMat, fin.telaio.tipoDato})
        Assert.Equal({0.07, 0.1, 0.2, 0.3, 0.4, 1.3}, {fin.telaio.spess, fin.telaio.Afe, fin.telaio.Afi, fin.telaio.Afde, fin.telaio.Afdi, fin.telaio.U})
        ' One eps column serves both faces.
        Assert.Equal({"Interno", "0.1", "0.1"}, {fin.trasp(2).descr, fin.trasp(2).epsInt.ToString(Globalization.CultureInfo.InvariantCulture), fin.trasp(2).epsEst.ToString(Globalization.CultureInfo.InvariantCulture)})
        Assert.Equal({2, 0.015, 0.6}, {fin.trasp.IntGas(1).IDgas, fin.trasp.IntGas(1).spess, fin.trasp.IntGas(1).R})
        Assert.Equal({2, 90, 1.1}, {fin.trasp.NrVetri, fin.trasp.Incl, fin.trasp.U})
        Assert.Equal({0.06, 4.6, 1}, {fin.giuntoTrasp.psi, fin.giuntoTrasp.lungh, fin.giuntoTrasp.bMiglio})
        Assert.Equal({0.04, 3.2}, {fin.giuntoPann.psi, fin.giuntoPann.lungh})
        Assert.Equal({"Pannello cieco", "0.9"}, {fin.pann.descr, fin.pann.U.ToString(Globalization.CultureInfo.InvariantCulture)})
        Assert.Equal(2, fin.pann.materiali.Count)
        Dim strato As ClsMateriale = fin.pann.materiali(0)
        Assert.Equal("Multistrato", strato.descr)
        ' Rho is derived as massaSup over spess, 10 / 0.02 = 500 kg/m³, and Lambda as spess over
        ' Res, 0.02 / 0.15 ≈ 0.133 W/mK.
        Assert.Equal(500.0, strato.Rho, 9)
        Assert.Equal(0.02 / 0.15, strato.Lambda, 9)
        strato = fin.pann.materiali(1)
        ' The air layer (cat INA) gets Lambda 0 although its row holds Res 0.17, and it keeps
        ' Vent, both emissivities and bUte from the row.
        Assert.Equal({1, 0.9, 0.9, 0, 1}, {strato.Vent, strato.EpsEst, strato.EpsInt, strato.Lambda, strato.bUte})
    End Sub
End Class

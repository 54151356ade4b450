''' <summary>
''' The climate of a province and a commune on the application database
''' (sample data of DATI/zenvozo.sql and DATI/datiOrari.sql).
''' </summary>
Public Class ClimaTest
    Public Sub New()
        ZenvozoIO.ImpostaDB()
    End Sub

    ''' <summary>
    ''' Monthly data (IndNorma 0), in the order the class comment gives: province, then commune.
    ''' </summary>
    Private Function Mensile(ByVal sigla As String, ByVal IDcomune As Integer) As ClsClima
        Dim cli As New ClsClima(ZenvozoIO.conn)
        cli.IndNorma = 0
        cli.Sigla = sigla
        cli.IDcomune = IDcomune
        Return cli
    End Function

    ''' <summary>
    ''' Hourly year (IndNorma 1) of a province on another's.
    ''' </summary>
    Private Function Orario(ByVal sigla As String, ByVal siglaRif As String) As ClsClima
        Dim cli As New ClsClima(ZenvozoIO.conn)
        cli.Sigla = sigla
        cli.SiglaRif = siglaRif
        Return cli
    End Function

    <Fact>
    Public Sub ProvinciaDatiMensili()
        Dim cli As ClsClima = Mensile("RM", 4)
        Assert.Equal("ROMA", cli.Prov)
        Assert.Equal("12", cli.CodRegione)
        Assert.Equal(1415.0, cli.GG)
        Assert.Equal("D", cli.Zc)
        Assert.Equal(11, cli.RiscMeseIni)
        Assert.Equal(15, cli.Risc(4))
        Assert.Equal(7.6, cli.Te(1), 9)
        Assert.Equal(800.0, cli.Press(1), 9)
        Assert.Equal(7.5 / 3.6, cli.Irr(1, 0), 9)
        Assert.Equal(12.79 / 3.6, cli.Irr(1, 1), 9)
        ' West mirrors east.
        Assert.Equal(5.93 / 3.6, cli.Irr(1, 7), 9)
        Assert.Equal(3.38 / 3.6, cli.IrrDiff(1), 9)
        Assert.Equal(0.0, cli.Tprog)
        Assert.Equal((20 - cli.TmeRisc) / 20, cli.FC, 9)
        Assert.Equal(300.0, cli.Ims)
        Assert.Equal(3.0, cli.VventM)
    End Sub

    <Fact>
    Public Sub ProvinciaDatiOrari()
        ' Sigla alone: the province's figures at its own altitude and latitude.
        Dim cli As New ClsClima(ZenvozoIO.conn)
        cli.Sigla = "MI"
        ' Every hour of the year counts: a flat year would give December its own mean.
        Assert.Equal(1.7, cli.Te(1), 6)
        Assert.Equal(3.1, cli.Te(12), 6)
        Assert.Equal(-5.0, cli.Tprog, 9)
        Assert.Equal(0.5297, cli.FC, 4)
        Assert.Equal(3.9 / 3.6, cli.Irr(1, 0), 6)
        Assert.Equal(650.0, cli.Press(12), 6)
        Assert.Equal(1.5, cli.VventM, 6)
        ' The vertical planes come from the latitude: in January the south wall gets more
        ' than the roof.
        Assert.True(cli.Irr(1, 1) > cli.Irr(1, 0))
        Assert.Equal(2404.0, cli.GG)
        ' A roof facing north at 60° gets the sun at both ends of an April day and all day long
        ' in May: May's gains hold no second spell of April's.
        Assert.Equal(3.006246, cli.IrradiazioneGiorno(Math.PI / 3, Math.PI)(5), 6)
        ' Degree days by extrapolation from the hourly temperatures.
        cli.IndGG = 1
        Assert.Equal(2417.4, cli.GG, 6)
        Assert.Equal("E", cli.Zc)
    End Sub

    <Fact>
    Public Sub SoloProvincia()
        ' Monthly data, Sigla alone: the heating season's mean temperature and FC.
        Dim cli As New ClsClima(ZenvozoIO.conn)
        cli.IndNorma = 0
        cli.Sigla = "PA"
        Assert.Equal(12.889, cli.TmeRisc, 3)
        Assert.Equal((20 - cli.TmeRisc) / (20 - 5), cli.FC, 9)
        ' Hourly year: a second province on the same object, at its own latitude.
        cli = New ClsClima(ZenvozoIO.conn)
        cli.Sigla = "MI"
        cli.Sigla = "PA"
        Assert.Equal(11.9, cli.Te(1), 6)
        Assert.Equal(3.84, cli.Irr(1, 1), 3)
    End Sub

    <Fact>
    Public Sub ZonaDaGradiGiornoOrari()
        ' Degree days by extrapolation move Palermo from zone B to C: November heats, and its
        ' temperature bins and FC follow.
        Dim cli As New ClsClima(ZenvozoIO.conn)
        cli.Sigla = "PA"
        cli.IndGG = 1
        Assert.Equal("C", cli.Zc)
        Assert.Equal(16, cli.Risc(11))
        Dim ore As Double = 0
        For bin As Integer = 0 To cli.BinMax - cli.BinMin
            ore += cli.TbinH(11, bin)
        Next
        Assert.Equal(24.0 * 16, ore, 6)
        Assert.Equal(0.445, cli.FC, 3)
    End Sub

    <Fact>
    Public Sub ZonaLombardia()
        ' 200 m below the province the degree days fall to 2040: zone D, but E in Lombardia.
        Dim cli As ClsClima = Mensile("MI", 1)
        cli.Alt = 122 - 200
        Assert.Equal(2404 - 1.82 * 200, cli.GG, 9)
        Assert.Equal("E", cli.Zc)
        cli = Mensile("TO", 10)
        cli.Alt = 239 - 300
        Assert.Equal("D", cli.Zc)
        cli.Alt = 239 + 300
        Assert.Equal("F", cli.Zc)
        Assert.Equal(22, cli.Risc(4))
    End Sub

    <Fact>
    Public Sub ComuneEAltitudine()
        Dim cli As ClsClima = Mensile("RM", 4)
        cli.IDcomune = 5
        Assert.Equal("Tivoli", cli.Comune)
        Assert.Equal("058104", cli.Istat)
        Assert.Equal(1784.0, cli.GG)
        Assert.Equal(41 + 58 / 60, cli.Lat, 9)
        cli.Alt = 325
        Assert.Equal(1784 + 1.82 * 100, cli.GG, 9)
        Assert.Equal(7.6 - (325 - 20) / 200, cli.Te(1), 9)
        Assert.Equal(-(325 - 20) / 200, cli.Tprog, 9)
        ' An unknown commune clears only the Istat code.
        cli.IDcomune = 99
        Assert.Equal("", cli.Istat)
        Assert.Equal("Tivoli", cli.Comune)
    End Sub

    <Fact>
    Public Sub ProvinciaRiferimento()
        ' Turin on Milan's hourly year: Milan's temperatures corrected from 122 to 239 m.
        Dim cli As ClsClima = Orario("TO", "MI")
        Assert.Equal(1.7, cli.TeRif(1), 6)
        Assert.Equal(1.7 - (239 - 122) / 178, cli.Te(1), 6)
        ' With monthly data the reference province gives the temperatures.
        cli = Mensile("TO", 10)
        cli.SiglaRif = "MI"
        Assert.Equal(1.7, cli.TeRif(1), 9)
    End Sub

    <Fact>
    Public Sub SerieDerivate()
        Dim cli As ClsClima = Mensile("RM", 4)
        Assert.Equal(9.0 + 30.5 / 31 * (7.6 - 9.0), cli.TeDay(1, 15), 9)
        Assert.Equal(cli.Irr(1, 1) + 4.5 / 29.5 * (cli.Irr(2, 1) - cli.Irr(1, 1)), cli.IrrDay(1, 20, 1), 9)
        ' The daily swing of March at its peak hour: 11.1 + 0.43 x 9.
        Assert.Equal(11.1 + 0.43 * 9, cli.TempOraCG(15, 3), 9)
        Assert.Equal(32.0, cli.TempOraEst(15), 9)
        Assert.Equal(32.0 - 11, cli.TempOraEst(5), 9)
        Assert.Equal(ZenvozoUtil.Interp(41.9, 40, 42, 762.050204103618, 751.133667333773), cli.IrrOra(12, 0), 6)
        Assert.Equal(1.0, cli.Fhor(1, 1, 0))
        Assert.Equal(ZenvozoUtil.Interp(41.9, 40, 42, 0.78, 0.76), cli.Fhor(1, 1, 1), 9)
        Assert.Equal(0.97, cli.FhorD(1))
        Assert.Equal(0.85, cli.FovD(1))
        Assert.Equal(0.85, cli.FfinD(3))
        Dim tsky As Double = 18 - 51.6 * Math.Exp(-800 / 1000)
        Assert.Equal(tsky, cli.Tsky(1), 9)
        Assert.Equal(ZenvozoUtil.sigma * ((7.6 + 273) ^ 4 - (tsky + 273) ^ 4), cli.Hr(1), 9)
        Assert.Equal(1.004 * 7.6 + ZenvozoUtil.UmidAss(800) * (2500 + 1.9 * 7.6) / 1000, cli.H(1), 9)
        Assert.InRange(cli.Fshut(1), 0.0, 1.0)
        ' The bins of a month share out all its hours.
        Dim ore As Double = 0
        For bin As Integer = 0 To cli.BinMax - cli.BinMin
            ore += cli.TbinW(1, bin)
        Next
        Assert.Equal(24.0 * 31, ore, 6)
        cli.LatGr = 44
        Assert.Equal(44 + 54 / 60, cli.Lat, 9)
        cli.LongMin = 30
        Assert.Equal(12.5, cli.Longitudine, 9)
    End Sub

    <Fact>
    Public Sub ProfiloZonaB()
        ' In zone B month m takes the profile of month m + 1, December that of January.
        Dim cli As ClsClima = Mensile("PA", 7)
        Assert.Equal(14.0 + 0.44 * 7, cli.TempOraCG(15, 3), 9)
        Assert.Equal(13.3 + 0.41 * 6, cli.TempOraCG(15, 12), 9)
    End Sub

    <Fact>
    Public Sub RiscaldamentoOrario()
        ' Zone E heats from 15 October to 15 April.
        Dim cli As ClsClima = Mensile("TO", 10)
        Assert.Equal("E", cli.Zc)
        Dim primaOttobre As Integer = 24 * 273
        Assert.Equal(1, cli.Brisc(primaOttobre + 24 * 19 + 12))
        Assert.Equal(0, cli.Brisc(primaOttobre + 24 * 9 + 12))
        Dim primaAprile As Integer = 24 * 90
        Assert.Equal(1, cli.Brisc(primaAprile + 24 * 14 + 12))
        Assert.Equal(0, cli.Brisc(primaAprile + 24 * 15 + 12))
        Assert.Equal(1, cli.Brisc(24 * 10))
        Assert.Equal(0, cli.Brisc(24 * 200))
    End Sub
End Class

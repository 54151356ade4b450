''' <summary>
''' Ground-contact floor (clsControTerra) and ground floor of a building (ClsTerra).
''' Floor of 100 m², perimeter 40 m, 0.3 m thick with U 0.5, soil type 1 (lambda 1.5).
''' </summary>
Public Class TerraTest
    Private Const UbfPiano As Double = 0.2763476840056024
    Private Const LsVespaio As Double = 60.88169045796322

    Private Function ControTerra() As clsControTerra
        Dim ct As New clsControTerra
        ct.area = 100 : ct.P = 40 : ct.spess = 0.3 : ct.Upav = 0.5
        Return ct
    End Function

    <Fact>
    Public Sub ControTerraSenzaVespaio()
        Dim ct As clsControTerra = ControTerra()
        Assert.Equal(1.5, ct.lambda)
        Assert.Equal(5.0, ct.B, 9)
        Assert.Equal(3.3, ct.dt, 9)
        Assert.Equal(UbfPiano, ct.Ubf, 9)
        Assert.Equal(100 * UbfPiano, ct.Ls, 9)
        Assert.Equal(UbfPiano, ct(0), 9)
        ' Muro interrato: z 1 m, Umuro 0.6 danno dw 2.5 e la seconda formula di Ubw.
        ct.Umuro = 0.6
        ct.z = 1
        Assert.Equal(2.5, ct.dw, 9)
        Assert.Equal(0.43605993161039386, ct(1), 9)
        Assert.Equal(42.59861166346875, ct.Ls, 9)
        Dim copia As clsControTerra = ct.clone
        Assert.Equal(ct.Ubf, copia.Ubf, 12)
    End Sub

    <Fact>
    Public Sub ControTerraPerimetroNullo()
        Dim ct As clsControTerra = ControTerra()
        ct.P = 0
        Assert.Equal(0.0, ct.B)
        Assert.Equal(1.5 / 3.3, ct.Ubf, 9)
        ' Without a floor transmittance the surface resistances, 0.21 m²K/W, make up dt.
        ct.Upav = 0
        Assert.Equal(0.3 + 1.5 * 0.21, ct.dt, 9)
    End Sub

    <Fact>
    Public Sub ControTerraConVespaio()
        Dim ct As clsControTerra = ControTerra()
        ct.bVesp = 1
        ct.UpavSosp = 1.0
        ct.h = 0.5
        ct.Umuro = 0.6
        ct.tipoScherm = 0
        ct.vVent = 4
        ct.eps = 0.05
        Assert.Equal(116.0, ct.Hv, 9)
        Assert.Equal(LsVespaio, ct.Ls, 9)
        Assert.Equal(LsVespaio / 100, ct(3), 9)
        ' The copy keeps the crawl space and both transmittances.
        Assert.Equal(LsVespaio, ct.clone.Ls, 9)
        ' Screen type and height set last still reach Hv and Ls.
        ct.tipoScherm = 1
        Assert.Equal(290.0, ct.Hv, 9)
        ct.h = 0
        Dim Us As Double = 100 * UbfPiano + 290
        Assert.Equal(100 * Us / (100 + Us), ct.Ls, 9)
    End Sub

    Private Function Terra(ByVal ambConf As Byte) As ClsTerra
        Dim su As New ClsTerra(Nothing)
        su.ambConf = ambConf
        su.pavimento(0) = 100
        su.pavimento.U = 0.5
        su.pavimento.Spess = 0.3
        su.P = 40
        Return su
    End Function

    <Fact>
    Public Sub TerraSenzaVespaio()
        Dim su As ClsTerra = Terra(0)
        Assert.Equal(5.0, su.B, 9)
        Assert.Equal(3.3, su.Dt, 9)
        Assert.Equal(UbfPiano, su(0), 9)
        Assert.Equal(100 * UbfPiano, su.Ls, 9)
        ' I giunti si sommano a Ls: 10 m x 0.1 + 5 m x 0.2.
        su.ponti.Add(New clsGiunto With {.lungh = 10, .psi = 0.1})
        su.ponti.Add(New clsGiunto With {.lungh = 5, .psi = 0.2})
        su.CalcHg()
        Assert.Equal(100 * UbfPiano + 2, su.Hg, 9)
        ZenvozoRif.DefUrif("E")
        su.CalcLsRif(0)
        Assert.Equal(100 * 0.3, su.HgRif, 9)
        su.CalcLsClass()
        Assert.Equal(100 * 0.26, su.HgClass, 9)
        Dim copia As ClsTerra = su.Clone
        Assert.Equal(100 * UbfPiano, copia.Ls, 9)
        Assert.Equal(100.0, copia.pavimento.AreaTot)
        ' La copia ha anche i giunti.
        copia.CalcHg()
        Assert.Equal(100 * UbfPiano + 2, copia.Hg, 9)
        ' Terreno di tipo 3: lambda 3.5 e Ls ricalcolato.
        su.TipoTerr = 3
        Assert.Equal(3.5, su.terra.Lambda)
        Assert.NotEqual(100 * UbfPiano, su.Ls)
        ' Senza U del pavimento dt somma le sole resistenze superficiali, 0.21 m²K/W.
        su.pavimento.U = 0
        su.CalcLs()
        Assert.Equal(0.3 + 3.5 * 0.21, su.Dt, 9)
        ' Una conduttività del terreno data a mano passa alla copia.
        su.terra.Lambda = 2.5
        su.CalcLs()
        Assert.Equal(su.Ls, su.Clone.Ls, 9)
    End Sub

    <Fact>
    Public Sub TerraConVespaio()
        Dim su As ClsTerra = Terra(1)
        su.pavSosp(0) = 100
        su.pavSosp.U = 1.0
        su.muro.U = 0.6
        su.H = 0.5
        su.TipoScherm = 0
        su.Vvent = 4
        su.Eps = 0.05
        Assert.Equal(116.0, su.Hv, 9)
        Assert.Equal(LsVespaio, su.Ls, 9)
        Assert.Equal(LsVespaio / 100, su(0), 9)
        Assert.Equal(LsVespaio, su.Clone.Ls, 9)
        ' Tipo di schermo e altezza dati per ultimi arrivano a Hv e Ls.
        su.TipoScherm = 1
        Assert.Equal(290.0, su.Hv, 9)
        su.H = 0
        Dim Us As Double = 100 * UbfPiano + 290
        Assert.Equal(100 * Us / (100 + Us), su.Ls, 9)
    End Sub
End Class

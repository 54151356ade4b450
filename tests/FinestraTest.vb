''' <summary>
''' Windows. Without a climate a window has no database: geometry and U only.
''' </summary>
Public Class FinestraTest
    ''' <summary>
    ''' One sash 1.2 x 1.5 m with glass 1.0 x 1.3 m.
    ''' </summary>
    Private Function Finestra() As ClsFinestra
        Dim fin As New ClsFinestra(Nothing)
        fin.Tipo = 1
        fin.Lw = 1.2
        fin.Hw = 1.5
        fin.Lg = 1.0
        fin.Hg = 1.3
        Return fin
    End Function

    <Fact>
    Public Sub Geometria()
        Dim fin As ClsFinestra = Finestra()
        Assert.Equal(1.8, fin.Area, 9)
        Assert.Equal(1.3, fin.trasp.Area, 9)
        Assert.Equal(0.5, fin.telaio.area, 9)
        Assert.Equal(0.5 / 1.8, fin.Ff, 9)
        Assert.Equal(4.6, fin.giuntoTrasp.lungh, 9)
        Assert.Equal(0.0, fin.pann.AreaTot)
        fin(1) = 2
        fin(3) = 1
        Assert.Equal(5.4, fin.AreaTot, 9)
        Assert.Equal(3, fin.NrTot)
    End Sub

    <Fact>
    Public Sub GeometriaConPannello()
        ' Two sashes, each with glass 0.6 x 1.2 over a panel 0.6 x 0.5.
        Dim fin As New ClsFinestra(Nothing)
        fin.Tipo = 2
        fin.Lw = 1.6 : fin.Hw = 2.0 : fin.Lg = 0.6 : fin.Hg = 1.2 : fin.Hg2 = 0.5
        fin.BOpa = 1
        Assert.Equal(2, fin.NrAnte)
        Assert.Equal(1.44, fin.trasp.Area, 9)
        Assert.Equal(0.6, fin.pann(0), 9)
        Assert.Equal(3.2 - 1.44 - 0.6, fin.telaio.area, 9)
        ' Ff is the part that is not glass: frame and panel.
        Assert.Equal(1 - 1.44 / 3.2, fin.Ff, 9)
        Assert.Equal(7.2, fin.giuntoTrasp.lungh, 9)
        Assert.Equal(4.4, fin.giuntoPann.lungh, 9)
        ' Only panels: the whole glass becomes panel.
        fin.BOpa = 2
        Assert.Equal(0.0, fin.trasp.Area)
        Assert.Equal(2 * 0.6 * 1.2, fin.pann(0), 9)
        Assert.Equal(0.0, fin.giuntoTrasp.lungh)
        Assert.Equal(7.2, fin.giuntoPann.lungh, 9)
    End Sub

    <Fact>
    Public Sub SenzaGeometria()
        ' A window given by its area: the geometry setters leave it as it is.
        Dim fin As New ClsFinestra(Nothing)
        fin.Area = 2
        fin.Tipo = 1
        fin.Lg = 1
        fin.Hg = 1
        Assert.Equal(2.0, fin.Area)
        Assert.Equal(1.6, fin.trasp.Area, 9)
        Assert.Equal(0.4, fin.telaio.area, 9)
        Assert.Equal(0.2, fin.Ff)
    End Sub

    Private Function FinestraDoppioVetro() As ClsFinestra
        Dim fin As ClsFinestra = Finestra()
        fin.trasp.NrVetri = 2
        fin.trasp.U = 1.1
        fin.trasp.IntGas(1).IDgas = 2
        fin.telaio.U = 1.4
        fin.telaio.indMat = 1
        fin.TipoDato = 1
        Return fin
    End Function

    <Fact>
    Public Sub Trasmittanza()
        Dim fin As ClsFinestra = FinestraDoppioVetro()
        fin.CalcPsi(1)
        Assert.Equal(0.04, fin.giuntoTrasp.psi)
        Dim U As Double = (1.3 * 1.1 + 0.5 * 1.4 + 4.6 * 0.04) / 1.8
        Assert.Equal(U, fin.U, 9)
        Assert.Equal("Intercapedine con argon", fin.trasp.IntGas(1).descr)
        ' Shutter: DeltaR 0.15 in series, weighted by the fixed Fshut 0.6.
        fin.oscur.tipoTapp = 1
        fin.oscur.perm = 3
        fin.CalcUcorr()
        Dim Ushut As Double = 1 / (1 / U + 0.15)
        Assert.Equal(Ushut, fin.Ushut, 9)
        Assert.Equal(0.6 * Ushut + 0.4 * U, fin.Ucorr, 9)
        ' Detailed psi: a low-E face on pane 1 makes double glazing with one low-E pane.
        fin.trasp(1).epsInt = 0.1
        fin.CalcPsi(0)
        Assert.Equal(0.08, fin.giuntoTrasp.psi)
        fin.giuntoTrasp.bMiglio = 1
        fin.CalcPsi(0)
        Assert.Equal(0.06, fin.giuntoTrasp.psi)
    End Sub

    <Fact>
    Public Sub PsiDettagliatoLowE()
        Dim fin As ClsFinestra = FinestraDoppioVetro()
        ' Uncoated double glazing.
        fin.CalcPsi(0)
        Assert.Equal(0.06, fin.giuntoTrasp.psi)
        ' Coated on pane 2 only: one low-E pane, as coated on pane 1.
        fin.trasp(2).epsEst = 0.1
        fin.CalcPsi(0)
        Assert.Equal(0.08, fin.giuntoTrasp.psi)
        ' Triple glazing with the middle pane coated.
        fin.trasp.NrVetri = 3
        fin.trasp(2).epsEst = 0.837
        fin.trasp(2).epsInt = 0.1
        fin.telaio.indMat = 6
        fin.CalcPsi(0)
        Assert.Equal(0.02, fin.giuntoTrasp.psi)
        ' With two of three panes coated it counts as double glazing with one low-E pane.
        fin.trasp(3).epsEst = 0.1
        fin.CalcPsi(0)
        Assert.Equal(0.05, fin.giuntoTrasp.psi)
    End Sub

    <Fact>
    Public Sub SchermoDaTauRho()
        Dim fin As New ClsFinestra(Nothing)
        fin.trasp.G = 0.6
        fin.trasp.U = 2.0
        fin.scherm.TipoCalc = 2
        fin.scherm.Tau = 0.2
        fin.scherm.Rho = 0.4
        Assert.Equal(0.4, fin.scherm.Alpha, 9)
        fin.scherm.Besterna = 1
        fin.CalcGglsh()
        Assert.Equal(0.19, fin.GglSh, 9)
        Assert.Equal(0.19 / 0.6, fin.scherm.Fshut, 9)
        fin.scherm.Besterna = 0
        fin.CalcGglsh()
        Assert.Equal(0.6 * (1 - 0.6 * 0.4 - 0.4 * 1.875 / 30), fin.GglSh, 9)
        fin.scherm.Besterna = 2
        fin.CalcGglsh()
        Assert.Equal(0.12 + 0.6 * (0.4 + 0.4 * 0.4) * 1.2 / 3, fin.GglSh, 9)
        ' By table: an external light-coloured screen keeps 0.1 of the gains.
        fin.scherm.TipoCalc = 1
        fin.scherm.Tipo = 1
        fin.scherm.Btrasm = 1
        fin.scherm.Besterna = 1
        Assert.Equal(0.1, fin.scherm.Fshut)
        fin.CalcGglsh()
        Assert.Equal(0.06, fin.GglSh, 9)
        ' From Tau and Rho by type: Btrasm 1 and Tipo 1 give Tau 0 and Rho 0.5, so Alpha 0.5.
        fin.scherm.TipoCalc = 2
        fin.scherm.Btrasm = 1
        Assert.Equal(0.5, fin.scherm.Alpha, 9)
        fin.CalcGglsh()
        Assert.Equal(0.5 * 1.25 / 10, fin.GglSh, 9)
    End Sub

    <Fact>
    Public Sub PsiSemplificato()
        Dim fin As ClsFinestra = FinestraDoppioVetro()
        fin.telaio.indMat = 7
        fin.CalcPsi(1)
        Assert.Equal(0.06, fin.giuntoTrasp.psi)
        fin.trasp.NrVetri = 1
        fin.CalcPsi(1)
        Assert.Equal(0.0, fin.giuntoTrasp.psi)
        Assert.Equal((1.3 * 1.1 + 0.5 * 1.4) / 1.8, fin.U, 9)
    End Sub
End Class

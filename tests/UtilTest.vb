''' <summary>
''' Utilities and reference values, no database.
''' </summary>
Public Class UtilTest
    <Fact>
    Public Sub Psicrometria()
        ' Round trips and fixed points pin down the saturation-pressure pair: PressSat(20) must
        ' come within rounding of 2337, and InvPressSat must give back the input temperature to 6
        ' decimals.
        Assert.Equal(2337.0, ZenvozoUtil.PressSat(20), 0)
        Assert.Equal(610.5, ZenvozoUtil.PressSat(0), 6)
        Assert.Equal(14.7, ZenvozoUtil.UmidAss(2337), 1)
        Assert.Equal(20.0, ZenvozoUtil.InvPressSat(ZenvozoUtil.PressSat(20)), 6)
        ' Sotto zero valgono i coefficienti del ghiaccio, in andata e ritorno.
        Assert.Equal(-5.0, ZenvozoUtil.InvPressSat(ZenvozoUtil.PressSat(-5)), 6)
        ' A zero pressure does not raise an error; InvPressSat(0) returns the finite value -265.5.
        Assert.Equal(-265.5, ZenvozoUtil.InvPressSat(0), 6)
    End Sub

    <Fact>
    Public Sub InterpolazioneEstremi()
        Assert.Equal(3.0, ZenvozoUtil.Interp(5, 0, 10, 2, 4))
        ' Interp does not clamp. x = 20 on the range 0..10 extrapolates to 1 + (3 - 1)·2 = 5.
        Assert.Equal(5.0, ZenvozoUtil.Interp(20, 0, 10, 1, 3))
        ' When both bounds are equal (1 and 1), Interp returns the first y, 7, instead of dividing
        ' by zero.
        Assert.Equal(7.0, ZenvozoUtil.Interp(5, 1, 1, 7, 9))
        Dim v() As Double = {1, 5, -3}
        Assert.Equal(5.0, ZenvozoUtil.ValoreMassimo(v))
        Assert.Equal(-3.0, ZenvozoUtil.ValoreMinimo(v))
        ' A Nothing array yields 0 rather than an exception.
        Assert.Equal(0.0, ZenvozoUtil.ValoreMassimo(Nothing))
        Dim z As New ClsCompl With {.Re = 3, .Im = 4}
        Assert.Equal(5.0, ZenvozoUtil.Modulo(3, 4))
        Assert.Equal(5.0, ZenvozoUtil.Modulo(z))
        Assert.Equal(5.0, z.Modulo)
    End Sub

    <Fact>
    Public Sub RegressioneDatiEsatti()
        ' y = 1 + 2·x1 + 3·x2, colonna 1 costante; gli indici partono da 1.
        Dim righe(,) As Double = {{0, 0}, {1, 0}, {0, 1}, {1, 1}, {2, 1}}
        ' The arrays are sized so that indices run from 1; index 0 stays unused. Regr writes its
        ' coefficients into be(1..3).
        Dim Y(5) As Double
        Dim X(5, 3) As Double
        For r As Integer = 1 To 5
            X(r, 1) = 1
            X(r, 2) = righe(r - 1, 0)
            X(r, 3) = righe(r - 1, 1)
            Y(r) = 1 + 2 * X(r, 2) + 3 * X(r, 3)
        Next
        Dim be(3) As Double
        ZenvozoUtil.Regr(Y, X, be)
        Assert.Equal(1.0, be(1), 9)
        Assert.Equal(2.0, be(2), 9)
        Assert.Equal(3.0, be(3), 9)
    End Sub

    <Fact>
    Public Sub ProdottoMatrici()
        Dim A As New ClsMatrCompl
        A.Z11.Re = 1 : A.Z11.Im = 1 : A.Z12.Re = 2 : A.Z22.Im = 1
        Dim B As New ClsMatrCompl
        B.Z11.Re = 1 : B.Z12.Im = 1 : B.Z21.Re = 1 : B.Z22.Re = 1
        ' The product is row by column. C.Z11 = (1+i)·1 + 2·1 = 3+i, and C.Z12 = (1+i)·i + 2·1 =
        ' 1+i. Unset parts stay 0.
        Dim C As ClsMatrCompl = ZenvozoUtil.ProdMat(A, B)
        Assert.Equal({3.0, 1.0}, {C.Z11.Re, C.Z11.Im})
        Assert.Equal({1.0, 1.0}, {C.Z12.Re, C.Z12.Im})
        Assert.Equal({0.0, 1.0}, {C.Z21.Re, C.Z21.Im})
        Assert.Equal({0.0, 1.0}, {C.Z22.Re, C.Z22.Im})
        ' B·A è un'altra matrice: il prodotto non commuta.
        Assert.Equal(1.0, ZenvozoUtil.ProdMat(B, A).Z11.Re)
    End Sub

    <Fact>
    Public Sub Etichette()
        Assert.Equal("marzo", ZenvozoUtil.Mese(3))
        ' Out-of-range months give an empty string. Category codes are case-sensitive, so "gf"
        ' gives "". GiorniMese takes no year, so February is 28.
        Assert.Equal("", ZenvozoUtil.Mese(13))
        Assert.Equal("S", ZenvozoUtil.Orient(1, 1))
        Assert.Equal("Nord", ZenvozoUtil.Orient(5, 0))
        Assert.Equal("Controterra", ZenvozoUtil.NomeCatPonti("GF"))
        Assert.Equal("", ZenvozoUtil.NomeCatPonti("gf"))
        Assert.Equal(28, ZenvozoUtil.GiorniMese(2))
        Assert.Equal(30, ZenvozoUtil.GiorniMese(11))
    End Sub

    <Fact>
    Public Sub FiltriTesto()
        ' Only the comma becomes a dot; existing dots stay, giving "1.234.5".
        Assert.Equal("1.234.5", ZenvozoUtil.VirgPunto("1.234,5"))
        Assert.Equal("l''acqua", ZenvozoUtil.Apo2("l'acqua"))
        Assert.Equal("", ZenvozoUtil.Apo2(Nothing))
        ' Interi and Reali filter single characters. They return vbNullChar for rejected ones, and
        ' Reali maps a comma to a dot.
        Assert.Equal("7"c, ZenvozoUtil.Interi("7"c))
        Assert.Equal(CChar(vbNullChar), ZenvozoUtil.Interi("."c))
        Assert.Equal("."c, ZenvozoUtil.Reali(","c))
        Assert.Equal("-"c, ZenvozoUtil.Reali("-"c))
        Assert.Equal(CChar(vbNullChar), ZenvozoUtil.Reali("x"c))
    End Sub

    <Fact>
    Public Sub ValoriRiferimento()
        ' DefUrif and DefUlim fill the tables read by Urif and Ulim, so they must run first. The
        ' region match is case-sensitive: "Lombardia" gives 1.9, "LOMBARDIA" gives 1.8.
        ZenvozoRif.DefUrif("E")
        Assert.Equal(1.8, ZenvozoRif.Urif(0, 3))
        Assert.Equal(0.26, ZenvozoRif.Urif(1, 1))
        ZenvozoRif.DefUlim("E", "LOMBARDIA")
        Assert.Equal(1.8, ZenvozoRif.Ulim(0, 3))
        ZenvozoRif.DefUlim("F", "LOMBARDIA")
        Assert.Equal(1.6, ZenvozoRif.Ulim(0, 3))
        ZenvozoRif.DefUlim("E", "Lombardia")
        Assert.Equal(1.9, ZenvozoRif.Ulim(0, 3))
        Assert.Equal(50.0, ZenvozoRif.Kfv(1))
        Assert.Equal(65.0, ZenvozoRif.Kfv(0))
        Assert.Equal(0.03, ZenvozoRif.AsolLim(1))
        Assert.Equal(0.04, ZenvozoRif.AsolLim(2))
    End Sub

    <Fact>
    Public Sub H1TlimFasce()
        Assert.Equal(0.65, ZenvozoRif.H1Tlim(1, "E", 0.9))
        Assert.Equal(0.75, ZenvozoRif.H1Tlim(0, "E", 0.4))
        ' The band edge is inclusive. 0.7 still gives 0.55, 0.71 gives 0.5, and a lowercase zone
        ' gives 0.
        Assert.Equal(0.55, ZenvozoRif.H1Tlim(0, "E", 0.7))
        Assert.Equal(0.5, ZenvozoRif.H1Tlim(0, "E", 0.71))
        Assert.Equal(0.58, ZenvozoRif.H1Tlim(0, "B", -0.1))
        Assert.Equal(0.0, ZenvozoRif.H1Tlim(0, "e", 0.2))
    End Sub
End Class

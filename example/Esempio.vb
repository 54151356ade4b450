''' <summary>
''' The part of the host program that loads the library: it opens the databases, builds a
''' climate, a window, a wall and a ground floor, saves the last two and prints what they
''' compute.
''' </summary>
Module Esempio
    Sub Main()
        ZenvozoIO.ImpostaDB()

        ' Province, then commune.
        Dim clima As New ClsClima(ZenvozoIO.conn)
        clima.Sigla = "MI"
        clima.IDcomune = 2
        Console.WriteLine("Comune {0} ({1}), zona {2}, gradi giorno {3:0}", clima.Comune, clima.Prov, clima.Zc, clima.GG)
        For mese As Integer = 1 To 12
            Console.WriteLine("  {0,-10} Te {1,6:0.0} °C   Irr sud {2,5:0.00} kWh/m²", ZenvozoUtil.Mese(mese), clima.Te(mese), clima.Irr(mese, 1))
        Next

        ' A window of one sash facing south, double low-E glazing from the tables, with a shutter.
        Dim fin As New ClsFinestra(clima)
        fin.TipoDato = 1
        fin.telaio.U = 1.4
        fin.telaio.indMat = 1
        fin.Tipo = 1
        fin.Lw = 1.2 : fin.Hw = 1.5 : fin.Lg = 1.0 : fin.Hg = 1.3
        fin.NrVetri = 2
        fin.IndSpess = 2
        fin.IndEps = 1
        fin(1) = 2
        fin.oscur.tipoTapp = 1
        fin.oscur.perm = 3
        fin.CalcUcorr()
        Console.WriteLine("Finestra {0:0.00} m² (vetro {1:0.00}, telaio {2:0.00}), x {3}: U {4:0.00} W/m²K, Ucorr {5:0.00} W/m²K, Asol sud gennaio {6:0.000} m²",
                          fin.Area, fin.trasp.Area, fin.telaio.area, fin.NrTot, fin.U, fin.Ucorr, fin.Asol(1, 1))

        ' A wall of two layers: its U from the layers' resistances and the surface ones.
        Dim muro As New ClsParete(clima)
        muro.descr = "Muro esterno"
        muro.cat = "Parete"
        muro.Orient = 1
        muro(1) = 20
        muro.materiali.Add(New ClsMateriale With {.cat = "MUR", .descr = "Laterizio", .Spess = 0.3, .Lambda = 0.25, .Rho = 800})
        muro.materiali.Add(New ClsMateriale With {.cat = "ISO", .descr = "Polistirene", .Spess = 0.08, .Lambda = 0.035, .Rho = 20})
        Dim resistenza As Double = 0.13 + 0.04
        For Each strato As ClsMateriale In muro.materiali
            resistenza += strato.Res
            muro.Spess += strato.Spess
            muro.MassaSup += strato.MassaSup
        Next
        muro.U = 1 / resistenza
        ZenvozoIO.SalvaParete(ZenvozoIO.connUte, muro, 1)
        Console.WriteLine("Muro {0:0.00} m, {1:0} kg/m², {2:0} m²: U {3:0.000} W/m²K", muro.Spess, muro.MassaSup, muro.AreaTot, muro.U)

        ' A ground floor of 100 m² with 40 m of exposed perimeter over a ventilated crawl space.
        Dim terra As New ClsTerra(clima)
        terra.ambConf = 1
        terra.pavimento(0) = 100
        terra.pavimento.U = 0.5
        terra.pavimento.Spess = 0.3
        terra.pavSosp(0) = 100
        terra.pavSosp.U = 0.8
        terra.muro.U = muro.U
        terra.H = 0.5
        terra.TipoScherm = 1
        terra.Eps = 0.05
        terra.P = 40
        ZenvozoIO.SalvaTerra(ZenvozoIO.connUte, terra, 1)
        Console.WriteLine("Pavimento su vespaio: Hv {0:0.0} W/K, Ls {1:0.0} W/K, U {2:0.000} W/m²K", terra.Hv, terra.Ls, terra(0))

        ZenvozoIO.ChiudiConnServer()
    End Sub
End Module

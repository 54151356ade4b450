''' <summary>
''' The part of the host program that loads the library: it opens the databases, builds a
''' climate and a window and prints what they compute.
''' </summary>
Module Esempio
    Sub Main()
        ZenvozoIO.ImpostaDB()

        ' Province, then commune; IndNorma then reads the hourly year again, now that the
        ' latitude is known, for the irradiance on vertical planes.
        Dim clima As New ClsClima(ZenvozoIO.conn)
        clima.Sigla = "MI"
        clima.IDcomune = 2
        clima.IndNorma = 1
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

        ZenvozoIO.ChiudiConnServer()
    End Sub
End Module

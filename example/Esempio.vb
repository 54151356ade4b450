''' <summary>
''' The part of the host program that loads the library: it opens the databases, builds a
''' climate and prints what it computes.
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

        ZenvozoIO.ChiudiConnServer()
    End Sub
End Module

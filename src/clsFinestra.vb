' Models a window or a group of identical windows. Geometry and type setters split the opening
' into glazing, panel and frame areas and joint lengths, and CalcU turns these into an
' area-weighted U, which CalcUcorr then blends with the value behind a closed shutter. Glazing U
' and G come from the Ug table, and the monthly orientation factors from the Fw table, of the
' SQLite database reached through the climate object's connection. Solar gains multiply a screen
' or shading factor by G, Fw, the glazed fraction, the single-window area and the count for an
' orientation. TipoDato decides whether geometry changes also recompute U, so it should be set
' before the dimensions.
Imports System.Data.SQLite
Partial Public Class ClsFinestra
    Public descr As String
    ''' <summary>
    ''' At 1 or more, changes to the dimensions, Area and Ff recompute U. Only at exactly 1 does a
    ''' new pane count reload U and G from the Ug table. The value is also copied to the frame.
    ''' </summary>
    Private mTipoDato As Byte
    Private mArea As Double
    ''' <summary>
    ''' Number of windows for each of the nine orientation indices 0 to 8. AreaTot and NrTot are
    ''' sums over all of them, and each gain is scaled by the entry for its orientation.
    ''' </summary>
    Private mNr(0 To 8) As Integer
    Private mNrTot As Integer
    Private mAreaTot As Double
    ''' <summary>
    ''' Non-glazed fraction of the window area. It starts at 0.2, is set directly through Ff, or is
    ''' overwritten by CalcArea as 1 minus glass over window area, so panel area counts as
    ''' non-glazed.
    ''' </summary>
    Private mFf As Double = 0.2
    Private mU As Double
    Private mIndEps As Byte
    Private mIndSpess As Byte
    Private mIndGas As Byte
    Private clima As ClsClima
    Private conn As SQLiteConnection
    Public ombre As ClsOmbre


    ''' <summary>
    ''' Solar factor per orientation (0 to 8) and month. The constructor fills months 1 to 12 with
    ''' 1.0, and CalcFw overwrites the months it finds in the Fw table.
    ''' </summary>
    Private mFw(0 To 8, 0 To 12) As Double

    Private mUshut As Double
    Private mUcorr As Double
    ''' <summary>
    ''' Weight given to the shutter value in Ucorr; nothing in this class changes it from 0.6.
    ''' </summary>
    Private mFshut As Double = 0.6
    Public phiSol(0 To 12) As Double
    Public phiEx(0 To 12) As Double
    Public phiSolRif(0 To 12) As Double
    Public oscur As New clsOscur
    Public scherm As New ClsScherm
    ''' <summary>
    ''' Screened total solar transmittance, written by CalcGglsh.
    ''' </summary>
    Private mGglSh As Double
    Public telaio As clsTelaio
    Public trasp As New ClsTrasp
    ''' <summary>
    ''' Opaque panel part: CalcArea writes its area into pann(0), and CalcU reads pann.AreaTot and
    ''' pann.U.
    ''' </summary>
    Public pann As ClsParete

    ''' <summary>
    ''' Glass-to-frame and panel-to-frame joints. CalcArea sets their lengths from the perimeters,
    ''' and CalcU adds length times psi for each.
    ''' </summary>
    Public giuntoTrasp As New clsGiunto
    Public giuntoPann As New clsGiunto
    Private mTipo As Byte
    Private mBopa As Byte
    Private mNrAnte As Byte

    Private mLw As Double
    Private mHw As Double
    Private mLg As Double
    Private mHg As Double
    Private mHg2 As Double
    'Parametri geometrici finestra
    Public Property Lw As Double
        Get
            Return mLw
        End Get
        Set(value As Double)
            mLw = value
            CalcArea()
        End Set
    End Property
    Public Property Hw As Double
        Get
            Return mHw
        End Get
        Set(value As Double)
            mHw = value
            CalcArea()
        End Set
    End Property
    Public Property Lg As Double
        Get
            Return mLg
        End Get
        Set(value As Double)
            mLg = value
            CalcArea()
        End Set
    End Property
    Public Property Hg As Double
        Get
            Return mHg
        End Get
        Set(value As Double)
            mHg = value
            CalcArea()
        End Set
    End Property
    Public Property Hg2 As Double
        Get
            Return mHg2
        End Get
        Set(value As Double)
            mHg2 = value
            CalcArea()
        End Set
    End Property
    Public ReadOnly Property NrAnte As Integer
        Get
            Return mNrAnte
        End Get
    End Property
    Public Property Tipo As Byte
        Get
            Return mTipo
        End Get
        Set(value As Byte)
            mTipo = value
            ' Sash count from the type code: 0 to 4 map to themselves, 5 to 8 subtract 4, and 9
            ' and above subtract 8, so Tipo 6 and Tipo 10 both mean two sashes.
            If mTipo < 5 Then
                mNrAnte = mTipo
            ElseIf mTipo < 9 Then
                mNrAnte = mTipo - 4
            Else
                mNrAnte = mTipo - 8
            End If
            CalcArea()
        End Set
    End Property
    Public Property BOpa As Byte
        Get
            Return mBopa
        End Get
        Set(value As Byte)
            mBopa = value
            CalcArea()
        End Set
    End Property

    ''' <summary>
    ''' Aree e perimetri dalla geometria. Con Lw o Hw a 0 la finestra è data dalla sola area e
    ''' nulla cambia. BOpa 0: solo vetro; 1: vetro Lg x Hg sopra un pannello Lg x Hg2 in ogni anta;
    ''' 2: solo pannelli Lg x Hg. Il telaio è il resto della finestra; Ff è la parte non vetrata.
    ''' </summary>
    Public Sub CalcArea()
        If mLw = 0 Or mHw = 0 Then Exit Sub
        Dim areaVetro As Double = 0
        Dim areaPann As Double = 0
        Dim perVetro As Double = 0
        Dim perPann As Double = 0
        ' A BOpa outside 0 to 2 leaves glass and panel at zero, so the whole window becomes frame
        ' and Ff becomes 1.
        Select Case mBopa
            Case 0
                ' Example with two sashes of glass 0.5 by 1.2 m: glass area is 2 × 0.6 = 1.2 m²
                ' and glass perimeter is 2 × 2 × 1.7 = 6.8 m.
                areaVetro = mNrAnte * mLg * mHg
                perVetro = mNrAnte * 2 * (mLg + mHg)
            Case 1
                areaVetro = mNrAnte * mLg * mHg
                perVetro = mNrAnte * 2 * (mLg + mHg)
                areaPann = mNrAnte * mLg * mHg2
                perPann = mNrAnte * 2 * (mLg + mHg2)
            Case 2
                areaPann = mNrAnte * mLg * mHg
                perPann = mNrAnte * 2 * (mLg + mHg)
        End Select
        ' Continuing the example with a 1.2 by 1.4 m window: area is 1.68, frame is 1.68 - 1.2 =
        ' 0.48, and Ff = 1 - 1.2/1.68 ≈ 0.286. AreaTot is rebuilt for the new single-window area,
        ' but NrTot is left alone.
        mArea = mLw * mHw
        mAreaTot = 0
        For indOrient As Integer = 0 To 8
            mAreaTot += mArea * mNr(indOrient)
        Next
        trasp.Area = areaVetro
        pann(0) = areaPann
        telaio.area = mArea - areaVetro - areaPann
        mFf = 1 - areaVetro / mArea
        giuntoTrasp.lungh = perVetro
        giuntoPann.lungh = perPann
        ' With TipoDato 0, mU keeps the value last written through U.
        If mTipoDato >= 1 Then CalcU()
    End Sub

    ''' <summary>
    ''' Sets the screened transmittance by the screen's calculation mode: 0 keeps the glass G, 1
    ''' scales it by the screen's tabulated Fshut, and 2 derives it from Tau, Rho, Alpha and the
    ''' glass U, with a fixed coefficient chosen by Besterna (1: 5, 0: 30, 2: 3). Only mode 2 writes
    ''' Fshut back to the screen, so Asol and AsolEst then use the ratio computed here.
    ''' </summary>
    Public Sub CalcGglsh()
        Select Case scherm.TipoCalc
            Case 0
                mGglSh = trasp.G
            Case 1
                mGglSh = trasp.G * scherm.Fshut
            Case 2
                '1 - vetro esterno
                Dim tmpGamma As Double
                Select Case scherm.Besterna
                    Case 1
                        tmpGamma = 5.0
                        Dim tmpU As Double
                        Dim tmpUsh As Double
                        tmpU = 10
                        ' With glass U 0, the glazing resistance term drops out. Example with U
                        ' 2.8: tmpUsh = 1/(1/2.8 + 0.2 + 0.1) ≈ 1.522. With G 0.6, Tau 0.2, Rho
                        ' 0.4 and Alpha 0.4, the next line gives 0.12 + 0.061 + 0.024 ≈ 0.205.
                        If trasp.U = 0 Then
                            tmpUsh = 1.0 / (1.0 / tmpGamma + 1.0 / tmpU)
                        Else
                            tmpUsh = 1.0 / (1.0 / trasp.U + 1.0 / tmpGamma + 1.0 / tmpU)
                        End If
                        mGglSh = scherm.Tau * trasp.G + scherm.Alpha * tmpUsh / tmpU + scherm.Tau * (1 - trasp.G) * tmpUsh / tmpGamma
                    Case 0
                        tmpGamma = 30.0
                        Dim tmpU As Double
                        If trasp.U = 0 Then
                            tmpU = tmpGamma
                        Else
                            tmpU = 1.0 / (1.0 / trasp.U + 1.0 / tmpGamma)
                        End If

                        mGglSh = trasp.G * (1 - trasp.G * scherm.Rho - scherm.Alpha * tmpU / tmpGamma)

                    Case 2
                        tmpGamma = 3.0
                        Dim tmpU As Double
                        Dim tmpUsh As Double

                        If trasp.U = 0 Then
                            tmpU = tmpGamma
                        Else
                            tmpU = 1.0 / (1.0 / trasp.U + 1.0 / tmpGamma)
                        End If

                        tmpUsh = tmpU
                        mGglSh = trasp.G * scherm.Tau + trasp.G * (scherm.Alpha + (1 - trasp.G) * scherm.Rho) * tmpUsh / tmpGamma

                End Select
                ' G 0 sets Fshut to 1 instead of dividing by zero. In the example above, the ratio
                ' is 0.205/0.6 ≈ 0.34.
                If trasp.G = 0 Then
                    scherm.Fshut = 1
                Else
                    scherm.Fshut = mGglSh / trasp.G
                End If

        End Select

    End Sub
    Public ReadOnly Property GglSh As Double
        Get
            Return mGglSh
        End Get
    End Property

    Public Property NrVetri As Byte
        Get
            Return trasp.NrVetri
        End Get
        Set(value As Byte)
            ' Changing the pane count reloads the Fw factors for that count; U and G are reloaded
            ' only when TipoDato is exactly 1.
            trasp.NrVetri = value
            CalcFw()
            If mTipoDato = 1 Then CalcUg()

        End Set
    End Property
    ''' <summary>
    ''' Uses the database connection, which the constructor sets only when it receives a climate.
    ''' Each Fw row for the pane count fills one month, chosen by its mese column, with nine
    ''' orientation values read by zero-based position from columns 3 to 11, so the table's column
    ''' order matters. Months with no row keep their earlier values.
    ''' </summary>
    Public Sub CalcFw()
        Dim comm As New SQLiteCommand("SELECT * FROM Fw WHERE vetri=@vetri ORDER BY ID", conn)
        comm.Parameters.AddWithValue("@vetri", trasp.NrVetri)
        Dim reader As SQLiteDataReader
        reader = comm.ExecuteReader
        Dim i As Integer

        If reader.HasRows Then
            While reader.Read
                For i = 0 To 8
                    mFw(i, reader.Item("mese")) = reader.Item(i + 3)
                Next
            End While
        End If
        reader.Close()
        comm.Dispose()
    End Sub

    ''' <summary>
    ''' Gain using the screen's Fshut directly and the month 7 column of Fw, without the shading
    ''' object. Example: Fshut 1, G 0.6, Fw 0.9, Ff 0.286, area 1.68 and two windows give 0.6 × 0.9
    ''' × 0.714 × 1.68 × 2 ≈ 1.30.
    ''' </summary>
    Public Function AsolEst(indOrient As Integer) As Double
        Return scherm.Fshut * trasp.G * mFw(indOrient, 7) * (1 - mFf) * mArea * mNr(indOrient)
    End Function
    ''' <summary>
    ''' Monthly gain. ombre.CalcFshGl runs first so that FshGl for this orientation and month is
    ''' refreshed from the screen's Fshut before it is read. ombre is created only when the
    ''' constructor gets a climate. The other factors are the same as in AsolEst.
    ''' </summary>
    Public Function Asol(indOrient As Integer, indMese As Integer) As Double
        ombre.CalcFshGl(scherm.Fshut, indOrient, indMese)
        Return ombre.FshGl(indOrient, indMese) * trasp.G * mFw(indOrient, indMese) * (1 - mFf) * mArea * mNr(indOrient)
    End Function
    ''' <summary>
    ''' Same as Asol, but with the screen's FshutRif and the Rif factors of ombre.
    ''' </summary>
    Public Function AsolRif(indOrient As Integer, indMese As Integer) As Double
        ombre.CalcFshGlRif(scherm.FshutRif, indOrient, indMese)
        Return ombre.FshGlRif(indOrient, indMese) * trasp.G * mFw(indOrient, indMese) * (1 - mFf) * mArea * mNr(indOrient)
    End Function
    Public Property Eps As Double
        Get
            Return trasp.EpsEst
        End Get
        Set(value As Double)
            trasp.EpsEst = value
        End Set
    End Property
    ''' <summary>
    ''' Setting the count for one orientation rebuilds AreaTot and NrTot over all nine. Indices
    ''' outside 0 to 8 raise IndexOutOfRangeException from the array.
    ''' </summary>
    Default Public Property Nr(Index As Integer) As Integer
        Get

            Return mNr(Index)
        End Get
        Set(value As Integer)
            mNr(Index) = value
            mAreaTot = 0.0
            mNrTot = 0
            For indOrient As Integer = 0 To 8
                mAreaTot += mArea * mNr(indOrient)
                mNrTot += mNr(indOrient)
            Next
        End Set
    End Property

    Public Property Area As Double
        Get
            Return mArea
        End Get
        Set(value As Double)
            ' Direct area entry: frame and glass are split by the current Ff. For example, area 2
            ' with Ff 0.2 gives 0.4 m² of frame and 1.6 m² of glass. Panel area and joint lengths
            ' are not touched.
            mArea = value
            Dim indOrient As Integer
            mAreaTot = 0
            For indOrient = 0 To 8
                mAreaTot += mArea * mNr(indOrient)
            Next
            telaio.area = mFf * mArea
            trasp.Area = (1 - Ff) * Area
            If mTipoDato >= 1 Then CalcU()
        End Set
    End Property
    Public ReadOnly Property AreaTot As Double
        Get
            Return mAreaTot
        End Get
    End Property
    Public ReadOnly Property NrTot As Integer
        Get
            Return mNrTot
        End Get
    End Property
    ''' <summary>
    ''' Picks the glass-to-frame psi; single glazing always gets 0. With bSempl 1, the value depends
    ''' on whether the emissivity index is 0 and on the frame material code, a code outside 1 to 7
    ''' keeps the previous psi, and U is recomputed. Otherwise, the method counts low-E panes and
    ''' takes the lower value of each pair when bMiglio is 1, without recomputing U.
    ''' </summary>
    Public Sub CalcPsi(ByVal bSempl As Byte)
        If bSempl = 1 Then
            If trasp.NrVetri < 2 Then
                giuntoTrasp.psi = 0
            Else
                If mIndEps = 0 Then
                    Select Case telaio.indMat
                        Case 1 To 5
                            giuntoTrasp.psi = 0.04
                        Case 7
                            giuntoTrasp.psi = 0.06
                        Case 6
                            giuntoTrasp.psi = 0
                    End Select
                Else
                    Select Case telaio.indMat
                        Case 1 To 5
                            giuntoTrasp.psi = 0.06
                        Case 7
                            giuntoTrasp.psi = 0.08
                        Case 6
                            giuntoTrasp.psi = 0.02
                    End Select
                End If
            End If
            CalcU()
        Else
            If trasp.NrVetri < 2 Then
                giuntoTrasp.psi = 0
            Else
                'Conteggio vetri Low-E
                Dim nrVetriLowE As Integer = 0
                ' A face counts when its emissivity is 0.8 or less: the inner face of pane 1, the
                ' outer face of the last pane, or either face of a middle pane, each pane at most
                ' once. Example: double glazing with pane 1 epsInt 0.1 and pane 2 at 0.837 gives
                ' one, so 2 - 1 = 1 takes the second branch, and material 7 without bMiglio gives
                ' 0.11.
                If trasp(1).epsInt <= 0.8 Then nrVetriLowE += 1
                For indVetro As Integer = 2 To trasp.NrVetri
                    If indVetro = trasp.NrVetri Then
                        If trasp(indVetro).epsEst <= 0.8 Then nrVetriLowE += 1
                    Else
                        If trasp(indVetro).epsInt <= 0.8 Or trasp(indVetro).epsEst <= 0.8 Then nrVetriLowE += 1
                    End If
                Next
                ' Triple glazing with one low-E pane gives 3 - 1 = 2 and takes this branch.
                If (trasp.NrVetri - nrVetriLowE) > 1 Then 'vetro triplo o con un solo low-e
                    Select Case telaio.indMat
                        Case 6
                            If giuntoTrasp.bMiglio = 1 Then
                                giuntoTrasp.psi = 0.01
                            Else
                                giuntoTrasp.psi = 0.02
                            End If
                        Case 7
                            If giuntoTrasp.bMiglio = 1 Then
                                giuntoTrasp.psi = 0.06
                            Else
                                giuntoTrasp.psi = 0.08
                            End If
                        Case Else
                            If giuntoTrasp.bMiglio = 1 Then
                                giuntoTrasp.psi = 0.05
                            Else
                                giuntoTrasp.psi = 0.06
                            End If
                    End Select
                Else 'vetro doppio+1 low-E oppure doppio normale
                    Select Case telaio.indMat
                        Case 6
                            If giuntoTrasp.bMiglio = 1 Then
                                giuntoTrasp.psi = 0.04
                            Else
                                giuntoTrasp.psi = 0.05
                            End If
                        Case 7
                            If giuntoTrasp.bMiglio = 1 Then
                                giuntoTrasp.psi = 0.08
                            Else
                                giuntoTrasp.psi = 0.11
                            End If
                        Case Else
                            If giuntoTrasp.bMiglio = 1 Then
                                giuntoTrasp.psi = 0.06
                            Else
                                giuntoTrasp.psi = 0.08
                            End If
                    End Select

                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Area-weighted mean of glass, panel and frame U plus joint losses, divided by the window
    ''' area. Example: glass 1.2 m² at 1.1, frame 0.48 m² at 1.4, 6.8 m of joint at 0.06 and no
    ''' panel give (1.32 + 0.672 + 0.408)/1.68 ≈ 1.43. Zero area gives 0 instead of a division by
    ''' zero.
    ''' </summary>
    Public Sub CalcU()
        If mArea = 0 Then
            mU = 0
        Else
            mU = (trasp.Area * trasp.U + pann.AreaTot * pann.U + telaio.area * telaio.U + giuntoTrasp.lungh * giuntoTrasp.psi + giuntoPann.lungh * giuntoPann.psi) / mArea
        End If
        CalcUcorr()
    End Sub
    Public Property Ff As Double
        Get
            Return mFf
        End Get
        Set(value As Double)
            ' Splits the current area by the new fraction, without a panel. For example, Ff 0.3 on
            ' 2 m² gives 0.6 m² of frame and 1.4 m² of glass.
            mFf = value
            trasp.Area = (1 - mFf) * mArea
            telaio.area = mFf * mArea
            If mTipoDato >= 1 Then CalcU()
        End Set
    End Property
    Public Property U As Double
        Get
            Return mU
        End Get
        Set(value As Double)
            ' Direct entry of U: only Ucorr follows, and the area parts are not updated.
            mU = value
            CalcUcorr()
        End Set
    End Property

    Public Property IndEps As Byte
        Get
            Return mIndEps
        End Get
        Set(value As Byte)
            ' Indices 0 to 4 pick the outer emissivity of the transparent part; higher indices
            ' keep the old value. Ug is reloaded before CalcPsi(1) because CalcPsi recomputes U
            ' with whatever glass U it finds.
            mIndEps = value
            Select Case mIndEps
                Case 0
                    trasp.EpsEst = 0.837
                Case 1
                    trasp.EpsEst = 0.2
                Case 2
                    trasp.EpsEst = 0.15
                Case 3
                    trasp.EpsEst = 0.1
                Case 4
                    trasp.EpsEst = 0.05
            End Select
            CalcUg()
            CalcPsi(1)

        End Set
    End Property

    Public Property IndSpess As Byte
        Get
            Return mIndSpess
        End Get
        Set(value As Byte)
            ' Thickness and gas only change the Ug lookup; the window U is not recomputed here.
            mIndSpess = value

            CalcUg()
        End Set
    End Property
    Public Property IndGas As Byte
        Get
            Return mIndGas
        End Get
        Set(value As Byte)
            mIndGas = value
            CalcUg()
        End Set
    End Property
    ''' <summary>
    ''' Reads the first Ug row for pane count, emissivity index and thickness index. The gas index
    ''' selects the column by position, mIndGas + 4, so gas 0 is the fifth column. No matching row
    ''' sets glass U and G to 0, which CalcGglsh handles by dropping the glass resistance and
    ''' setting Fshut to 1.
    ''' </summary>
    Private Sub CalcUg()
        Dim cmdUg As New SQLiteCommand
        cmdUg.Connection = conn
        cmdUg.CommandText = "SELECT * FROM Ug WHERE nrVetri = @nrVetri AND emiss = @emiss AND spess = @spess"
        cmdUg.Parameters.AddWithValue("@nrVetri", trasp.NrVetri)
        cmdUg.Parameters.AddWithValue("@emiss", mIndEps)
        cmdUg.Parameters.AddWithValue("@spess", mIndSpess)
        Dim dataread As SQLiteDataReader = cmdUg.ExecuteReader
        If dataread.HasRows Then
            dataread.Read()
            trasp.U = dataread.Item(mIndGas + 4)
            trasp.G = dataread.Item("G")
        Else
            trasp.U = 0
            trasp.G = 0
        End If
        dataread.Close()

    End Sub
    ''' <summary>
    ''' Ushut adds the shutter's extra resistance DeltaR to 1/U, and Ucorr mixes the two values by
    ''' Fshut. Example: U 1.43 and DeltaR 0.15 give Ushut = 1/(0.7 + 0.15) ≈ 1.18 and Ucorr ≈ 0.6 ×
    ''' 1.18 + 0.4 × 1.43 ≈ 1.28. With U 0, Ucorr is 0 and Ushut keeps its earlier value.
    ''' </summary>
    Public Sub CalcUcorr()
        If mU = 0 Then
            mUcorr = 0
        Else
            mUshut = 1 / (1 / mU + oscur.DeltaR)
            mUcorr = mFshut * mUshut + (1 - mFshut) * mU
        End If
    End Sub
    Public ReadOnly Property Fshut As Double
        Get
            Return mFshut
        End Get
    End Property
    Public ReadOnly Property Ushut As Double
        Get
            Return mUshut
        End Get
    End Property
    Public ReadOnly Property Ucorr As Double
        Get
            Return mUcorr
        End Get
    End Property

    ''' <summary>
    ''' A Nothing climate gives a window with frame and panel but no connection, climate or shading
    ''' object. Fw starts at 1.0 for months 1 to 12, so gains can be computed before CalcFw; month 0
    ''' stays 0.
    ''' </summary>
    Public Sub New(ByRef cli As ClsClima)
        If cli Is Nothing Then
            pann = New ClsParete(Nothing)
            telaio = New clsTelaio
        Else

            clima = cli
            conn = clima.conn
            ombre = New ClsOmbre(clima)
            pann = New ClsParete(clima)
            telaio = New clsTelaio
        End If
        For indMese As Integer = 1 To 12
            For indOrient As Integer = 0 To 8
                mFw(indOrient, indMese) = 1.0
            Next
        Next

    End Sub
    Public Property TipoDato As Byte
        Get
            Return mTipoDato
        End Get
        Set(value As Byte)
            ' Also passed to the frame; setting it does not recompute U by itself.
            mTipoDato = value
            telaio.tipoDato = mTipoDato
        End Set
    End Property

End Class
Public Class clsFinGeom

End Class
''' <summary>
''' Linear thermal bridge whose length times psi gives its conductance; clone copies all four
''' fields.
''' </summary>
Public Class clsGiunto
    Public descr As String
    Public lungh As Double
    Public psi As Double
    ''' <summary>
    ''' A value of 1 selects the lower psi of each pair in the detailed branch of
    ''' ClsFinestra.CalcPsi.
    ''' </summary>
    Public bMiglio As Byte

    Public Function clone() As clsGiunto
        Dim copia As New clsGiunto
        copia.descr = descr
        copia.lungh = lungh
        copia.bMiglio = bMiglio
        copia.psi = psi
        Return copia
    End Function
End Class
''' <summary>
''' Gas layer: setting IDgas to 1 to 4 fills conductivity, density, viscosity and specific heat and
''' rebuilds descr from the name table. clone copies only IDgas, spess and R, and the IDgas setter
''' refills the rest.
''' </summary>
Public Class clsIntercGas
    Public descr As String
    Private mLambda As Double
    Private mRho As Double
    Private mMu As Double
    Private mC As Double
    Private mIDgas As Integer
    Private mSpess As Double
    Private mR As Double
    ''' <summary>
    ''' Names indexed by IDgas; the constructor fills indices 1 to 4 and leaves index 0 unset.
    ''' </summary>
    Private enGas(4) As String

    Public Function clone() As clsIntercGas
        Dim copia As New clsIntercGas
        With copia
            .IDgas = mIDgas
            .spess = mSpess
            .R = mR
        End With
        Return copia
    End Function
    Public ReadOnly Property lambda As Double
        Get
            Return mLambda
        End Get
    End Property
    Public ReadOnly Property rho As Double
        Get
            Return mRho
        End Get
    End Property
    Public ReadOnly Property mu As Double
        Get
            Return mMu
        End Get
    End Property
    Public ReadOnly Property c As Double
        Get
            Return mC
        End Get
    End Property
    Public Property IDgas As Integer
        Get
            Return mIDgas
        End Get
        Set(value As Integer)
            mIDgas = value
            Select Case mIDgas
                Case 1
                    'aria
                    mLambda = 0.02496 'W/mK
                    mRho = 1.232 'kg/m3
                    mMu = 0.00001761 'Pas
                    mC = 1008
                Case 2
                    'argon
                    mLambda = 0.01684 'W/mK
                    mRho = 1.699 'kg/m3
                    mMu = 0.00002164 'Pas
                    mC = 519
                Case 3
                    'SF6
                    mLambda = 0.01275 'W/mK
                    mRho = 6.36 'kg/m3
                    mMu = 0.00001459 'Pas
                    mC = 614
                Case 4
                    'kripton
                    mLambda = 0.009 'W/mK
                    mRho = 3.56 'kg/m3
                    mMu = 0.000024 'Pas
                    mC = 245
            End Select
            descr = "Intercapedine con " & enGas(mIDgas)
        End Set
    End Property

    Public Sub New()
        enGas(1) = "aria"
        enGas(2) = "argon"
        enGas(3) = "SF6"
        enGas(4) = "kripton"
    End Sub

    Public Property R As Double
        Get
            Return mR
        End Get
        Set(value As Double)
            mR = value
        End Set
    End Property
    Public Property spess As Double
        Get
            Return mSpess
        End Get
        Set(value As Double)
            mSpess = value
        End Set
    End Property

End Class
''' <summary>
''' Extra resistance of a closed shutter, looked up by tipoTapp 1 to 4 and class perm 1 to 3. For
''' example, tipoTapp 2 with perm 3 gives 0.22. tipoTapp 0 gives 0, and other combinations keep the
''' previous value.
''' </summary>
Public Class clsOscur
    Private mDeltaR As Double
    Private mTipoTapp As Byte
    Private mPerm As Byte
    Public Function clone() As clsOscur
        Dim copia As New clsOscur
        copia.tipoTapp = mTipoTapp
        copia.perm = mPerm
        ' DeltaR is copied last so that a value set directly, not taken from the tables, survives
        ' the setters above.
        copia.DeltaR = mDeltaR
        Return copia

    End Function

    Public Property perm As Byte
        Get
            Return mPerm
        End Get
        Set(value As Byte)
            mPerm = value
            calcDeltaR()
        End Set
    End Property
    Public Property tipoTapp As Byte
        Get
            Return mTipoTapp
        End Get
        Set(value As Byte)
            mTipoTapp = value
            calcDeltaR()
        End Set
    End Property
    Private Sub calcDeltaR()
        Select Case mTipoTapp
            Case 0
                mDeltaR = 0
            Case 1
                Select Case mPerm
                    Case 1
                        mDeltaR = 0.09
                    Case 2
                        mDeltaR = 0.12
                    Case 3
                        mDeltaR = 0.15
                End Select
            Case 2
                Select Case mPerm
                    Case 1
                        mDeltaR = 0.12
                    Case 2
                        mDeltaR = 0.16
                    Case 3
                        mDeltaR = 0.22
                End Select
            Case 3
                Select Case mPerm
                    Case 1
                        mDeltaR = 0.13
                    Case 2
                        mDeltaR = 0.19
                    Case 3
                        mDeltaR = 0.26
                End Select
            Case 4
                Select Case mPerm
                    Case 1
                        mDeltaR = 0.14
                    Case 2
                        mDeltaR = 0.22
                    Case 3
                        mDeltaR = 0.3
                End Select
        End Select
    End Sub
    Public Property DeltaR As Double
        Get
            Return mDeltaR
        End Get
        Set(value As Double)
            mDeltaR = value
        End Set
    End Property
End Class
''' <summary>
''' Screen whose Tau and Rho setters keep Alpha = 1 - Tau - Rho. TipoCalc 1 takes Fshut from
''' CalcRid's table, TipoCalc 2 fills Tau and Rho from Btrasm and Tipo for ClsFinestra.CalcGglsh,
''' and setting TipoCalc to 0 resets Fshut to 1. A nonzero Tipo moves TipoCalc from 0 to 1.
''' </summary>
Public Class ClsScherm
    Private mTipoCalc As Byte
    Private mTipo As Byte
    Private mBtrasm As Byte
    Private mBesterna As Byte
    Private mFshut As Double = 1.0
    Private mFshutRif As Double = 1.0
    Private mTau As Double
    Private mRho As Double
    Private mAlpha As Double

    Public Property Tau As Double
        Get
            Return mTau
        End Get
        Set(value As Double)
            mTau = value
            mAlpha = 1 - mTau - mRho
        End Set
    End Property
    Public Property Rho As Double
        Get
            Return mRho
        End Get
        Set(value As Double)
            mRho = value
            mAlpha = 1 - mTau - mRho
        End Set
    End Property
    Public ReadOnly Property Alpha As Double
        Get
            Return mAlpha
        End Get
    End Property


    Public Function Clone() As ClsScherm
        Dim copia As New ClsScherm
        copia.TipoCalc = mTipoCalc
        copia.Tipo = mTipo
        copia.Btrasm = mBtrasm
        copia.Besterna = mBesterna
        copia.Tau = mTau
        copia.Rho = mRho
        ' Fshut and FshutRif come last because the TipoCalc, Tipo, Btrasm and Besterna setters
        ' above can rerun CalcRid, which would overwrite the copied Fshut.
        copia.Fshut = mFshut
        copia.FshutRif = mFshutRif
        Return copia
    End Function
    Public Property Tipo As Byte
        Get
            Return mTipo
        End Get
        Set(value As Byte)
            mTipo = value

            If mTipo > 0 Then
                If mTipoCalc = 0 Then
                    mTipoCalc = 1
                End If
            End If

            If mTipoCalc = 1 Then
                CalcRid()
            ElseIf mTipoCalc = 2 Then
                CalcFattori()
            End If


        End Set
    End Property

    Public Property Btrasm As Byte
        Get
            Return mBtrasm
        End Get
        Set(value As Byte)
            mBtrasm = value
            If mTipoCalc = 1 Then
                CalcRid()
            ElseIf mTipoCalc = 2 Then
                CalcFattori()
            End If

        End Set
    End Property
    Public Property TipoCalc As Byte
        Get
            Return mTipoCalc
        End Get
        Set(value As Byte)
            ' Setting TipoCalc to 2 does not run CalcFattori; that happens on the next change of
            ' Tipo or Btrasm.
            mTipoCalc = value
            If mTipoCalc = 0 Then
                mFshut = 1
            End If
            If mTipoCalc = 1 Then
                CalcRid()
            End If

        End Set
    End Property

    Public Property Besterna As Byte
        Get
            Return mBesterna
        End Get
        Set(value As Byte)
            mBesterna = value
            ' Besterna feeds only CalcRid here; in mode 2 it is read by ClsFinestra.CalcGglsh.
            If mTipoCalc = 1 Then
                CalcRid()
            End If
        End Set
    End Property

    Private Sub CalcFattori()
        ' Btrasm fixes Tau and Tipo fixes Rho, and Alpha follows. Values outside the listed cases
        ' keep the previous ones.
        Select Case mBtrasm
            Case 1
                mTau = 0.0
                Select Case mTipo
                    Case 0
                        mRho = 0.7
                    Case 1
                        mRho = 0.5
                    Case 2
                        mRho = 0.3
                    Case 3
                        mRho = 0.1
                End Select
            Case 2
                mTau = 0.2
                Select Case mTipo
                    Case 0
                        mRho = 0.6
                    Case 1
                        mRho = 0.4
                    Case 2
                        mRho = 0.2
                    Case 3
                        mRho = 0.1
                End Select
            Case 3
                mTau = 0.4
                Select Case mTipo
                    Case 0
                        mRho = 0.4
                    Case 1
                        mRho = 0.3
                    Case 2
                        mRho = 0.2
                    Case 3
                        mRho = 0.1
                End Select
        End Select
        ' Example: Btrasm 2 and Tipo 1 give Tau 0.2, Rho 0.4 and Alpha 0.4.
        mAlpha = 1 - mTau - mRho
    End Sub
    ''' <summary>
    ''' Fshut starts at 1 and is replaced from the table by Tipo 1 to 4, Btrasm 1 to 3 and whether
    ''' Besterna is 1. Tipo 4 ignores Btrasm, and unlisted combinations stay at 1. For example, Tipo
    ''' 3, Btrasm 2 and Besterna 0 give 0.57.
    ''' </summary>
    Private Sub CalcRid()
        mFshut = 1.0

        Select Case mTipo
            Case 1
                Select Case mBtrasm
                    Case 1
                        If mBesterna = 1 Then
                            mFshut = 0.1
                        Else
                            mFshut = 0.25
                        End If
                    Case 2
                        If mBesterna = 1 Then
                            mFshut = 0.15
                        Else
                            mFshut = 0.3
                        End If
                    Case 3
                        If mBesterna = 1 Then
                            mFshut = 0.35
                        Else
                            mFshut = 0.45
                        End If
                End Select

            Case 2
                Select Case mBtrasm
                    Case 1
                        If mBesterna = 1 Then
                            mFshut = 0.55
                        Else
                            mFshut = 0.65
                        End If
                    Case 2
                        If mBesterna = 1 Then
                            mFshut = 0.75
                        Else
                            mFshut = 0.8
                        End If
                    Case 3
                        If mBesterna = 1 Then
                            mFshut = 0.95
                        Else
                            mFshut = 0.95
                        End If
                End Select
            Case 3
                Select Case mBtrasm
                    Case 1
                        If mBesterna = 1 Then
                            mFshut = 0.17
                        Else
                            mFshut = 0.42
                        End If
                    Case 2
                        If mBesterna = 1 Then
                            mFshut = 0.37
                        Else
                            mFshut = 0.57
                        End If
                    Case 3
                        If mBesterna = 1 Then
                            mFshut = 0.57
                        Else
                            mFshut = 0.77
                        End If
                End Select
            Case 4
                If mBesterna = 1 Then
                    mFshut = 0.08
                Else
                    mFshut = 0.2
                End If
        End Select


    End Sub
    Public Property Fshut As Double
        Get
            Return mFshut
        End Get
        Set(value As Double)
            mFshut = value
        End Set
    End Property
    ''' <summary>
    ''' Read by ClsFinestra.AsolRif; it is set directly or by Clone, never by CalcRid.
    ''' </summary>
    Public Property FshutRif As Double
        Get
            Return mFshutRif
        End Get
        Set(value As Double)
            mFshutRif = value
        End Set
    End Property
End Class
''' <summary>
''' Plain frame data: ClsFinestra writes area and tipoDato and reads U and indMat.
''' </summary>
Public Class clsTelaio
    Public descr As String
    Public indMat As Byte
    Public tipoMat As Byte
    Public tipoDato As Byte
    Public spess As Double
    Public area As Double
    Public U As Double
    Public Afe As Double
    Public Afi As Double
    Public Afde As Double
    Public Afdi As Double
End Class
''' <summary>
''' Pane data: CalcPsi counts a face as low-E when its emissivity is 0.8 or less.
''' </summary>
Public Class clsVetro
    Public descr As String
    Public spess As Double
    Public lambda As Double
    ' Vetro non trattato: emissività 0.837 sulle due facce, come in CreaTabVetri.
    Public epsInt As Double = 0.837
    Public epsEst As Double = 0.837
    Public tau As Double
    Public rho As Double
End Class
''' <summary>
''' Parte trasparente: fino a tre vetri (indici 1 a 3) e le intercapedini fra il vetro nr e nr + 1.
''' Vetri e intercapedini esistono prima che NrVetri sia impostato.
''' </summary>
Public Class ClsTrasp
    Public descr As String
    Public NrVetri As Byte
    Public bCalcU As Byte = 1
    Public bCalcG As Byte = 1
    ''' <summary>
    ''' Written by ClsFinestra.CalcUg and read for the window U, the gains and the screened
    ''' transmittance.
    ''' </summary>
    Public G As Double
    Public U As Double
    ''' <summary>
    ''' Outer emissivity chosen by ClsFinestra.IndEps, kept separate from the epsEst of each pane.
    ''' </summary>
    Public EpsEst As Double
    Public Area As Double
    Public Incl As Double
    Private mVetri(3) As clsVetro
    Private mIntGas(2) As clsIntercGas

    Default Public ReadOnly Property Item(ByVal nr As Integer) As clsVetro
        Get
            Return mVetri(nr)
        End Get
    End Property
    Public ReadOnly Property IntGas(ByVal nr As Integer) As clsIntercGas
        Get
            Return mIntGas(nr)
        End Get
    End Property

    Public Sub New()
        For nr As Integer = 1 To 3
            mVetri(nr) = New clsVetro
        Next
        For nr As Integer = 1 To 2
            mIntGas(nr) = New clsIntercGas
        Next
    End Sub
End Class

' Builds a site's climate data: monthly outdoor temperatures corrected for altitude, humidity,
' vapour pressure and enthalpy, degree-days with the climate zone and heating days they imply,
' irradiation on eight vertical orientations, shading factors, temperature bins, sky temperature
' and hourly profiles. Rows come from the SQLite connection conn, from ZenvozoIO.conn for sun hour
' angles, and from an hourly OleDb file. mIndNorma picks one of two paths. With 1, a province's
' 8760 hourly records are loaded by LeggiDati and averaged by CalcMedie; with 0, monthly tables
' are read and irradiation is interpolated by latitude between the chosen province and the
' reference province. Each public setter writes its field and then reruns a chain of private Calc
' routines that read fields set earlier in the same chain, so the order of those calls is part of
' the logic.
Imports System.Math
Imports System.Windows.Forms

''' <summary>
''' Climate data for one province or commune, read from conn, ZenvozoIO.conn and the hourly Access
''' file. Setters recompute at once, so Sigla must be set before IDcomune, Alt or SiglaRif. Months
''' and hours are indexed from 1.
''' </summary>
Public Class ClsClima


    'Variabili private che definiscono tutte le proprietà
    Private mIndNorma As Byte = 1                   'indNorma: 0=EN832-0 ---- 1=EN832-1
    ''' <summary>
    ''' Read by CalcGG. 0 scales the reference degree-days by altitude; any other value sums hourly
    ''' degree-hours. The IndNorma setter forces it to 0 for mode 0.
    ''' </summary>
    Private mIndGG As Byte                          'indGG: 0=formola apros - 1=extrapolazione
    ''' <summary>
    ''' The IndNorma setter switches this between 180.84 for mode 1 and 184.05 for mode 0, and the
    ''' initial value matches mode 1.
    ''' </summary>
    Private mIrrMediaRoma As Double = 180.84
    ''' <summary>
    ''' Used together with mSigla to select one row of the comuni table in SelComune.
    ''' </summary>
    Private mIDcomune As Integer                    'ID del comune
    Private mSigla As String                        'Sigla Provincia
    Private mSiglaRif As String                     'Sigla Provincia Riferimento
    Private mProv As String                         'Provincia
    Private mComune As String                       'Comune
    Private mRegione As String                      'Regione
    Private mZc As String                           'Zona Climatica
    Private mLatGr As Double                        'Latitudine (gradi interi)
    Private mLongGr As Double                       'Longitudine (gradi interi)
    ''' <summary>
    ''' Decimal degrees, mLatGr + mLatMin/60. Within this class only CalcLat assigns it. It chooses
    ''' the latitude brackets in CalcIrrOra, CalcolaOmbre and CalcOmega, and it is the interpolation
    ''' point there and in CalcIrr.
    ''' </summary>
    Protected mLat As Double                        'Latitudine (gradi sessag)
    Private mLatMin As Integer                      'Latitudine (min sessag)
    Private mLongMin As Integer                     'Longitudine (min sessag)
    ''' <summary>
    ''' Decimal degrees. Irradianza uses it to shift clock time to solar time.
    ''' </summary>
    Private mLong As Double                         'Longitudine (gradi sessag)
    ''' <summary>
    ''' Set from the province row by SelSigla, recomputed for altitude by CalcT, and written
    ''' directly by the Tprog setter. It feeds CalcFC and the spread of the bins in CalcBin.
    ''' </summary>
    Private mTprog As Double                        'temp.progetto
    Private mTprogRif As Double
    Private mTme As Double                          'temp.media esterna
    ''' <summary>
    ''' Mean of mTe weighted by heating days per month, worked out in CalcTme.
    ''' </summary>
    Private mTmeRisc As Double
    Private mFC As Double                           'fatt. Corr.
    Private mAlt As Double                          'Altezza slm
    ''' <summary>
    ''' Altitude that the monthly and hourly temperatures refer to. It comes from the quota column,
    ''' and CalcT and CalcGG correct against it.
    ''' </summary>
    Private mAltRif As Double                       'Altezza riferimento slm
    ''' <summary>
    ''' Altitude from the alt column. It is the reference only for mTprog and mTmax in CalcT, not
    ''' for mTe.
    ''' </summary>
    Private mAltRifProg As Double                   'Altezza riferimento progetto
    ''' <summary>
    ''' Baseline for the mIndGG = 0 degree-day formula. After SelComune it equals the commune's own
    ''' altitude, so mGG starts equal to mGGrif.
    ''' </summary>
    Private mAltCom As Double                       'Altezza comune slm
    ''' <summary>
    ''' Stored as 1/delta from the province row and used as degrees per metre. For example, delta
    ''' 200 gives 0.005, so a site 400 m higher is 2 °C colder.
    ''' </summary>
    Private mDelta As Double                        'Delta Temp: press -> alt
    ''' <summary>
    ''' Cleared to empty when SelComune finds no matching commune.
    ''' </summary>
    Private mIstat As String                        'Codice Istat
    Private mIms As Double                          'Irradianza media estiva

    ''' <summary>
    ''' Heating days per month. The constructor gives January, February and December their full
    ''' month and March to November zero. CalcGG later rewrites only months 3, 4, 10 and 11, so
    ''' months 5 to 9 stay zero.
    ''' </summary>
    Private mRisc(12) As Integer      'giorni acceso+spento per mese
    ''' <summary>
    ''' Sum of mRisc over the twelve months, recomputed at the end of each CalcGG.
    ''' </summary>
    Private mDrisc As Integer       'giorni acceso totali
    ''' <summary>
    ''' These four fields give the start and end day and month of the heating season, chosen per
    ''' climate zone in CalcGG.
    ''' </summary>
    Private mRiscGiornoIni As Integer
    Private mRiscGiornoFin As Integer
    Private mRiscMeseIni As Integer
    Private mRiscMeseFin As Integer

    ''' <summary>
    ''' Monthly means after the altitude correction in CalcT; mTeRif holds them before correction.
    ''' </summary>
    Private mTe(12) As Double
    Private mTeRif(12) As Double
    ''' <summary>
    ''' Indexed (month, orientation). Column 0 is the horizontal total. Columns 1 to 8 are vertical
    ''' surfaces: in mode 1 CalcMedie fills them at azimuths 0, π/4, π/2, 3π/4, π, −3π/4, −π/2,
    ''' −π/4; in mode 0 CalcIrr interpolates them.
    ''' </summary>
    Private mIrr(12, 8) As Double
    Private mIrrDir(12) As Double
    Private mIrrDiff(12) As Double
    ''' <summary>
    ''' Ground temperature and its saturation pressure per month, both from CalcTerra.
    ''' </summary>
    Private mTeTerra(12) As Double
    Private mPressTerra(12) As Double
    ''' <summary>
    ''' Sky temperature and net radiative term per month, both from CalcExtraFlusso.
    ''' </summary>
    Private mTsky(12) As Double
    Private mHr(12) As Double
    ''' <summary>
    ''' Indexed (hour 1 to 24, month). Filled by CalcTora from mTe, mPh and mDeltaT.
    ''' </summary>
    Private mTempOraCG(24, 12) As Double
    ''' <summary>
    ''' Daily temperature swing per month. It is read from the deltaT table only on the mode 0 path
    ''' of SelSigla.
    ''' </summary>
    Private mDeltaT(12) As Double
    ''' <summary>
    ''' Hourly shape factors (hour, month) from the ph table, loaded at the end of the Sigla setter.
    ''' </summary>
    Private mPh(24, 12) As Double
    ''' <summary>
    ''' Hourly weights set in the constructor. Hours 0, 4, 5, 6, 23 and 24 keep the default zero.
    ''' </summary>
    Private mPw(24) As Double
    ''' <summary>
    ''' Read from the ZR column. When it is "B", the Sigla setter maps the ph columns to months with
    ''' a one-column shift.
    ''' </summary>
    Private mZonaR As String = "A"
    Private mFshut(12) As Double
    Private mTint As Double = 20                         'Temp.Interna
    Private mTintE As Double = 26                       'Temp.Interna Estiva SOGLIA
    ''' <summary>
    ''' mGG is the site value from CalcGG. mGGrif is the tabulated value from the prov or comuni
    ''' row.
    ''' </summary>
    Private mGG As Double                               ' gradi X giorno
    Private mGGrif As Double                            ' gradi X giorno prov. riferimento
    ''' <summary>
    ''' Bounds interpolated on mGG from the zone tables at the end of CalcGG.
    ''' </summary>
    Private mFAmin As Double                            'Valori estremi 
    Private mFAmax As Double
    Private mFVmin As Double
    Private mFVmax As Double

    Private mVvent(12) As Double
    ''' <summary>
    ''' Annual mean of mVvent from CalcMedie in mode 1. In mode 0 it is taken straight from the
    ''' vento column.
    ''' </summary>
    Private mVventM As Double
    ''' <summary>
    ''' Dividing these by the saturation pressure gives relative humidity in CalcUrel, so they act
    ''' as vapour partial pressures.
    ''' </summary>
    Private mPressRif(12) As Double    'pressioni mensili priv. riferim
    Private mPress(12) As Double       'pressioni mensili
    Private mUrel(12) As Double
    Private mH(12) As Double


    'dim db database per funzioni Sql
    Public conn As SQLite.SQLiteConnection


    'Nuove variabili EN832 ORARIO
    Private mDeltaSol(12) As Double
    ''' <summary>
    ''' One value per month in radians, filled by CalcOmega. IrradiazioneGiorno uses it as the bound
    ''' of the daylight interval and returns zeros while month 1 is still 0.
    ''' </summary>
    Private mOmegaSol(12) As Double 'Spazio in Rad che l'angolo orario dal sorgere e tramonto del sole
    ''' <summary>
    ''' These six hourly arrays cover the 8760 hours of a year. LeggiDati fills them from index 1 in
    ''' month, day and hour order; index 0 is unused.
    ''' </summary>
    Protected mTempOra(8760) As Double                           'Temp.oraria mese x ora
    Protected mUrOra(8760) As Double                             'UR  oraria per mese x ora
    Protected mPressOra(8760) As Double                          'Press oraria per mese x ora
    Protected mVventOra(8760) As Double                          'Vent oraria per mese x ora
    Protected mRadDirHora(8760) As Double                        'Rad Diret oraria per mese x ora
    Protected mRadDiffHora(8760) As Double                       'Rad Diff oraria per mese x ora
    ''' <summary>
    ''' Degrees and minutes of the first province come from SelSigla and those of the second from
    ''' SelSiglaRif. They give the two latitude points for the mode 0 interpolation.
    ''' </summary>
    Private mLatGrProv1 As Integer
    Private mLatGrProv2 As Integer
    Private mLatMinProv1 As Integer
    Private mLatMinProv2 As Integer

    Private mLatProv1 As Double
    Private mLatProv2 As Double
    ''' <summary>
    ''' Irradiance of each province. CalcIrr interpolates mIms between them.
    ''' </summary>
    Private mImsProv1 As Double
    Private mImsProv2 As Double

    ''' <summary>
    ''' Monthly values (month, column) as read from IrrMese. Column 0 has already had column 6
    ''' added, and CalcIrr reads column 6 as the diffuse part.
    ''' </summary>
    Private mIrrProv1(12, 8) As Double
    Private mIrrProv2(12, 8) As Double

    ''' <summary>
    ''' Summer maximum from the province row. CalcT turns it into mTmax with the same correction as
    ''' mTprog.
    ''' </summary>
    Private mTmaxRif As Double
    Private mTmax As Double
    Private mDeltaEst As Double
    ''' <summary>
    ''' Summer daily profile filled in the constructor. CalcTora takes mTmax − F(h)·mDeltaEst, so
    ''' with Tmax 33 and DeltaEst 10, hour 5 (F = 1) gives 23 and hour 15 (F = 0) gives 33.
    ''' </summary>
    Private F(24) As Double
    ''' <summary>
    ''' Index 0 holds a copy of hour 24, set in CalcTora.
    ''' </summary>
    Private mTempOraEst(24) As Double
    ''' <summary>
    ''' Indexed (hour, orientation 0 to 8) from CalcIrrOra, after interpolation on latitude and
    ''' clamping at zero.
    ''' </summary>
    Private mIrrOra(24, 8) As Double

    'Temperature bin
    Private mTbinH(,) As Double
    ''' <summary>
    ''' Like mTbinH, sized again by CalcBin as (month, bin − mBinMin). Hours use calendar days here
    ''' and heating days in mTbinH.
    ''' </summary>
    Private mTbinW(,) As Double
    ''' <summary>
    ''' Integer temperatures bounding the bins, searched in CalcBin from the January and July means.
    ''' </summary>
    Private mBinMin As Integer
    Private mBinMax As Integer
    'ombreggiatura
    Private mFhor(12, 8, 4) As Double
    Private mFov(12, 8, 3) As Double
    Private mFfin(12, 8, 3) As Double
    ''' <summary>
    ''' Diffuse factors indexed by angle only, filled from the Fdiff table.
    ''' </summary>
    Private mFhorD(4) As Double
    Private mFovD(3) As Double
    Private mFfinD(3) As Double

    ''' <summary>
    ''' Ground reflectance used in the reflected term of both IrradiazioneGiorno and Irradianza.
    ''' </summary>
    Private mRho As Double = 0.2


    ''' <summary>
    ''' Rebuilds the winter hourly temperatures for every month and the summer design day, then the
    ''' interruption factors that depend on them.
    ''' </summary>
    Private Sub CalcTora()
        'calcolo delle temp orarie
        Dim i, j As Integer
        For i = 1 To 24
            For j = 1 To 12
                ' Monthly mean plus shape factor times swing. For example, mTe 5, mPh 0.5 and
                ' mDeltaT 8 give 9.
                mTempOraCG(i, j) = mTe(j) + mPh(i, j) * mDeltaT(j)
            Next
        Next

        For i = 1 To 24
            mTempOraEst(i) = mTmax - F(i) * mDeltaEst
        Next
        ' Hour 0 repeats hour 24, so index 0 works as the hour before hour 1 of a repeating day.
        mTempOraEst(0) = mTempOraEst(24)

        ' CalcFshut reads mTempOraCG, so it has to run after the loop above.
        CalcFshut()

    End Sub

    ''' <summary>
    ''' Reads hourly irradiation for the two tabulated latitudes around mLat and interpolates every
    ''' orientation column into mIrrOra.
    ''' </summary>
    Private Sub CalcIrrOra()
        ' chiamare dopo CalcPh
        Dim Lat1, Lat2, j As Integer
        Dim irrLat1(8), irrLat2(8) As Double
        Dim comm As SQLite.SQLiteCommand
        Dim rs As SQLite.SQLiteDataReader

        ' VB takes the first Case that matches, so exactly 40 falls in the 38–40 pair and exactly
        ' 42 in 40–42. Any latitude under 38 still uses 38/40, and any above 44 uses 44/46.
        Select Case mLat
            Case 0 To 40
                Lat1 = 38
                Lat2 = 40
            Case 40 To 42
                Lat1 = 40
                Lat2 = 42
            Case 42 To 44
                Lat1 = 42
                Lat2 = 44
            Case Else
                Lat1 = 44
                Lat2 = 46
        End Select
        comm = New SQLite.SQLiteCommand
        comm.Connection = conn
        comm.CommandText = "SELECT * FROM IrrOra "
        ' Only the two integer brackets are concatenated into the SQL text.
        comm.CommandText += "WHERE latit=" & Lat1 & " OR latit=" & Lat2 & " "
        ' Ordering by hour and then latitude makes each hour come as two consecutive rows, the
        ' lower latitude first. The loop depends on that pairing.
        comm.CommandText += "ORDER BY ora,latit"

        rs = comm.ExecuteReader
        While rs.Read
            For j = 0 To 8
                ' The values for orientations 0 to 8 start at column 2 of the row.
                irrLat1(j) = CDbl(rs(j + 2))
            Next
            ' The second Read moves to the higher-latitude row of the same hour. Each hour must
            ' have both latitudes present, or the pairs slip.
            rs.Read()
            For j = 0 To 8
                irrLat2(j) = CDbl(rs(j + 2))
                mIrrOra(CInt(rs("ora")), j) = ZenvozoUtil.Interp(mLat, Lat1, Lat2, irrLat1(j), irrLat2(j))
                ' A negative interpolated value is clamped to zero.
                If mIrrOra(CInt(rs("ora")), j) < 0 Then mIrrOra(CInt(rs("ora")), j) = 0
            Next
        End While
        rs.Close()
    End Sub

    ''' <summary>
    ''' IrrOra(0:24,0:8)
    ''' </summary>
    ''' <param name="indOra">Ora della giornata</param>
    ''' <param name="indOrient">Indice Orient</param>
    Default Public ReadOnly Property IrrOra(ByVal indOra As Integer, ByVal indOrient As Integer) As Double
        Get
            ' A negative orientation index returns 0 instead of indexing the array.
            If indOrient < 0 Then Return 0
            Return mIrrOra(indOra, indOrient)
        End Get
    End Property

    ''' <summary>
    ''' Loads one province's hourly year from the password-protected datiOrari.mdb under the
    ''' application path, then derives the monthly means and the degree-days from it.
    ''' </summary>
    Private Sub LeggiDati(ByVal sig As String)
        'LEGGE DA DATABASE IN ACCESS I DATI PER LA SIGLA SIG
        Dim dbconnStr As String
        Dim dbconn As New OleDb.OleDbConnection()
        dbconnStr = "Provider=Microsoft.Jet.OLEDB.4.0;"
        dbconnStr += "Data Source=" & ZenvozoIO.percorsoAppl & "\DATI\datiOrari.mdb;"
        dbconnStr += "Jet OLEDB:Database Password=" & ZenvozoIO.psswd & ";"

        dbconn.ConnectionString = dbconnStr
        Try
            dbconn.Open()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' If the file cannot be opened, the user sees the message and nothing is reloaded. The
            ' hourly arrays and all values derived from them keep their previous contents.
            Exit Sub
        End Try


        Dim comm As OleDb.OleDbCommand
        comm = New OleDb.OleDbCommand("SELECT * FROM datiOrari WHERE sigla=? ORDER BY mese,giorno,ora", dbconn)
        ' A Nothing sigla is sent as an empty string, which matches no row and leaves the arrays
        ' unchanged.
        comm.Parameters.AddWithValue("@sigla", If(sig, ""))
        Dim rs As OleDb.OleDbDataReader
        rs = comm.ExecuteReader
        ' The hourly arrays are 1-based, as CalcMedie and CalcGG read them.
        Dim i As Integer = 1
        While rs.Read
            mTempOra(i) = CDbl(rs("temp"))
            mRadDirHora(i) = CDbl(rs("radDir"))
            mRadDiffHora(i) = CDbl(rs("radDif"))
            mPressOra(i) = CDbl(rs("press"))
            mVventOra(i) = CDbl(rs("vVent"))
            ' Relative humidity for the hour is the stored vapour pressure divided by the
            ' saturation pressure at that hour's temperature.
            mUrOra(i) = mPressOra(i) / ZenvozoUtil.PressSat(mTempOra(i))
            ' The index only grows, so the file must hold at most 8760 rows for a sigla to stay
            ' inside the arrays.
            i = i + 1
        End While
        dbconn.Close()
        dbconn.Dispose()

        ' Both calls read the hourly arrays filled just above. CalcMedie also runs CalcT, so the
        ' temperatures are corrected for altitude before CalcGG sets the zone.
        CalcMedie()
        CalcGG()
    End Sub



    ''' <summary>
    ''' Walks the 8760 hourly values in calendar order and reduces them to monthly means and daily
    ''' irradiation totals, then computes the vertical irradiation for eight azimuths from those
    ''' totals.
    ''' </summary>
    Private Sub CalcMedie()
        'Calcolcare medie mensili su i valori orari

        '-temp - press - urel - vent
        '-irr.diret,irr.diff. - irrigazione
        '-irr oraria max

        Dim i, iHora, iDays, j, m As Integer
        ' iHora starts at the Integer default 0 and is increased before each use, so the first
        ' hour read is index 1, matching LeggiDati.
        Dim Td, Pd, rD, rDiff, Vd As Double
        mVventM = 0
        m = 1
        Dim irrMax As Double
        Dim az As Double
        Do
            Td = 0
            Pd = 0
            Vd = 0
            rD = 0
            rDiff = 0

            iDays = ZenvozoUtil.GiorniMese(m)


            For i = 1 To iDays
                For j = 1 To 24
                    iHora += 1
                    Td += mTempOra(iHora)
                    Pd += mPressOra(iHora)
                    Vd += mVventOra(iHora)
                    rD += mRadDirHora(iHora)
                    rDiff += mRadDiffHora(iHora)
                Next
            Next
            ' Means divide by the month's hours. For example, a 31-day month whose temperatures
            ' add up to 7440 gives 7440/744 = 10.
            mTeRif(m) = Td / (24 * ZenvozoUtil.GiorniMese(m))
            mPressRif(m) = Pd / (24 * ZenvozoUtil.GiorniMese(m))
            mVvent(m) = Vd / (24 * ZenvozoUtil.GiorniMese(m))
            mUrel(m) = mPressRif(m) / ZenvozoUtil.PressSat(mTeRif(m))
            ' Irradiation sums are divided by 1000 and by the days, giving a mean daily total for
            ' the month.
            mIrrDir(m) = rD / (1000 * ZenvozoUtil.GiorniMese(m))
            mIrrDiff(m) = rDiff / (1000 * ZenvozoUtil.GiorniMese(m))
            mIrr(m, 0) = mIrrDir(m) + mIrrDiff(m)

            ' irrMax keeps the largest monthly horizontal total. At the end it becomes mIms =
            ' 1000·irrMax/24, so irrMax 7.2 gives 300.
            If irrMax < mIrr(m, 0) Then irrMax = mIrr(m, 0)
            mVventM += mVvent(m)
            m += 1
        Loop While m <= 12

        mVventM /= 12
        ' Each j sets an azimuth measured from south for a vertical surface (beta = π/2).
        ' IrradiazioneGiorno needs mIrrDir and mIrrDiff from the loop above, and mOmegaSol from
        ' CalcOmega.
        For j = 1 To 8
            Select Case j
                Case 1
                    az = 0
                Case 2
                    az = Math.PI / 4
                Case 3
                    az = Math.PI / 2
                Case 4
                    az = 3 * Math.PI / 4
                Case 5
                    az = Math.PI
                Case 6
                    az = -3 * Math.PI / 4
                Case 7
                    az = -Math.PI / 2
                Case 8
                    az = -Math.PI / 4
            End Select
            Dim irrG() As Double
            irrG = IrradiazioneGiorno(Math.PI / 2, az)
            For i = 1 To 12
                mIrr(i, j) = irrG(i)
            Next
        Next

        mIms = 1000 * irrMax / 24
        ' CalcT corrects the fresh mTeRif for altitude into mTe and cascades through the dependent
        ' routines. CalcUrel then recomputes humidity from the new pair.
        CalcT()
        CalcUrel()
    End Sub


    Private Sub CalcIrr(Optional ByVal indMese As Integer = 0, Optional ByVal indOrient As Integer = 0)
        'calcola irraggiamento medio x tutti i mesi 
        'e all'orientamento i
        'USARE SOLO PER EN832-0
        mIms = ZenvozoUtil.Interp(mLat, mLatProv1, mLatProv2, mImsProv1, mImsProv2)
        ' With no month given, every month and orientation is rebuilt. Otherwise only one cell is
        ' rebuilt, with the same column mapping.
        If indMese = 0 Then
            For m As Integer = 1 To 12
                ' Columns 0 to 5 are taken by position from the stored tables.
                For i As Integer = 0 To 5
                    mIrr(m, i) = ZenvozoUtil.Interp(mLat, mLatProv1, mLatProv2, mIrrProv1(m, i), mIrrProv2(m, i))
                Next
                ' Orientations 6, 7 and 8 reuse stored columns 4, 3 and 2 (10 − i), mirroring the
                ' orientations on the other side.
                For i As Integer = 6 To 8
                    mIrr(m, i) = ZenvozoUtil.Interp(mLat, mLatProv1, mLatProv2, mIrrProv1(m, 10 - i), mIrrProv2(m, 10 - i))
                Next
                ' Column 6 of the stored tables is read as the diffuse part.
                mIrrDiff(m) = ZenvozoUtil.Interp(mLat, mLatProv1, mLatProv2, mIrrProv1(m, 6), mIrrProv2(m, 6))
            Next
        Else
            If indOrient < 6 Then
                mIrr(indMese, indOrient) = ZenvozoUtil.Interp(mLat, mLatProv1, mLatProv2, mIrrProv1(indMese, indOrient), mIrrProv2(indMese, indOrient))
            Else
                mIrr(indMese, indOrient) = ZenvozoUtil.Interp(mLat, mLatProv1, mLatProv2, mIrrProv1(indMese, 10 - indOrient), mIrrProv2(indMese, 10 - indOrient))
            End If
        End If


    End Sub

    Public ReadOnly Property Tmax() As Double
        Get
            Return mTmax
        End Get
    End Property


    Public ReadOnly Property BinMin() As Integer
        Get
            Return mBinMin
        End Get
    End Property
    Public ReadOnly Property BinMax() As Integer
        Get
            Return mBinMax
        End Get
    End Property

    Public ReadOnly Property TbinH(ByVal indMese As Integer, ByVal bin As Integer) As Double
        Get
            Return mTbinH(indMese, bin)
        End Get
    End Property
    Public ReadOnly Property TbinW(ByVal indMese As Integer, ByVal bin As Integer) As Double
        Get
            Return mTbinW(indMese, bin)
        End Get
    End Property
    ''' <summary>
    ''' Treats each month's daily mean temperatures as a normal distribution around mTe and turns it
    ''' into hours per integer temperature bin, for heating days and for the whole month.
    ''' </summary>
    Private Sub CalcBin()
        'Calcola le temp bin e le frazioni orarie di penetrazione, per ogni mese
        'le frazioni orarie sono relative al periodo acceso o spento
        Dim k() As Double
        ReDim k(12)
        Dim SigmaMese, Kb, ga As Double
        Dim i, Ts As Integer

        'CALCOLO PARAMETRI PER PRIMO MESE continuazione rampa spegnimento
        k(1) = 1.8 + mIrr(1, 0) * 3.6 * 0.16
        ' The irradiation terms added here and on the line above cancel, so k(1) depends only on
        ' mTe(1) − mTprog. For example, a difference of 10 gives 1.8 − 0.502 − 1.5825 + 6.375 =
        ' 6.0905.
        k(1) += -0.502 - 0.15825 * (mTe(1) - mTprog) + 0.06375 * (mTe(1) - mTprog) ^ 2 - 0.16 * mIrr(1, 0) * 3.6

        'CALCOLO PARAMETRI PER ALTRI MESI
        For i = 2 To 12
            k(i) = 1.8 + mIrr(i, 0) * 3.6 * 0.16

            ' February and December add half of the January correction, still computed from month
            ' 1. The other months keep only the irradiation-based spread.
            If i = 2 Or i = 12 Then
                k(i) += 0.5 * (-0.502 - 0.15825 * (mTe(1) - mTprog) + 0.06375 * (mTe(1) - mTprog) ^ 2 - 0.16 * mIrr(1, 0) * 3.6)
            End If

        Next

        'SCELTA TEMP BIN MENSILE PER NORD
        ga = 0.015

        'ricerca MINIMO
        mBinMin = CInt(mTe(1))
        ' Starts at the rounded January mean and steps down while the density is above ga, then
        ' steps back one. mBinMin ends as the coldest bin still above the threshold. If the
        ' starting density is already at or below ga, it stays at the rounded mean.
        Kb = KbinMese(mBinMin, 1, k(1))
        While Kb > ga
            mBinMin -= 1
            Kb = KbinMese(mBinMin, 1, k(1))
            If Kb < ga Then
                mBinMin += 1
                Exit While
            End If
        End While

        'ricerca MASSIMO
        mBinMax = CInt(mTe(7))
        ' Same search upward from the rounded July mean, giving the warmest bin still above ga.
        Kb = KbinMese(mBinMax, 7, k(7))
        While Kb > ga
            mBinMax += 1
            Kb = KbinMese(mBinMax, 7, k(7))
            If Kb < ga Then
                mBinMax -= 1
                Exit While
            End If
        End While
        'CALCOLO TEMP BIN-OREFRAZIONI

        ReDim mTbinH(12, mBinMax - mBinMin)
        ' ReDim drops the earlier contents, so the bin tables are rebuilt from nothing on every
        ' call.
        ReDim mTbinW(12, mBinMax - mBinMin)

        For i = 1 To 12
            SigmaMese = 0
            For Ts = mBinMin To mBinMax
                Kb = KbinMese(Ts, i, k(i))
                ' Only bins above ga get hours. The others stay zero after the ReDim.
                If Kb > ga Then
                    SigmaMese += Kb
                    mTbinH(i, Ts - mBinMin) = Kb * 24 * Risc(i)
                    mTbinW(i, Ts - mBinMin) = Kb * 24 * ZenvozoUtil.GiorniMese(i)
                End If
            Next
            For Ts = mBinMin To mBinMax
                ' Dividing by the sum of the kept densities makes each month's H bins add up to
                ' 24·Risc(i) and its W bins to 24·days. For example, densities 0.3 and 0.1 in a
                ' 31-day month give W of 558 and 186, which add up to 744.
                mTbinH(i, Ts - mBinMin) = mTbinH(i, Ts - mBinMin) / SigmaMese
                mTbinW(i, Ts - mBinMin) = mTbinW(i, Ts - mBinMin) / SigmaMese

            Next
        Next

    End Sub

    ''' <summary>
    ''' Normal density at bin for a mean of mTe(mese) and a standard deviation of sigma.
    ''' </summary>
    Private Function KbinMese(ByVal bin As Integer, ByVal mese As Integer, ByVal sigma As Double) As Double

        Return Exp(-0.5 * (bin - mTe(mese)) ^ 2 / sigma ^ 2) / (sigma * Sqrt(2 * Math.PI))

    End Function

    ''' <summary>
    ''' Loads the horizon, overhang and fin shading factors for the two tabulated latitudes around
    ''' mLat, interpolates each month, orientation and angle index, then reads the
    ''' latitude-independent diffuse factors.
    ''' </summary>
    Private Sub CalcolaOmbre()
        ' fhor , fov e ffin per tre valori dell'angolo orizzontale e 4 (5)per quello verticale (dal piano) 

        Dim Lat1, Lat2 As Integer
        Dim fLat1(12, 8, 4) As Double 'mese,latitudine,Iinterpola,orientament alpha, beta
        Dim fLat2(12, 8, 4) As Double
        Dim comm As New SQLite.SQLiteCommand
        Dim rs As SQLite.SQLiteDataReader
        Dim i, j, k As Integer


        ' The brackets are two degrees wide. Because the first matching Case wins, exactly 38 uses
        ' 36/38, and anything under 36 still uses 36/38.
        Select Case mLat
            Case 0 To 38
                Lat1 = 36
                Lat2 = 38
            Case 38 To 40
                Lat1 = 38
                Lat2 = 40
            Case 40 To 42
                Lat1 = 40
                Lat2 = 42
            Case 42 To 44
                Lat1 = 42
                Lat2 = 44
            Case Else
                Lat1 = 44
                Lat2 = 46
        End Select
        '****************************************

        comm.Connection = conn
        ' Each row carries its month and angle index, and its eight orientation values start at
        ' column 4.
        comm.CommandText = "SELECT * FROM Fhor WHERE lat=" & Lat1 & " ORDER BY mese,angolo"
        rs = comm.ExecuteReader()
        While rs.Read()
            For i = 1 To 8
                fLat1(CInt(rs("Mese")), i, CInt(rs("angolo"))) = CDbl(rs(i + 3))
            Next
        End While
        rs.Close()

        comm.CommandText = "SELECT * FROM Fhor WHERE lat=" & Lat2 & " ORDER BY mese,angolo"
        rs = comm.ExecuteReader()
        While rs.Read()
            For i = 1 To 8
                fLat2(CInt(rs("Mese")), i, CInt(rs("angolo"))) = CDbl(rs(i + 3))
            Next
        End While
        rs.Close()

        ' Horizon factors use angle indices 0 to 4.
        For i = 1 To 12
            For j = 1 To 8
                For k = 0 To 4

                    mFhor(i, j, k) = ZenvozoUtil.Interp(mLat, Lat1, Lat2, fLat1(i, j, k), fLat2(i, j, k))
                Next
            Next
        Next

        ' fLat1 and fLat2 are not cleared between tables, so each table must cover every month and
        ' angle it is read for. Overhang and fin use only indices 0 to 3.
        comm.CommandText = "SELECT * FROM Fov WHERE lat=" & Lat1 & " ORDER BY mese,angolo"
        rs = comm.ExecuteReader()
        While rs.Read()
            For i = 1 To 8
                fLat1(CInt(rs("Mese")), i, CInt(rs("angolo"))) = CDbl(rs(i + 3))
            Next
        End While
        rs.Close()

        comm.CommandText = "SELECT * FROM Fov WHERE lat=" & Lat2 & " ORDER BY mese,angolo"
        rs = comm.ExecuteReader()
        While rs.Read()
            For i = 1 To 8
                fLat2(CInt(rs("Mese")), i, CInt(rs("angolo"))) = CDbl(rs(i + 3))
            Next
        End While
        rs.Close()


        For i = 1 To 12
            For j = 1 To 8
                For k = 0 To 3
                    mFov(i, j, k) = ZenvozoUtil.Interp(mLat, Lat1, Lat2, fLat1(i, j, k), fLat2(i, j, k))
                Next
            Next
        Next


        comm.CommandText = "SELECT * FROM Ffin WHERE lat=" & Lat1 & " ORDER BY mese,angolo"
        rs = comm.ExecuteReader()
        While rs.Read()
            For i = 1 To 8
                fLat1(CInt(rs("Mese")), i, CInt(rs("angolo"))) = CDbl(rs(i + 3))
            Next
        End While
        rs.Close()

        comm.CommandText = "SELECT * FROM Ffin WHERE lat=" & Lat2 & " ORDER BY mese,angolo"
        rs = comm.ExecuteReader()
        While rs.Read()
            For i = 1 To 8
                fLat2(CInt(rs("Mese")), i, CInt(rs("angolo"))) = CDbl(rs(i + 3))
            Next
        End While
        rs.Close()

        For i = 1 To 12
            For j = 1 To 8
                For k = 0 To 3
                    mFfin(i, j, k) = ZenvozoUtil.Interp(mLat, Lat1, Lat2, fLat1(i, j, k), fLat2(i, j, k))
                Next
            Next
        Next


        ' tipo decides which diffuse array the row fills: 0 horizon, 1 overhang, 2 fin. Angles
        ' with no row keep the constructor's 1.
        comm.CommandText = "SELECT * FROM Fdiff ORDER BY ID"
        rs = comm.ExecuteReader()
        While rs.Read()
            Select Case CByte(rs("tipo"))
                Case 0
                    mFhorD(CInt(rs("angolo"))) = CDbl(rs("F"))
                Case 1
                    mFovD(CInt(rs("angolo"))) = CDbl(rs("F"))
                Case 2
                    mFfinD(CInt(rs("angolo"))) = CDbl(rs("F"))
            End Select
        End While

    End Sub


    ''' <summary>
    ''' Fattori di forma medi mensili
    ''' 1: Mese da 1 a 12
    ''' 2: Orientamento 1 N 2 NE 3 E 4 SE 5 S 6 SO 7 O 8 NO
    ''' 3 'angolo 0 x vedere orizzonte : 0 ; 30 : 1 ; 60 : 2 ; 90 : 3 ; 9999: 4
    ''' </summary>
    Public ReadOnly Property Fov(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Double
        Get
            ' index2 covers orientations 1 to 8 as filled by CalcolaOmbre. Any cell no table
            ' supplied returns the constructor's 1.
            Return mFov(index1, index2, index3)
        End Get
    End Property

    Public ReadOnly Property Fhor(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Double
        Get
            Return mFhor(index1, index2, index3)
        End Get
    End Property

    Public ReadOnly Property Ffin(ByVal index1 As Integer, ByVal index2 As Integer, ByVal index3 As Integer) As Double
        Get
            Return mFfin(index1, index2, index3)
        End Get
    End Property

    ''' <summary>
    ''' Fattori di forma per diffusa 
    ''' 1: Che cosa : 0=horizont 1=vertic 2=horizfin(MOBILI!!!)
    ''' 2: Orientamento 1 N 2 NE 3 E 4 SE 5 S 6 SO 7 O 8 NO 9 SHUT
    ''' </summary>
    Public ReadOnly Property FovD(ByVal Index As Integer) As Double
        Get
            Return mFovD(Index)
        End Get
    End Property
    Public ReadOnly Property FhorD(ByVal Index As Integer) As Double
        Get
            Return mFhorD(Index)
        End Get
    End Property
    Public ReadOnly Property FfinD(ByVal Index As Integer) As Double
        Get
            Return mFfinD(Index)
        End Get
    End Property

    ''' <summary>
    ''' Maps the region name to a two-digit code. TRENTINO splits on the province sigla: BZ gives 21
    ''' and any other gives 22. Unknown names and Nothing give an empty string.
    ''' </summary>
    Public Function CodRegione() As String
        Select Case mRegione
            Case "PIEMONTE" : Return "01"
            Case "VAL D'AOSTA" : Return "02"
            Case "LOMBARDIA" : Return "03"
            Case "TRENTINO"
                If mSigla = "BZ" Then
                    Return "21"
                Else
                    Return "22"
                End If
            Case "VENETO" : Return "05"
            Case "FRIULI" : Return "06"
            Case "LIGURIA" : Return "07"
            Case "EMILIA" : Return "08"
            Case "TOSCANA" : Return "09"
            Case "UMBRIA" : Return "10"
            Case "MARCHE" : Return "11"
            Case "LAZIO" : Return "12"
            Case "ABRUZZO" : Return "13"
            Case "MOLISE" : Return "14"
            Case "CAMPANIA" : Return "15"
            Case "PUGLIA" : Return "16"
            Case "BASILICATA" : Return "17"
            Case "CALABRIA" : Return "18"
            Case "SICILIA" : Return "19"
            Case "SARDEGNA" : Return "20"
            Case Else : Return ""
        End Select
    End Function


    Public Property IndNorma() As Byte
        Get
            Return mIndNorma
        End Get
        Set(ByVal Value As Byte)
            mIndNorma = Value
            ' Mode 0 never loads the hourly data that CalcGG's extrapolation path reads, so it is
            ' limited to the altitude formula.
            If mIndNorma = 0 Then mIndGG = 0
            ' The province comes first because SelSiglaRif and SelComune both read mSigla and
            ' fields that SelSigla sets. SelComune then resets mAlt to the commune's altitude when
            ' it finds a row.
            SelSigla()
            SelSiglaRif()
            SelComune()

            ' These calls recompute the derived values under the new mode. CalcT reruns CalcUrel,
            ' CalcTora and the rest of its chain as well.
            CalcUrel()
            CalcTora()
            CalcGG()
            CalcT()
            If mIndNorma = 0 Then
                mIrrMediaRoma = 184.05
            Else
                mIrrMediaRoma = 180.84
            End If
        End Set
    End Property

    Public Property IndGG() As Byte
        Get
            Return mIndGG
        End Get
        Set(ByVal Value As Byte)
            ' Only the degree-days and everything that hangs on the zone and temperatures are
            ' recomputed. The province rows are not read again.
            mIndGG = Value
            CalcGG()
            CalcT()
        End Set
    End Property

    Public ReadOnly Property IrrMediaRoma() As Double
        Get
            Return mIrrMediaRoma

        End Get
    End Property
    Public ReadOnly Property Tint() As Double
        Get
            Return mTint
        End Get
    End Property
    Public ReadOnly Property TintE() As Double
        Get
            Return mTintE
        End Get
    End Property
    ''' <summary>
    ''' For each month, this compares the temperature deficit summed over the night hours with the
    ''' deficit summed over all 24 hours.
    ''' </summary>
    Private Sub CalcFshut()
        'Calcola i fattori di interruzione estivi (TINT=26 su Tora der giorno)
        'Calcola i fattori di interruzione invernali mensili (TINT=20 sulla Tora del mese) 
        'ATTENZIONE:sono fattori FSHUT TOTALI!!!
        Dim sHigh, sAver As Double
        Dim m, h As Integer
        ' Heating months add mTint − T for every hour, even when negative. Other months add only
        ' deficits below mTintE. Night means hours 1–8 and 21–24, so twelve hours.
        For m = 1 To 12
            sHigh = 0
            sAver = 0
            For h = 1 To 24
                If mRisc(m) > 0 Then
                    sAver += mTint - mTempOraCG(h, m)
                Else
                    If mTintE > mTempOraCG(h, m) Then sAver += mTintE - mTempOraCG(h, m)
                End If
                If h < 9 Or h > 20 Then
                    If mRisc(m) > 0 Then
                        sHigh += mTint - mTempOraCG(h, m)
                    Else
                        If mTintE > mTempOraCG(h, m) Then sHigh += mTintE - mTempOraCG(h, m)
                    End If
                End If
                ' This runs inside the hour loop, and the value left after hour 24 is the month's
                ' result. For example, a heating month 10 degrees under mTint every hour gives
                ' 120/240 = 0.5.
                mFshut(m) = sHigh / sAver
            Next
        Next


    End Sub

    ''' <summary>
    ''' Fattori di interruzione medi mensili - FSHUT TOTALI!!! (ORARIO TINT=20 !!!!!!!!!!!!)
    ''' </summary>
    Public ReadOnly Property Fshut(ByVal Index As Integer) As Double
        Get
            Return mFshut(Index)
        End Get
    End Property

    Private Sub CalcLat()
        'unica procedura Calcolo Latitude
        mLat = mLatGr + mLatMin / 60
        ' The three routines below read mLat, so it must be set before them. CalcOmega also fills
        ' mOmegaSol, which IrradiazioneGiorno needs later.
        CalcOmega(mLat)
        CalcolaOmbre()
        'solo EN832-1
        CalcIrrOra()
    End Sub

    Public Property IDcomune() As Integer
        Get
            Return mIDcomune
        End Get
        Set(ByVal value As Integer)
            ' Setting the ID reloads the commune at once, matched against the current mSigla.
            mIDcomune = value
            SelComune()
        End Set
    End Property

    Private Sub SelComune()
        Dim comm As SQLite.SQLiteCommand
        Dim rs As SQLite.SQLiteDataReader

        comm = New SQLite.SQLiteCommand
        comm.Connection = conn
        ' The sigla is a parameter matched with LIKE. The ID is an Integer concatenated into the
        ' text.
        comm.CommandText = "SELECT * FROM comuni WHERE sigla LIKE @sigla AND ID = " & mIDcomune
        comm.Parameters.AddWithValue("@sigla", If(mSigla, ""))

        rs = comm.ExecuteReader
        ' When no row matches, only mIstat is cleared. The name, altitude, latitude and
        ' degree-days keep their previous values.
        If rs.HasRows Then
            rs.Read()
            mComune = rs("comune").ToString
            mGGrif = CDbl(rs("gg"))
            mAltCom = CDbl(rs("alt"))
            ' mAlt is reset to the commune's altitude, so a value set earlier through Alt is lost.
            mAlt = mAltCom

            ' With mIndGG 0 and mAlt equal to mAltCom here, CalcGG gives mGG = mGGrif exactly.
            ' CalcT then corrects temperatures for the commune altitude against the province
            ' references.
            CalcGG()
            CalcT()

            mLatGr = CInt(rs("latGr"))
            mLatMin = CInt(rs("latPr"))
            ' The commune's own latitude replaces the province's, so the sun angles, shading and
            ' hourly irradiation are recomputed.
            CalcLat()

            mLongGr = CInt(rs("longGr"))
            mLongMin = CInt(rs("longPr"))
            mLong = mLongGr + mLongMin / 60
            mIstat = rs("Istat").ToString
        Else
            mIstat = ""
        End If

        rs.Close()

    End Sub

    Public ReadOnly Property Istat As String
        Get
            Return mIstat
        End Get
    End Property
    Public ReadOnly Property Comune As String
        Get
            Return mComune
        End Get
    End Property

    Public ReadOnly Property Prov As String
        Get
            Return mProv
        End Get
    End Property
    Public ReadOnly Property Regione As String
        Get
            Return mRegione
        End Get
    End Property

    Public ReadOnly Property Ims As Double
        'Irradiazione estiva
        Get
            Return mIms
        End Get
    End Property

    Public Property SiglaRif As String
        Get
            Return mSiglaRif
        End Get
        Set(ByVal Value As String)
            ' Changing the reference province reloads its data at once. With mode 1 this reads the
            ' hourly file again.
            mSiglaRif = Value
            SelSiglaRif()
        End Set
    End Property

    Private Sub SelSiglaRif()
        ' The guard tests mSigla, not mSiglaRif. With no province chosen, nothing is read.
        If mSigla = "" Then Exit Sub
        Dim comm As SQLite.SQLiteCommand
        comm = New SQLite.SQLiteCommand("SELECT * FROM prov WHERE sigla = @sigla", conn)
        comm.Parameters.AddWithValue("@sigla", If(mSiglaRif, ""))
        Dim rs As SQLite.SQLiteDataReader
        rs = comm.ExecuteReader
        ' The parameter is cleared once the reader exists, so the same command can be reused later
        ' with the concatenated queries.
        comm.Parameters.Clear()

        ' The first row is read with no check, so the reference sigla has to exist in prov.
        rs.Read()
        ' In mode 1 the reference province supplies the altitude, gradient, design and summer
        ' values and the whole hourly year. LeggiDati then runs CalcMedie and CalcGG.
        If mIndNorma = 1 Then
            mAltRif = CDbl(rs("quota"))
            mDelta = 1 / CDbl(rs("delta"))
            mTprogRif = CDbl(rs("Tprog"))

            mTmaxRif = CDbl(rs("Tmax"))
            mDeltaEst = CDbl(rs("DeltaT"))
            LeggiDati(mSiglaRif)


            CalcTora()
            rs.Close()
        Else
            mLatGrProv2 = CInt(rs("latGr"))
            mLatMinProv2 = CInt(rs("latPr"))
            mLatProv2 = mLatGrProv2 + mLatMinProv2 / 60

            mImsProv2 = CDbl(rs("irradianza"))
            Dim ID As Integer = CInt(rs("ID"))
            rs.Close()

            LeggiTempPressV(ID)

            ' One row per orientation in orient order, filled from column 0. Months start at
            ' column 2, and each value is divided by 3.6 as in SelSigla.
            comm.CommandText = "SELECT * FROM irrMese WHERE ID = " & ID & " ORDER BY orient"
            rs = comm.ExecuteReader
            Dim i, j As Integer
            j = 0
            While rs.Read
                For i = 1 To 12
                    mIrrProv2(i, j) = CDbl(rs(i + 1)) / 3.6
                Next
                j += 1
            End While

            rs.Close()

            For i = 1 To 12
                ' Column 6 is added to column 0 here, the same step SelSigla applies to the first
                ' province.
                mIrrProv2(i, 0) = mIrrProv2(i, 0) + mIrrProv2(i, 6)
            Next

            CalcIrr()
        End If

        comm.Dispose()


    End Sub


    ''' <summary>
    ''' Fills mOmegaSol in radians, interpolating between the two integer latitudes around latit. It
    ''' queries ZenvozoIO.conn, not conn. While that connection is closed, mOmegaSol keeps its
    ''' previous values.
    ''' </summary>
    Private Sub CalcOmega(ByVal latit As Double)

        ' A closed connection leaves mOmegaSol as it was, which includes all zeros before the
        ' first successful call.
        If ZenvozoIO.conn.State = ConnectionState.Closed Then Exit Sub

        Dim comm As SQLite.SQLiteCommand
        Dim rs As SQLite.SQLiteDataReader
        Dim latit1, latit2 As Integer
        ' Rounds to the nearest integer and moves down one when latit lies below it. For example,
        ' 41.4 gives 41/42, and 41.6 rounds to 42 and then also gives 41/42.
        latit1 = CInt(Round(latit, 0))
        If latit < latit1 Then
            latit2 = latit1
            latit1 = latit1 - 1
        Else
            latit2 = latit1 + 1
        End If
        ' The tabulated range is 37 to 47, so latitudes outside it use the nearest end pair.
        If latit1 < 37 Then
            latit1 = 37
            latit2 = 38
        End If

        If latit2 > 47 Then
            latit2 = 47
            latit1 = 46
        End If
        Dim k As Integer 'indice
        Dim val1, val2 As Double
        comm = New SQLite.SQLiteCommand("SELECT * FROM omegaS WHERE lat = " & latit1, ZenvozoIO.conn)

        rs = comm.ExecuteReader
        rs.Read()
        comm = New SQLite.SQLiteCommand("SELECT * FROM omegaS WHERE lat = " & latit2, ZenvozoIO.conn)
        Dim rs2 As SQLite.SQLiteDataReader

        rs2 = comm.ExecuteReader
        rs2.Read()
        For k = 1 To 12
            ' Columns 1 to 12 hold the monthly values in degrees, and they are turned into radians
            ' after interpolation.
            val1 = CDbl(rs(k))
            val2 = CDbl(rs2(k))
            'DA INTEPOLARE IN FUNZIONE DELLA LATITUDINE
            mOmegaSol(k) = ZenvozoUtil.Interp(latit, latit1, latit2, val1, val2) * Math.PI / 180
        Next
        rs.Close()
        rs2.Close()

    End Sub

    ''' <summary>
    ''' Returns, for each month, the daily irradiation on a surface with slope beta and azimuth
    ''' gamma. The beam part is scaled by the ratio of the integrated incidence cosine on the
    ''' surface to that on the horizontal; isotropic diffuse and ground-reflected parts are then
    ''' added.
    ''' </summary>
    Public Function IrradiazioneGiorno(ByVal beta As Double, ByVal gamma As Double) As Double()
        'EN 832-1 CALCOLA I VALORI IRRAGGIAMENTO PER OGNI MESE PER UNA GIORNATA CONVENZIONALE
        'USATO ANCHE PER CALCOLO GRADI  X GIORNI 
        'beta  = slope rispetto all'orizzontale ed 0 par al piano terra
        'gamma = azimuth rispetto a sud

        '****************************************************
        Dim p, q As Double
        ' The incidence cosine on the surface is pu + pv·cos ω + e·sin ω, where ω is the hour
        ' angle. a, b and c hold its tilt-dependent parts.
        Dim phi As Double
        'RIHO 0.2 SUPPONIAMO TERRA ERBOSA LOCALIT aita ITALIANE
        Dim a, b, c, deltaS, omegaO, omegaT, ps, pu, pv, IrFin As Double
        phi = (mLat * Math.PI / 180)
        Dim IrrG() As Double 'In Wh
        ReDim IrrG(12)

        Dim omegaT2, omegaO2, omegaIni, omegaFin As Double
        ' Returns all zeros while CalcOmega has not filled the hour angles.
        If mOmegaSol(1) = 0 Then
            Return IrrG
        End If

        a = Sin(phi) * Cos(beta) - Cos(phi) * Sin(beta) * Cos(gamma)
        b = Cos(phi) * Cos(beta) + Sin(phi) * Sin(beta) * Cos(gamma)
        c = Sin(beta) * Sin(gamma)
        For i As Integer = 1 To 12
            ' No second lit spell until the split case below sets one, whatever the last month had.
            omegaT2 = 0
            omegaO2 = 0
            deltaS = mDeltaSol(i) 'rapporti trigonometrici della durata del giorno
            p = Sin(deltaS) * Sin(phi)
            q = Cos(deltaS) * Cos(phi)
            ' Integral of the horizontal incidence cosine from −ωs to ωs. It is the divisor that
            ' turns IrFin into a ratio.
            ps = 2 * (p * mOmegaSol(i) + q * Sin(mOmegaSol(i)))
            pu = Sin(deltaS) * a
            pv = Cos(deltaS) * b
            Dim e As Double = Cos(deltaS) * c
            ' A negative discriminant means the incidence cosine never crosses zero. The sign at
            ' noon (pu + pv) then decides whether the surface is lit all day or not at all.
            If pv * pv + e * e - pu * pu < 0 Then
                If pu + pv <= 0 Then
                    omegaIni = 0
                    omegaFin = 0
                Else
                    omegaIni = -mOmegaSol(i)
                    omegaFin = mOmegaSol(i)
                End If
            Else
                ' With pu = pv the half-angle equation below has a zero divisor, so the whole day
                ' is used.
                If pu = pv Then
                    omegaIni = -mOmegaSol(i)
                    omegaFin = mOmegaSol(i)
                Else
                    ' Substituting t = tan(ω/2) turns cos θ = 0 into (pu − pv)t² + 2e·t + (pu +
                    ' pv) = 0, and both roots are tried.
                    omegaO2 = 2 * Atan((-e - Sqrt(pv * pv + e * e - pu * pu)) / (pu - pv))
                    ' The derivative of the incidence cosine is e·cos ω − pv·sin ω. Where it is
                    ' positive the surface is becoming lit, so the root is the lit start omegaO;
                    ' otherwise it is the end omegaT.
                    If e * Cos(omegaO2) > pv * Sin(omegaO2) Then
                        omegaO = omegaO2      'LIMITE MINORE DI DIRETT
                    Else
                        omegaT = omegaO2
                    End If
                    omegaO2 = 2 * Atan((-e + Sqrt(pv * pv + e * e - pu * pu)) / (pu - pv))
                    If e * Cos(omegaO2) > pv * Sin(omegaO2) Then
                        omegaO = omegaO2
                    Else
                        omegaT = omegaO2
                    End If

                    ' Cleared again after its use for the roots, so the second window is added below
                    ' only when the split case sets it.
                    omegaT2 = 0
                    omegaO2 = 0

                    ' The branches below clip the lit interval [omegaO, omegaT] to the daylight
                    ' interval [−ωs, ωs].
                    If omegaO <= -mOmegaSol(i) Then ' fatto da provare per ogni giorno del mese e trovare il migliore
                        If omegaT > mOmegaSol(i) Then
                            omegaIni = -mOmegaSol(i)
                            omegaFin = mOmegaSol(i)
                        Else
                            omegaIni = -mOmegaSol(i)
                            omegaFin = omegaT
                        End If
                    Else
                        If omegaT > mOmegaSol(i) Then
                            omegaIni = omegaO
                            omegaFin = mOmegaSol(i)
                        Else
                            If omegaO < omegaT Then
                                omegaIni = omegaO
                                omegaFin = omegaT
                            Else
                                ' Here the surface is lit at both ends of the day and dark around
                                ' noon, so two windows are kept: [−ωs, omegaT] and [omegaO, ωs].
                                If omegaO < mOmegaSol(i) Then 'terzo caso !ultimo
                                    If omegaT > -mOmegaSol(i) Then
                                        'finestra 2 passo
                                        omegaIni = -mOmegaSol(i) ' - perche finestra grande
                                        omegaFin = omegaT
                                        omegaT2 = omegaO
                                        omegaO2 = mOmegaSol(i)
                                    Else
                                        omegaIni = omegaO
                                        omegaFin = mOmegaSol(i)
                                    End If
                                Else
                                    If omegaT > -mOmegaSol(i) Then
                                        omegaIni = -mOmegaSol(i)
                                        omegaFin = omegaT
                                    Else
                                        omegaIni = 0
                                        omegaFin = 0
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            End If
            ' Closed-form integral of pu + pv·cos ω + e·sin ω over the main window. The second
            ' window is added only when the split case set it.
            IrFin = pu * (omegaFin - omegaIni) + pv * (Sin(omegaFin) - Sin(omegaIni)) - e * (Cos(omegaFin) - Cos(omegaIni))
            If Not (omegaT2 = 0 And omegaO2 = 0) Then
                IrFin += pu * (omegaO2 - omegaT2) + pv * (Sin(omegaO2) - Sin(omegaT2)) - e * (Cos(omegaO2) - Cos(omegaT2))
            End If

            Dim b1 As Double = IrFin / ps
            ' Beam share times b1, plus the diffuse share times (1 + cos β)/2, plus mRho·(1 − cos
            ' β)/2. For a vertical surface, half of the diffuse and 0.1 of the total come from sky
            ' and ground.
            Dim t As Double = (1 - mIrrDiff(i) / (mIrrDiff(i) + mIrrDir(i))) * b1 + (1 + Cos(beta)) * mIrrDiff(i) / (2 * (mIrrDiff(i) + mIrrDir(i))) + mRho * (1 - Cos(beta)) / 2
            ' The weighted factor is multiplied back by the month's total of beam plus diffuse.
            IrrG(i) = t * (mIrrDiff(i) + mIrrDir(i)) '........WATT
        Next
        Return IrrG

    End Function

    ''' <summary>
    ''' Hourly irradiance on a tilted surface from the horizontal beam and diffuse values of one
    ''' hour. The sun position comes from series in the day of the year for declination and equation
    ''' of time, together with mLat and mLong.
    ''' </summary>
    Protected Function Irradianza(ByVal radDir As Double, ByVal radDiff As Double, ByVal beta As Double, ByVal gamma As Double, ByVal giorno As Integer, ByVal ora As Integer) As Double

        'giorno varia da 1 al 365........; OMEGAS` 0 nel mese di feb
        ' OMEGAS su tre mesi viene considerarto uguale
        'PRENDERE ANCH QUESTI3 MESI E LI METTE AUGUALI. 
        'if omegas (feb)=0 then^?OMEGAS (GEN)=OMEGAS(feb)=omegasMarch complessivamente meglio trovarli tutti all'inizio
        'poi anche quando scelgo da comb mesi mi specifica solo i mesi e non le coppie mesi

        Dim dAngoloGiorno As Double
        Dim dOraSolare As Double
        Dim dEqTempo As Double
        Dim dAngoloOrario As Double
        Dim dDeclinazione As Double
        Dim dAltezzaSolare As Double
        Dim a As Double = 0.000075
        Dim b As Double = 0.001868
        Dim c As Double = 0.032077
        Dim d As Double = 0.014615
        Dim e As Double = 0.04089
        Dim f As Double = 0.006918
        Dim g As Double = -0.399912
        Dim h As Double = 0.070257
        Dim i As Double = -0.006758
        Dim j As Double = 0.000907
        Dim k As Double = -0.002697
        Dim l As Double = 0.00148
        Dim phi As Double = mLat * Math.PI / 180
        Dim cb As Double = (1 + Cos(beta)) / 2 'verificarlo fremtro part isotropa
        Dim sb As Double = (1 - Cos(beta)) / 2  'verificarlo 
        ' Day angle in radians. Day 1 gives 0.
        dAngoloGiorno = 2 * Math.PI * (giorno - 1) / 365
        ' Equation of time: this radian series is converted to hours by 24/2π and added to the
        ' clock hour.
        dEqTempo = (a + (b * Cos(dAngoloGiorno)) - (c * Sin(dAngoloGiorno)) - (d * Cos(2 * dAngoloGiorno)) - (e * Sin(2 * dAngoloGiorno))) * 24 / (2 * Math.PI)
        ' Declination in radians from the same day angle, used directly in Sin and Cos below.
        dDeclinazione = f + (g * Cos(dAngoloGiorno)) + (h * Sin(dAngoloGiorno)) + (i * Cos(2 * dAngoloGiorno)) + (j * Sin(2 * dAngoloGiorno)) + (k * Cos(3 * dAngoloGiorno)) + (l * Sin(3 * dAngoloGiorno))
        ' Each degree of longitude away from 15 shifts solar time by 1/15 hour. For example, mLong
        ' 12.5 gives −1/6 hour, which is −10 minutes.
        dOraSolare = ora + dEqTempo + ((mLong - 15) / 15)
        ' 15 degrees per hour from solar noon, so solar hour 14 gives 30 degrees.
        dAngoloOrario = 15 * (dOraSolare - 12) * Math.PI / 180
        ' Solar elevation.
        dAltezzaSolare = Math.Asin((Cos(phi) * Cos(dDeclinazione) * Cos(dAngoloOrario)) + (Sin(phi) * Sin(dDeclinazione)))
        ' With the sun at or below the horizon, the result is 0.
        If dAltezzaSolare > 0 Then
            Dim dAngoloAzimut As Double
            dAngoloAzimut = Math.Asin(Cos(dDeclinazione) * Sin(dAngoloOrario) / Cos(dAltezzaSolare))
            ' Asin returns an angle between −90 and 90 degrees, so the sign of the azimuth is
            ' forced to follow the hour angle.
            If dAngoloOrario * dAngoloAzimut < 0 Then dAngoloAzimut = -dAngoloAzimut
            Dim cost As Double = Sin(dAltezzaSolare) * Cos(beta) + Cos(dAltezzaSolare) * Cos(dAngoloAzimut - gamma) * Sin(beta)
            Dim rb As Double
            rb = cost / Sin(dAltezzaSolare)
            ' The beam ratio is kept between 0 and 1, so a surface facing away gets no beam and
            ' the beam never exceeds the horizontal value.
            If rb < 0 Then rb = 0
            If rb > 1 Then rb = 1
            ' Beam times ratio, plus isotropic diffuse, plus ground reflection of the total.
            Return radDir * rb + radDiff * cb + (radDiff + radDir) * mRho * sb
        Else
            Return 0
        End If
    End Function

    Public Property Sigla() As String
        Get
            Return mSigla
        End Get
        Set(ByVal Value As String)
            mSigla = Value
            ' The reference province is reset to the same sigla, so SelSigla's LeggiDati loads
            ' this province's own hourly data.
            mSiglaRif = mSigla
            SelSigla()
            ' Latitude comes from the province row until a commune is chosen.
            mLatGr = mLatGrProv1
            mLatMin = mLatMinProv1
            CalcLat()

            ' Both altitudes are set to the reference altitude, so the first temperature
            ' correction and the degree-day offset start at zero.
            mAltCom = mAltRif
            mAlt = mAltRif

            CalcGG()
            ' In mode 1 CalcMedie recomputes the averages and calls CalcT itself. Mode 0 only
            ' needs CalcT.
            If IndNorma = 1 Then CalcMedie() Else CalcT()
            ' The province name stands in as the commune name until a commune is chosen.
            mComune = mProv
            Dim i As Integer
            ' CalcUrel(i) recomputes mUrel and mPress for month i from mTeRif and mTe. Each call
            ' also reruns CalcEntalpia for all twelve months.
            For i = 1 To 12
                mPress(i) = mPressRif(i)
                CalcUrel(i)
            Next

            If IndNorma = 0 Then CalcIrr()
            ' 24 rows in hour order, each holding twelve monthly columns.
            Dim comm As New SQLite.SQLiteCommand("SELECT * FROM ph ORDER BY ora", conn)
            Dim rs As SQLite.SQLiteDataReader
            rs = comm.ExecuteReader()

            Dim Ind As Integer
            For i = 1 To 24
                rs.Read()
                ' In zone B, months 1 to 11 take columns 2 to 12 and December takes column 1.
                ' Every other zone maps month m to column m.
                If mZonaR = "B" Then
                    For Ind = 1 To 11
                        mPh(i, Ind) = CDbl(rs(Ind + 1))
                    Next
                    mPh(i, 12) = CDbl(rs(1))
                Else
                    For Ind = 1 To 12
                        mPh(i, Ind) = CDbl(rs(Ind))
                    Next
                End If
            Next
            rs.Close()

            ' Runs again now that mPh is loaded, because the CalcTora calls earlier in this setter
            ' used the old factors.
            CalcTora()
        End Set
    End Property
    Private Sub SelSigla()
        ' A Nothing sigla also compares equal to "" here, so nothing is read.
        If mSigla = "" Then Exit Sub

        Dim comm As SQLite.SQLiteCommand
        Dim rs As SQLite.SQLiteDataReader

        comm = New SQLite.SQLiteCommand
        comm.Connection = conn
        comm.CommandText = "SELECT * FROM prov WHERE sigla = @sigla"
        comm.Parameters.AddWithValue("@sigla", mSigla)

        rs = comm.ExecuteReader
        comm.Parameters.Clear()

        ' The first row is read with no check, so the sigla must exist in prov.
        rs.Read()

        mProv = rs("prov").ToString
        mRegione = rs("reg").ToString
        Dim ID As Integer = CInt(rs("ID"))
        mAltRifProg = CDbl(rs("alt"))
        mAltRif = CDbl(rs("quota"))
        mDelta = 1 / CDbl(rs("delta"))
        mGGrif = CDbl(rs("GG"))

        mLatGrProv1 = CInt(rs("latGr"))
        mLatMinProv1 = CInt(rs("latPr"))
        mLatProv1 = mLatGrProv1 + mLatMinProv1 / 60
        ' Both latitude points are made equal until SelSiglaRif loads a second province.
        mLatProv2 = mLatProv1

        mLongGr = CInt(rs("longGr"))
        mLongMin = CInt(rs("longPr"))
        mLong = mLongGr + mLongMin / 60

        mTprogRif = CDbl(rs("Tprog"))
        mTprog = mTprogRif

        ' Only mode 0 takes irradiance and wind from the province row. Mode 1 derives them from
        ' the hourly file.
        If IndNorma = 0 Then
            mImsProv1 = CDbl(rs("irradianza"))
            mIms = CDbl(rs("irradianza"))
            mVventM = CDbl(rs("vento"))
        End If
        mZonaR = rs("ZR").ToString
        mTmaxRif = CDbl(rs("Tmax"))
        mDeltaEst = CDbl(rs("DeltaT"))
        rs.Close()

        'LEGGI DATI PER STIMA TEMP ESTERNE E RADIAZ ORARIA
        If IndNorma = 1 Then
            ' mSiglaRif is read here, and the Sigla setter has already made it equal to mSigla.
            LeggiDati(mSiglaRif)
        End If

        If IndNorma = 0 Then
            LeggiTempPressV(ID)

            comm.CommandText = "SELECT * FROM deltaT WHERE ID = " & ID
            rs = comm.ExecuteReader
            rs.Read()
            Dim i As Integer

            ' The deltaT columns for the months start at column 2.
            For i = 1 To 12
                mDeltaT(i) = CDbl(rs(i + 1))
            Next

            rs.Close()

            comm.CommandText = "SELECT * FROM IrrMese WHERE ID = " & ID & " ORDER BY orient"
            rs = comm.ExecuteReader
            Dim j As Integer
            i = 0
            While rs.Read
                For j = 1 To 12
                    ' One row per orientation in orient order, loaded into column i from 0. Each
                    ' value is divided by 3.6 as in SelSiglaRif.
                    mIrrProv1(j, i) = CDbl(rs(j + 1)) / 3.6
                Next
                i += 1
            End While

            For j = 1 To 12
                mIrrProv1(j, 0) = mIrrProv1(j, 0) + mIrrProv1(j, 6)
            Next

            rs.Close()

        End If
        ' Uses whatever mPress holds at this point. The caller's later CalcT runs it again after
        ' the pressures are recomputed.
        CalcExtraFlusso()
    End Sub

    ''' <summary>
    ''' Loads twelve monthly temperatures and pressures for a prov ID. Months are in columns 1 to
    ''' 12.
    ''' </summary>
    Private Sub LeggiTempPressV(ByVal IDp As Integer)

        Dim comm As New SQLite.SQLiteCommand("SELECT * FROM temper WHERE ID = " & IDp, conn)
        Dim rs As SQLite.SQLiteDataReader
        rs = comm.ExecuteReader

        Dim i As Integer

        rs.Read()

        For i = 1 To 12
            mTeRif(i) = CDbl(rs(i))
            ' mTe starts equal to mTeRif, and it stays uncorrected for altitude until CalcT runs.
            mTe(i) = mTeRif(i)
        Next

        rs.Close()


        comm.CommandText = "SELECT * FROM pressioni WHERE ID = " & IDp
        rs = comm.ExecuteReader
        rs.Read()
        For i = 1 To 12
            mPressRif(i) = CDbl(rs(i))
        Next

        rs.Close()
    End Sub
    Public ReadOnly Property Vvent(ByVal Index As Integer) As Double
        Get
            Return mVvent(Index)
        End Get
    End Property
    Public ReadOnly Property VventM() As Double
        'velocita media del vento annuale
        Get
            Return mVventM
        End Get
    End Property

    ''' <summary>
    ''' Keeps relative humidity fixed while the temperature changes. The humidity comes from the
    ''' reference pair, and the vapour pressure is rebuilt at the corrected temperature. Index 0
    ''' means all months.
    ''' </summary>
    Private Sub CalcUrel(Optional ByVal Index As Integer = 0)

        Dim Ps As Double
        Dim PsRif As Double
        Dim i As Integer
        If Index = 0 Then
            For i = 1 To 12
                PsRif = ZenvozoUtil.PressSat(mTeRif(i))
                mUrel(i) = mPressRif(i) / PsRif
                Ps = ZenvozoUtil.PressSat(mTe(i))
                mPress(i) = mUrel(i) * Ps
            Next
        Else

            PsRif = ZenvozoUtil.PressSat(mTeRif(Index))
            mUrel(Index) = mPressRif(Index) / PsRif
            Ps = ZenvozoUtil.PressSat(mTe(Index))
            mPress(Index) = mUrel(Index) * Ps
        End If

        ' Enthalpy depends on mPress, so it is recomputed every time the pressures change.
        CalcEntalpia()

    End Sub

    Private Sub CalcEntalpia()
        'Calcola l'entalpia dell acria
        'Va calcolata SOPO CalcUrel
        Dim i As Integer
        ' Enthalpy per month from mTe and the absolute humidity of mPress. For example, t 20 and
        ' ws 7.3 give 20.08 + 7.3·2538/1000 ≈ 38.61.
        Dim ws As Double
        For i = 1 To 12
            ws = ZenvozoUtil.UmidAss(mPress(i))
            mH(i) = 1.004 * mTe(i) + ws * (2500 + 1.9 * mTe(i)) / 1000
        Next

    End Sub
    Public ReadOnly Property AltRif() As Double
        Get
            Return mAltRif
        End Get
    End Property

    Public ReadOnly Property AltCom() As Double
        Get
            Return mAltCom
        End Get
    End Property

    Public Property Alt() As Double
        Get
            Return mAlt
        End Get
        Set(ByVal Value As Double)
            ' A new altitude changes the degree-days and every temperature-derived value, but not
            ' the latitude data.
            mAlt = Value
            CalcGG()
            CalcT()

        End Set
    End Property
    Private Sub CalcT()
        'verificato 19 ott.
        mTprog = mTprogRif - (mAlt - mAltRifProg) * mDelta
        ' Like mTprog on the line above, this is corrected against mAltRifProg. The monthly means
        ' below use mAltRif instead. For example, mTprogRif −5, mAlt 500, mAltRifProg 100 and
        ' mDelta 0.006 give −7.4.
        mTmax = mTmaxRif - (mAlt - mAltRifProg) * mDelta
        Dim i As Integer
        For i = 1 To 12
            mTe(i) = mTeRif(i) - (mAlt - mAltRif) * mDelta
        Next
        ' The order matters. CalcTme needs mTe and mRisc, CalcTerra needs mTme, CalcBin needs mTe,
        ' mTprog and mIrr, and CalcExtraFlusso needs the mPress set by CalcUrel.
        CalcTme()
        CalcTerra()
        CalcUrel()
        CalcBin()
        CalcTora()
        CalcExtraFlusso()
        CalcEntalpia() '....NUOVO 3 MARZO 13 VA SEMPRE DOPO CalcUrel()
    End Sub
    Private Sub CalcTerra()
        'Temp e Ambiente sotto il pav e Press sotto il pav

        Dim i As Integer

        ' Each month's ground value is the mean of the previous month's air temperature and the
        ' annual mean, so January uses December. For example, mTe(12) 4 and mTme 13 give 8.5.
        mTeTerra(1) = (mTe(12) + mTme) / 2
        For i = 2 To 12
            mTeTerra(i) = (mTe(i - 1) + mTme) / 2
        Next

        For i = 1 To 12
            mPressTerra(i) = ZenvozoUtil.PressSat(mTeTerra(i))
        Next
    End Sub

    Private Sub CalcExtraFlusso()
        'temp. di cielo per i mesi
        'flusso infrarosso per i mesi
        Dim i As Integer

        ' The sky temperature falls as vapour pressure falls. For example, mPress 1000 gives 18 −
        ' 51.6·e^−1 ≈ −0.98.
        For i = 1 To 12
            mTsky(i) = 18 - 51.6 * Exp(-mPress(i) / 1000)
            ' The +273 offset turns both temperatures to kelvin before the fourth powers.
            mHr(i) = ZenvozoUtil.sigma * ((mTe(i) + 273) ^ 4 - (mTsky(i) + 273) ^ 4)
        Next

    End Sub
    Public ReadOnly Property Tsky(ByVal Index As Integer) As Double
        Get
            Return mTsky(Index)
        End Get
    End Property
    Public ReadOnly Property Hr(ByVal Index As Integer) As Double
        Get
            Return mHr(Index)
        End Get
    End Property


    Public ReadOnly Property TempOraEst(ByVal IndOra As Integer) As Double
        Get
            Return mTempOraEst(IndOra)
        End Get
    End Property
    ''' <summary>
    ''' Temperatura oraria del locale con impianto acceso COSTANTE
    ''' </summary>
    ''' <param name="IndOra">Ore</param>
    ''' <param name="IndMese">Mese</param>
    Public ReadOnly Property TempOraCG(ByVal IndOra As Integer, ByVal IndMese As Integer) As Double
        Get
            Return mTempOraCG(IndOra, IndMese)
        End Get
    End Property


    Public ReadOnly Property H(ByVal Index As Integer) As Double
        Get
            Return mH(Index)
        End Get
    End Property
    Public ReadOnly Property Press(ByVal Index As Integer) As Double
        Get
            Return mPress(Index)
        End Get
    End Property
    Public ReadOnly Property PressRif(ByVal Index As Integer) As Double
        Get
            Return mPressRif(Index)
        End Get
    End Property


    Public ReadOnly Property Urel(ByVal Index As Integer) As Double
        Get
            Return mUrel(Index)
        End Get
    End Property


    Public ReadOnly Property RiscGiornoIni() As Integer
        Get
            Return mRiscGiornoIni
        End Get
    End Property
    Public ReadOnly Property RiscGiornoFin() As Integer
        Get
            Return mRiscGiornoFin
        End Get
    End Property
    Public ReadOnly Property RiscMeseIni() As Integer
        Get
            Return mRiscMeseIni
        End Get
    End Property
    Public ReadOnly Property RiscMeseFin() As Integer
        Get
            Return mRiscMeseFin
        End Get
    End Property


    Public Property LatGr() As Double
        Get
            Return mLatGr
        End Get
        Set(ByVal Value As Double)
            mLatGr = Value
            CalcLat()
        End Set
    End Property
    Public Property LatMin() As Integer
        Get
            Return mLatMin
        End Get
        Set(ByVal Value As Integer)
            mLatMin = Value
            CalcLat()
        End Set
    End Property

    Public ReadOnly Property Lat() As Double
        Get
            Return mLat
        End Get
    End Property

    Public Property LongGr() As Double
        Get
            Return mLongGr
        End Get
        Set(ByVal Value As Double)
            mLongGr = Value
            mLong = mLongGr + mLongMin / 60
        End Set
    End Property
    Public Property LongMin() As Integer
        Get
            Return mLongMin
        End Get
        Set(ByVal Value As Integer)
            mLongMin = Value
            mLong = mLongGr + mLongMin / 60
        End Set
    End Property

    Public ReadOnly Property Longitudine() As Double
        Get
            Return mLong
        End Get
    End Property

    Public ReadOnly Property Irr(ByVal indMese As Integer, ByVal indOr As Integer) As Double
        Get
            Return mIrr(indMese, indOr)
        End Get
    End Property
    Public ReadOnly Property IrrDiff(ByVal indMese As Integer) As Double
        Get
            Return mIrrDiff(indMese)
        End Get
    End Property
    Public ReadOnly Property Te(ByVal Index As Integer) As Double
        Get
            Return mTe(Index)
        End Get
    End Property
    Public ReadOnly Property TeRif(ByVal Index As Integer) As Double
        Get
            Return mTeRif(Index)
        End Get
    End Property
    Public ReadOnly Property TeTerra(ByVal Index As Integer) As Double
        Get
            Return mTeTerra(Index)
        End Get
    End Property

    Public ReadOnly Property PressTerra(ByVal Index As Integer) As Double
        Get
            Return mPressTerra(Index)
        End Get
    End Property

    Private Sub CalcTme()

        mTme = 0

        Dim i As Integer

        For i = 1 To 12
            mTme = mTme + mTe(i)
        Next

        mTme = mTme / 12


        mTmeRisc = 0
        For i = 1 To 12
            mTmeRisc += mRisc(i) * mTe(i)
        Next

        If mDrisc > 0 Then
            mTmeRisc /= mDrisc
        Else
            mTmeRisc = 0
        End If
        CalcFC()
    End Sub
    ''' <summary>
    ''' Index is an hour of the year from 1 to 8760. The result is 1 when that hour's day falls in
    ''' the heating days of its month.
    ''' </summary>
    Public Function Brisc(ByVal Index As Integer) As Byte
        'function che determina se per un dato giorno il riscaldamento è acceso o spento
        Dim iGiorno As Integer
        Dim iGiornata As Integer
        Dim j As Integer = 0

        ' Adds whole months of hours until the running total reaches Index, so iGiorno ends up
        ' holding the month. Index 745 stops in month 2 with j = 744 + 24 × the February days.
        While j < Index
            iGiorno += 1
            j += 24 * ZenvozoUtil.GiorniMese(iGiorno)
        End While

        ' A month with zero heating days is off, and a month whose count equals its length is on,
        ' with no day lookup.
        If mRisc(iGiorno) = 0 Then    'GIORNI RISCALDAMENTO
            Brisc = 0
        ElseIf mRisc(iGiorno) = ZenvozoUtil.GiorniMese(iGiorno) Then
            Brisc = 1
        Else
            ' Day of the month from the hour within the month.
            iGiornata = (Index - (j - 24 * ZenvozoUtil.GiorniMese(iGiorno)) - 1) \ 24 + 1
            ' Before June the heating days are the first mRisc days of the month, since the season
            ' is ending. From June they are the last mRisc days. For example, 17 days in October
            ' turn on from day 15.
            If iGiorno < 6 Then
                If iGiornata <= mRisc(iGiorno) Then
                    Brisc = 1
                Else
                    Brisc = 0
                End If
            Else
                If iGiornata > ZenvozoUtil.GiorniMese(iGiorno) - mRisc(iGiorno) Then
                    Brisc = 1
                Else
                    Brisc = 0
                End If
            End If
        End If


        Return Brisc
    End Function

    Public ReadOnly Property Tme() As Double
        Get
            Return mTme
        End Get
    End Property
    Public ReadOnly Property Zc() As String
        Get
            Return mZc
        End Get
    End Property
    Public ReadOnly Property Risc(ByVal Index As Integer) As Integer
        Get
            Return mRisc(Index)
        End Get
    End Property

    Public ReadOnly Property GG() As Double
        Get
            Return mGG
        End Get
    End Property
    Public ReadOnly Property TprogRif() As Double
        Get
            Return mTprogRif
        End Get
    End Property

    Private Sub CalcGG()
        'calcola i gradi x giorni e la zona climatica
        'attenzione: enveri 231/01 ID=69 ZC=E  ER 33/05 ID=60 ZC=F
        Dim i, hh As Integer
        ' hh and gradiOra are locals, so they start from zero on each call.
        Dim gradiOra As Double
        Dim DD(1, 1), VV(1, 1) As Double

        ' The altitude formula adds 1.82 per metre above the commune altitude. For example, mGGrif
        ' 2000 at 100 m above gives 2182.
        If mIndGG = 0 Then
            mGG = mGGrif + 1.82 * (mAlt - mAltCom)
        Else
            Dim j, m, p, g As Integer
            ' Extrapolation path sums degree-hours below mTint (20 °C) from 1 January to 14 April
            ' and 15 October to 31 December. Each hour is corrected for altitude against mAltRif.
            ' Skipped days still advance hh, so it stays aligned with the calendar, and the total
            ' is divided by 24 at the end.
            For i = 1 To 12
                ' Months 5 to 9 still advance hh through the Else branch, so hh stays the hour of
                ' the year.
                If i < 5 Or i > 9 Then
                    Select Case i
                        Case 4
                            j = 1
                            m = 14
                        Case 10
                            j = 15
                            m = 31
                        Case Else
                            j = 1
                            m = ZenvozoUtil.GiorniMese(i)
                    End Select

                    For p = 1 To j - 1
                        For g = 1 To 24
                            hh = hh + 1
                        Next
                    Next

                    For p = j To m
                        For g = 1 To 24
                            hh = hh + 1
                            ' Each hourly value is corrected to mAlt before comparing with mTint.
                            ' For example, 10 °C at 200 m above mAltRif with mDelta 0.006 gives
                            ' 8.8 and adds 11.2 degree-hours.
                            If mTempOra(hh) - (mAlt - mAltRif) * mDelta < mTint Then gradiOra += mTint - (mTempOra(hh) - (mAlt - mAltRif) * mDelta)
                        Next
                    Next

                    For p = m + 1 To ZenvozoUtil.GiorniMese(i)
                        For g = 1 To 24
                            hh = hh + 1
                        Next
                    Next


                Else

                    'mese da Maggio a settembre (mRisc(i)=0) NO GRAIDI X GIORNI
                    For p = 1 To ZenvozoUtil.GiorniMese(i)
                        For g = 1 To 24
                            hh = hh + 1
                        Next
                    Next
                End If
            Next
            mGG = gradiOra / 24
        End If


        'valori max e min fattori A e V
        Select Case mGG
            ' The first matching Case wins, so exactly 600 is A, exactly 900 is B, and so on.
            ' Values above 3000, and below zero, fall to F.
            Case 0 To 600
                mZc = "A"
            Case 600 To 900
                mZc = "B"
            Case 900 To 1400
                mZc = "C"
            Case 1400 To 2100
                mZc = "D"
            Case 2100 To 3000
                mZc = "E"
            Case Else
                mZc = "F"
        End Select

        'attenzione: enveri 231/01 ID=69 ZC=E  cremona ID=60 ZC=F
        If mRegione = "LOMBARDIA" Then
            ' Lombardy is E whatever the computed value, unless the value is above 3000.
            mZc = "E"
            If mGG > 3000 Then mZc = "F"
        End If


        Dim GGmin, GGmax As Integer
        'VALORI RISCALDAMENTO OPPURE
        '(MESI DA 6 A 10 RISCALDAMENTO SPENTO)
        Select Case mZc
            ' mZc is one of A to F at this point, so one branch always runs. Each sets the heating
            ' days of months 3, 4, 10 and 11, the season dates, and the GG range and tables for
            ' the interpolation below.
            Case "A"
                mRisc(3) = 15
                mRisc(4) = 0
                mRisc(10) = 0
                mRisc(11) = 0

                mRiscGiornoIni = 1
                mRiscMeseIni = 12
                mRiscGiornoFin = 15
                mRiscMeseFin = 3

                ' Zone A uses the same GG range and tables as zone B, and F uses the same ones as
                ' E.
                GGmin = 601
                GGmax = 900
                DD(0, 0) = 8.5
                DD(0, 1) = 12.8
                DD(1, 0) = 36
                DD(1, 1) = 48

                VV(0, 0) = 2
                VV(0, 1) = 3.6
                VV(1, 0) = 8.2
                VV(1, 1) = 12.8

            Case "B"
                mRisc(3) = 31
                mRisc(4) = 0
                mRisc(10) = 0
                mRisc(11) = 0

                mRiscGiornoIni = 1
                mRiscMeseIni = 12
                mRiscGiornoFin = 31
                mRiscMeseFin = 3

                GGmin = 601
                GGmax = 900
                DD(0, 0) = 8.5
                DD(0, 1) = 12.8
                DD(1, 0) = 36
                DD(1, 1) = 48

                VV(0, 0) = 2
                VV(0, 1) = 3.6
                VV(1, 0) = 8.2
                VV(1, 1) = 12.8
            Case "C"
                mRisc(3) = 31
                mRisc(4) = 0
                mRisc(10) = 0
                mRisc(11) = 16

                mRiscGiornoIni = 15
                mRiscMeseIni = 11
                mRiscGiornoFin = 31
                mRiscMeseFin = 3

                GGmin = 901
                GGmax = 1400
                DD(0, 0) = 12.8
                DD(0, 1) = 21.3
                DD(1, 0) = 48
                DD(1, 1) = 68

                VV(0, 0) = 3.6
                VV(0, 1) = 6
                VV(1, 0) = 12.8
                VV(1, 1) = 17.3


            Case "D"
                mRisc(3) = 31
                mRisc(4) = 15
                mRisc(10) = 0
                mRisc(11) = 30
                mRiscGiornoIni = 1
                mRiscMeseIni = 11
                mRiscGiornoFin = 15
                mRiscMeseFin = 4

                GGmin = 1401
                GGmax = 2100
                DD(0, 0) = 21.3
                DD(0, 1) = 34.0
                DD(1, 0) = 68
                DD(1, 1) = 88

                VV(0, 0) = 6
                VV(0, 1) = 9.6
                VV(1, 0) = 17.3
                VV(1, 1) = 22.5


            Case "E"
                mRisc(3) = 31
                mRisc(4) = 15
                mRisc(10) = 17
                mRisc(11) = 30
                mRiscGiornoIni = 15
                mRiscMeseIni = 10
                mRiscGiornoFin = 15
                mRiscMeseFin = 4

                GGmin = 2101
                GGmax = 3000
                DD(0, 0) = 34
                DD(0, 1) = 46.8
                DD(1, 0) = 88
                DD(1, 1) = 116

                VV(0, 0) = 9.6
                VV(0, 1) = 12.7
                VV(1, 0) = 22.5
                VV(1, 1) = 31.0

            Case "F"
                mRisc(3) = 31
                mRisc(4) = 22
                mRisc(10) = 27
                mRisc(11) = 30
                mRiscGiornoIni = 5
                mRiscMeseIni = 10
                mRiscGiornoFin = 22
                mRiscMeseFin = 4

                GGmin = 2101
                GGmax = 3000

                DD(0, 0) = 34
                DD(0, 1) = 46.8
                DD(1, 0) = 88
                DD(1, 1) = 116

                VV(0, 0) = 9.6
                VV(0, 1) = 12.7
                VV(1, 0) = 22.5
                VV(1, 1) = 31

        End Select

        ' Interpolates each bound on mGG across the zone's range of degree-days.
        mFAmin = ZenvozoUtil.Interp(mGG, GGmin, GGmax, DD(0, 0), DD(0, 1))
        mFAmax = ZenvozoUtil.Interp(mGG, GGmin, GGmax, DD(1, 0), DD(1, 1))
        mFVmin = ZenvozoUtil.Interp(mGG, GGmin, GGmax, VV(0, 0), VV(0, 1))
        mFVmax = ZenvozoUtil.Interp(mGG, GGmin, GGmax, VV(1, 0), VV(1, 1))

        'DRisc 
        Dim iDr As Integer
        ' Heating days are summed again after the zone may have changed months 3, 4, 10 and 11.
        ' Months 1, 2 and 12 keep their constructor values.
        mDrisc = 0
        For iDr = 1 To 12
            mDrisc += mRisc(iDr)
        Next
    End Sub

    Public ReadOnly Property Drisc() As Double
        Get
            Return mDrisc
        End Get
    End Property

    Public ReadOnly Property FAmin() As Double
        Get
            Return mFAmin
        End Get
    End Property

    Public ReadOnly Property FAmax() As Double
        Get
            Return mFAmax
        End Get
    End Property

    Public ReadOnly Property FVmin() As Double
        Get
            Return mFVmin
        End Get
    End Property

    Public ReadOnly Property FVmax() As Double
        Get
            Return mFVmax
        End Get
    End Property


    ''' <summary>
    ''' For example TmeRisc 6 and Tprog −5 give 14/25 = 0.56. A Tprog equal to Tint divides by zero.
    ''' </summary>
    Public Sub CalcFC()
        'Calcolo Fattore Correttio per la temperatura di progetto
        mFC = (mTint - mTmeRisc) / (mTint - mTprog)

    End Sub
    Public ReadOnly Property FC() As Double
        Get
            Return mFC
        End Get
    End Property

    Public ReadOnly Property TmeRisc() As Double
        Get
            Return mTmeRisc
        End Get
    End Property

    Public Property Tprog() As Double
        Get
            Return mTprog
        End Get

        Set(ByVal Value As Double)
            ' Only FC is recomputed. The next CalcT replaces this value with the
            ' altitude-corrected one.
            mTprog = Value
            CalcFC()
        End Set
    End Property

    ''' <summary>
    ''' Places each month's mean at its midpoint, days/2, and interpolates the day between the
    ''' midpoints of neighbouring months. Days 1 to 15 use the previous month, placed at minus half
    ''' its length, and later days use the next. Month 0 returns 0.
    ''' </summary>
    Public Function TeDay(ByVal indMese As Integer, ByVal indGiorno As Integer) As Double
        'VERIFICATO
        'Calcola temperatura x giorno mezzo X giorno 45*delta tra i mesi
        If indMese = 0 Then Return 0

        Dim Te1 As Double = mTe(indMese)

        If indGiorno <= 15 Then
            If indMese = 1 Then
                Return ZenvozoUtil.Interp(indGiorno, (0 - ZenvozoUtil.GiorniMese(12)) / 2, ZenvozoUtil.GiorniMese(indMese) / 2, mTe(12), Te1)
            Else
                Return ZenvozoUtil.Interp(indGiorno, (0 - ZenvozoUtil.GiorniMese(indMese - 1)) / 2, ZenvozoUtil.GiorniMese(indMese) / 2, mTe(indMese - 1), Te1)

            End If
        Else
            If indMese = 12 Then
                Return ZenvozoUtil.Interp(indGiorno, ZenvozoUtil.GiorniMese(indMese) / 2, ZenvozoUtil.GiorniMese(indMese) + ZenvozoUtil.GiorniMese(1) / 2, Te1, mTe(1))
            Else
                Return ZenvozoUtil.Interp(indGiorno, ZenvozoUtil.GiorniMese(indMese) / 2, ZenvozoUtil.GiorniMese(indMese) + ZenvozoUtil.GiorniMese(indMese + 1) / 2, Te1, mTe(indMese + 1))
            End If
        End If

    End Function

    ''' <summary>
    ''' Calcola il valore di irraggiamento Giornaliero tra 2 mesi
    ''' </summary>
    ''' <param name="indMese">Indice Mese Riferito 0=giorno di risconto Imeseprec-Imese 1=Giorno di riscontro Imese- 2=Imeseprec</param>
    ''' <param name="indGiorno">Indice Giorno</param>
    Public Function IrrDay(ByVal indMese As Integer, ByVal indGiorno As Integer, ByVal indOrient As Integer) As Double
        'METODO IRRAGGIAMENTO
        If indMese = 0 Then Return 0
        ' The same midpoint scheme as TeDay, applied to column indOrient of mIrr. January wraps to
        ' December and December to January.
        If indGiorno <= 15 Then
            'PER IL PRIMO MESE SI PRENDE IL PRECEDNTE FITTIZIO DICEMBRE
            If indMese = 1 Then
                Return ZenvozoUtil.Interp(indGiorno, (0 - ZenvozoUtil.GiorniMese(12)) / 2, ZenvozoUtil.GiorniMese(indMese) / 2, mIrr(12, indOrient), mIrr(indMese, indOrient))
            Else 'TROVA IL MESE PREDCEDENTE FITTIZIO CIOè PPRECENTE 15 GIORNI e quindi anche il precde delmese prec ok! non crea prob
                Return ZenvozoUtil.Interp(indGiorno, (0 - ZenvozoUtil.GiorniMese(indMese - 1)) / 2, ZenvozoUtil.GiorniMese(indMese) / 2, mIrr(indMese - 1, indOrient), mIrr(indMese, indOrient))
            End If
        Else
            If indMese = 12 Then
                Return ZenvozoUtil.Interp(indGiorno, ZenvozoUtil.GiorniMese(indMese) / 2, ZenvozoUtil.GiorniMese(indMese) + ZenvozoUtil.GiorniMese(1) / 2, mIrr(indMese, indOrient), mIrr(1, indOrient))
            Else
                Return ZenvozoUtil.Interp(indGiorno, ZenvozoUtil.GiorniMese(indMese) / 2, ZenvozoUtil.GiorniMese(indMese) + ZenvozoUtil.GiorniMese(indMese + 1) / 2, mIrr(indMese, indOrient), mIrr(indMese + 1, indOrient))
            End If
        End If
    End Function


    '******************************************************************************************************************************************************
    Public Sub New(ByRef cnn As SQLite.SQLiteConnection)

        'SISTEMA LA CLASSE
        conn = cnn
        ' PER EN 832-1 Jun 2012
        Dim h As Integer
        ' The shading factors default to 1, so any cell the tables never fill still returns 1.
        For i As Integer = 0 To 12
            For j As Integer = 0 To 8
                For k1 As Integer = 0 To 3
                    mFhor(i, j, k1) = 1
                    mFov(i, j, k1) = 1
                    mFfin(i, j, k1) = 1
                Next
            Next
        Next
        ' Only mFhor has angle index 4.
        For i As Integer = 0 To 12
            For j As Integer = 0 To 8
                mFhor(i, j, 4) = 1
            Next
        Next
        For k1 As Integer = 0 To 3
            mFhorD(k1) = 1
            mFovD(k1) = 1
            mFfinD(k1) = 1
        Next
        mFhorD(4) = 1

        ' Before any zone is known, only January, February and December count as heating months,
        ' in full. CalcGG later changes only months 3, 4, 10 and 11.
        For h = 1 To 12
            mRisc(h) = ZenvozoUtil.GiorniMese(h)
        Next
        For h = 3 To 11
            mRisc(h) = 0
        Next

        mZc = " "

        ' Hours not assigned here keep the array default of zero.
        mPw(1) = 0.025
        mPw(2) = 0.028
        mPw(3) = 0.028
        mPw(7) = 0.139
        mPw(8) = 0.139
        mPw(9) = 0.139
        mPw(10) = 0.028
        mPw(11) = 0.028
        mPw(12) = 0.028
        mPw(13) = 0.028
        mPw(14) = 0.007
        mPw(15) = 0.007
        mPw(16) = 0.007
        mPw(17) = 0.007
        mPw(18) = 0.139
        mPw(19) = 0.139
        mPw(20) = 0.028
        mPw(21) = 0.028
        mPw(22) = 0.028

        'valori di F

        F(1) = 0.87
        F(2) = 0.92
        F(3) = 0.96
        F(4) = 0.99
        F(5) = 1
        F(6) = 0.98
        F(7) = 0.93
        F(8) = 0.84
        F(9) = 0.71
        F(10) = 0.56
        F(11) = 0.39
        F(12) = 0.23
        F(13) = 0.11
        F(14) = 0.03
        F(15) = 0
        F(16) = 0.03
        F(17) = 0.1
        F(18) = 0.21
        F(19) = 0.34
        F(20) = 0.47
        F(21) = 0.58
        F(22) = 0.68
        F(23) = 0.76
        F(24) = 0.82


        'DELTA SOL: declinazione solare del giorno medio di ogni mese, in gradi
        mDeltaSol(1) = -20.9 * Math.PI / 180
        ' Each declination is converted to radians on assignment. IrradiazioneGiorno uses it
        ' directly in Sin and Cos.
        mDeltaSol(2) = -12.61 * Math.PI / 180
        mDeltaSol(3) = -2.04 * Math.PI / 180
        mDeltaSol(4) = 9.48 * Math.PI / 180
        mDeltaSol(5) = 18.67 * Math.PI / 180
        mDeltaSol(6) = 23.04 * Math.PI / 180
        mDeltaSol(7) = 21.35 * Math.PI / 180
        mDeltaSol(8) = 13.99 * Math.PI / 180
        mDeltaSol(9) = 3.34 * Math.PI / 180
        mDeltaSol(10) = -8.22 * Math.PI / 180
        mDeltaSol(11) = -18.04 * Math.PI / 180
        mDeltaSol(12) = -22.84 * Math.PI / 180

    End Sub

End Class

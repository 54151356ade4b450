' Computes the heat loss coefficient to the ground of a floor and its buried walls from perimeter
' P, depth Z, floor area, floor and wall U and soil conductivity. With ambConf 1, that path is
' combined in series with a suspended floor. Each setter that changes an input reruns CalcLs,
' directly or through CalcHV, so Ls is current after any setter. CalcHg adds the listed thermal
' bridges to Ls, while CalcLsRif and CalcLsClass combine reference U values with the Ubf, Ubw and
' HV left by the last CalcLs, so they must follow it.
Imports System.Collections.ObjectModel
Partial Public Class ClsTerra
    Public descr As String
    Public ambConf As Byte
    Public clima As ClsClima
    Public pavimento As ClsParete
    Public muro As ClsParete
    Public pavSosp As ClsParete
    Public terra As New ClsMateriale
    Private mP As Double
    Private mZ As Double
    Private mH As Double
    Private mTipoTerr As Byte
    Private mBg As Double
    Private mB As Double
    Private mDt As Double
    Private mDw As Double
    Private mUbf As Double
    Private mUbw As Double
    Private mLs As Double
    Private mC As Double
    Private mHV As Double
    Private mVvent As Double
    Private mEps As Double
    Private mTipoScherm As Byte
    Private mFw As Double

    ''' <summary>
    ''' Thermal bridges; CalcHg adds the length times psi of each to Ls.
    ''' </summary>
    Public ponti As New Collection(Of clsGiunto)
    Private mHg As Double
    Private mHgRif As Double
    Private mHgClass As Double
    Public larghInt As Double
    Public larghEst As Double
    Public profond As Double
    Private mLarghPav As Double
    Private mLunghPav As Double
    Public ReadOnly Property LarghPav As Double
        Get
            Return mLarghPav
        End Get
    End Property
    Public ReadOnly Property LunghPav As Double
        Get
            Return mLunghPav
        End Get
    End Property

    Public Function Clone() As ClsTerra
        Dim copia As New ClsTerra(clima)
        With copia
            .descr = descr
            .ambConf = ambConf
            .Bg = mBg
            .larghInt = larghInt
            .larghEst = larghEst
            .profond = profond
            ' Each bridge is cloned, so the copy's list can change without touching this one.
            For Each ponte As clsGiunto In ponti
                .ponti.Add(ponte.clone)
            Next
            .pavimento = pavimento.Clone
            .muro = muro.Clone
            .pavSosp = pavSosp.Clone
            ' The P, Z, H, Vvent and Eps setters each rerun CalcLs on a half-filled copy; only the
            ' final CalcLs counts. Hg, HgRif and HgClass are not copied and stay 0 until their
            ' Calc methods run.
            .P = mP
            .Z = mZ
            .H = mH
            .tipoTerr = mTipoTerr
            .TipoScherm = mTipoScherm
            .Fw = mFw
            .Vvent = mVvent
            .Eps = mEps
            .mLarghPav = mLarghPav
            .mLunghPav = mLunghPav
            ' terra is replaced after tipoTerr, so the copied lambda wins over the one the
            ' tipoTerr setter assigned, and Ls is computed again with it.
            .terra = terra.Clone
            .CalcLs()
        End With
        Return copia
    End Function
    Public Property Vvent As Double
        Get
            Return mVvent
        End Get
        Set(value As Double)
            mVvent = value
            CalcHV()
        End Set
    End Property
    Public Property TipoTerr As Byte
        Get
            Return mTipoTerr
        End Get
        Set(value As Byte)
            ' Types 1 to 3 set soil conductivity to 1.5, 2.0 or 3.5; other values keep the current
            ' one.
            mTipoTerr = value
            Select Case mTipoTerr
                Case 1
                    terra.Lambda = 1.5
                Case 2
                    terra.Lambda = 2.0
                Case 3
                    terra.Lambda = 3.5
            End Select
            CalcLs()
        End Set
    End Property
    Public Property TipoScherm As Byte
        Get
            Return mTipoScherm
        End Get
        Set(value As Byte)
            mTipoScherm = value
            ' Only 0 to 2 set Fw; HV and Ls follow.
            Select Case mTipoScherm
                Case 0
                    mFw = 0.02
                Case 1
                    mFw = 0.05
                Case 2
                    mFw = 0.1
            End Select
            CalcHV()
        End Set
    End Property
    Public ReadOnly Property Hv As Double
        Get
            Return mHV
        End Get
    End Property
    Public Property P As Double
        Get
            Return mP
        End Get
        Set(value As Double)
            mP = value
            CalcHV()
        End Set
    End Property
    Public Property H As Double
        Get
            Return mH
        End Get
        Set(value As Double)
            mH = value
            CalcLs()
        End Set
    End Property
    Public Property Z As Double
        Get
            Return mZ
        End Get
        Set(value As Double)
            mZ = value
            CalcLs()
        End Set
    End Property
    Public Property Eps As Double
        Get
            Return mEps
        End Get
        Set(value As Double)
            mEps = value
            CalcHV()
        End Set
    End Property
    Public Property Fw As Double
        Get
            Return mFw
        End Get
        Set(value As Double)
            mFw = value
            CalcHV()
        End Set
    End Property
    Public Sub CalcHV()
        ' Example: Vvent 4, P 40, Eps 0.003 and Fw 0.05 give 725 × 4 × 40 × 0.003 × 0.05 = 17.4.
        ' HV enters Ls only when ambConf is 1.
        mHV = 725.0 * mVvent * mP * mEps * mFw 'nb. t in s
        CalcLs()
    End Sub
    ''' <summary>
    ''' Dispersione verso il terreno (W/K) con il calcolo di clsControTerra sulle parti di ClsTerra:
    ''' pavimento(0) è l'area del pavimento, terra.Lambda la conduttività del terreno. Con ambConf 1
    ''' il pavimento sospeso è in serie con il percorso attraverso il vespaio.
    ''' </summary>
    Public Sub CalcLs()
        Dim lambda As Double = terra.Lambda
        Dim area As Double = pavimento(0)

        'Spessore totale pavimento espresso in m
        If pavimento.U = 0.0 Then
            ' Equivalent thickness adds the soil conductivity times the floor's resistance, and
            ' floor U 0 uses a resistance of 0.21. For example, thickness 0.3 m, lambda 2 and U
            ' 0.5 give 0.3 + 4 = 4.3 m.
            mDt = pavimento.Spess + lambda * 0.21
        Else
            mDt = pavimento.Spess + lambda / pavimento.U
        End If

        'Larghezza equivalente del pavimento espressa in m
        If mP = 0.0 Then
            mB = 0.0
        Else
            ' For example, 100 m² and P 40 m give B = 5 m; P 0 gives 0.
            mB = 2.0 * area / mP
        End If

        'Conduttanza pavimento controterra
        If mDt + 0.5 * mZ = 0.0 Then
            mUbf = 0.0
        ElseIf mDt + 0.5 * mZ < mB Then
            mUbf = 2.0 * lambda * Math.Log(Math.PI * mB / (mDt + 0.5 * mZ) + 1.0) / (Math.PI * mB + mDt + 0.5 * mZ)
        Else
            mUbf = lambda / (0.457 * mB + mDt + 0.5 * mZ)
        End If

        'Spessore totale muro espresso in m
        If muro.U = 0.0 Then
            mDw = 0.0
        Else
            mDw = lambda / muro.U
        End If

        'Conduttanza muri a contatto con il terreno
        If mZ = 0.0 Or mDw = 0.0 Then
            mUbw = 0.0
        ElseIf mDw >= mDt Then
            mUbw = 2.0 * lambda * (1.0 + 0.5 * mDt / (mDt + mZ)) * Math.Log(mZ / mDw + 1.0) / (Math.PI * mZ)
        Else
            mUbw = 2.0 * lambda * (1.0 + 0.5 * mDw / (mDw + mZ)) * Math.Log(mZ / mDw + 1.0) / (Math.PI * mZ)
        End If

        ' The lower path sums the ground floor, the buried wall, a wall strip of height H along P
        ' at muro.U, and HV. A zero total gives 0 instead of dividing by zero.
        If ambConf = 1 Then
            Dim Ub As Double = pavSosp(0) * pavSosp.U
            Dim Us As Double = area * mUbf + mZ * mP * mUbw + mH * mP * muro.U + mHV
            If Ub + Us > 0.0 Then mLs = Ub * Us / (Ub + Us) Else mLs = 0.0
        Else
            mLs = area * mUbf + mZ * mP * mUbw
        End If
    End Sub
    Public ReadOnly Property Ls As Double
        Get
            Return mLs
        End Get
    End Property
    Public ReadOnly Property Ubf As Double
        Get
            Return mUbf
        End Get
    End Property
    Public ReadOnly Property Ubw As Double
        Get
            Return mUbw
        End Get
    End Property
    Public ReadOnly Property C As Double
        Get
            Return mC
        End Get
    End Property
    Public Property Bg As Double
        Get
            Return mBg
        End Get
        Set(value As Double)
            mBg = value
        End Set
    End Property
    Public Sub CalcLsRif(ByVal bAnno As Byte)
        If ambConf = 1 Then
            Dim Ub As Double = pavSosp(0) * ZenvozoRif.Urif(bAnno, 2)
            Dim Us As Double = pavimento(0) * mUbf + Z * P * mUbw + H * mP * muro.U + mHV
            ' The suspended floor and the path below it combine in series as
            ' Ub·Us/(Ub+Us). Example: 20 and 30 give 600/50 = 12. A zero sum yields 0
            ' instead of a division by zero.
            If Ub + Us > 0 Then mHgRif = (Ub * Us) / (Ub + Us) Else mHgRif = 0.0
        Else
            ' Without the suspended floor, the reference values fully replace Ubf and Ubw: column
            ' 2 for the floor and column 1 for the wall, both from row bAnno.
            mHgRif = pavimento(0) * ZenvozoRif.Urif(bAnno, 2) + Z * P * ZenvozoRif.Urif(bAnno, 1)
        End If
    End Sub
    ''' <summary>
    ''' Same as CalcLsRif, but always with row 1 of the reference table.
    ''' </summary>
    Public Sub CalcLsClass()
        If ambConf = 1 Then
            Dim Ub As Double = pavSosp(0) * ZenvozoRif.Urif(1, 2)
            Dim Us As Double = pavimento(0) * mUbf + Z * P * mUbw + H * mP * muro.U + mHV
            If Ub + Us > 0 Then mHgClass = (Ub * Us) / (Ub + Us) Else mHgClass = 0.0
        Else
            mHgClass = pavimento(0) * ZenvozoRif.Urif(1, 2) + Z * P * ZenvozoRif.Urif(1, 1)
        End If
    End Sub
    Public Sub CalcHg()
        ' Example: Ls 30.7 plus 40 m of bridge at psi 0.1 gives 34.7. Ls is read as the last
        ' CalcLs left it.
        mHg = mLs
        For Each ponte As clsGiunto In ponti
            mHg += ponte.lungh * ponte.psi
        Next
    End Sub
    Public ReadOnly Property Hg As Double
        Get
            Return mHg
        End Get
    End Property
    Public ReadOnly Property HgRif As Double
        Get
            Return mHgRif
        End Get
    End Property
    Public ReadOnly Property HgClass As Double
        Get
            Return mHgClass
        End Get
    End Property

    Public ReadOnly Property B As Double
        Get
            Return mB
        End Get
    End Property
    Public ReadOnly Property Dt As Double
        Get
            Return mDt
        End Get
    End Property
    Public ReadOnly Property Dw As Double
        Get
            Return mDw
        End Get
    End Property
    Public ReadOnly Default Property U(orient As Integer) As Double
        Get
            ' With ambConf 1, the whole Ls is spread over the suspended floor area. Otherwise, any
            ' orient above 0 returns the wall value, and 0 or below returns the floor value.
            If ambConf = 1 Then
                If pavSosp(0) = 0 Then Return 0 Else Return mLs / pavSosp(0)
            Else
                If orient > 0 Then
                    Return mUbw
                Else
                    Return mUbf
                End If
            End If
        End Get
    End Property
    ''' <summary>
    ''' cli may be Nothing, in which case Vvent stays 0. TipoTerr 1 runs last, replacing the 2.0
    ''' conductivity set above with 1.5 and computing Ls.
    ''' </summary>
    Public Sub New(ByRef cli As ClsClima)

        clima = cli
        pavimento = New ClsParete(clima)
        muro = New ClsParete(clima)
        pavSosp = New ClsParete(clima)

        terra.cat = "TRN"
        terra.descr = "Terreno"
        terra.Lambda = 2.0
        terra.Mu = 50


        'Cautela per test singoli:
        If Not clima Is Nothing Then mVvent = clima.VventM

        mLs = 0.0
        Bg = 0.45
        TipoTerr = 1
    End Sub
End Class

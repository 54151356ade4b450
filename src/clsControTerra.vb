''' <summary>
''' Computes ground-contact heat loss for a floor, with a crawl space when bVesp = 1 and without
''' one otherwise. Most setters recalculate the derived values, so results follow the inputs set
''' through the properties.
''' </summary>
Public Class clsControTerra

    'Variabili per Ponte termico da terra
    Private mBvesp As Byte 'Flag Vespaio Si/No
    Private mP As Double 'Perimetro esposto (m)
    Private mZ As Double 'Profondità sottosuolo (m)
    Private mH As Double 'Altezza esterna muro (m)
    Private mTipoTerr As Byte 'Tipologia di terreno
    Private mLambda As Double 'Conduttività del terreno (W/mK)
    Private mB As Double 'Largheza equivalente del pavimento (m)
    Private mDt As Double 'Spessore totale pavimento (m)
    Private mDw As Double 'Spessore totale muro (m)
    Private mUbf As Double 'Conduttanza pavimento controterra senza vespaio (W/m²K)
    Private mUbw As Double 'Conduttanza muri a contatto con il terreno senza vespaio (W/m²K)
    Private mLs As Double 'Dispersione attraverso vespaio (W/K)
    Private mHV As Double 'Potenza termica dispersa per ventilazione del vespaio (W/K)
    Private mVvent As Double 'Velocità del vento (m/s)
    Private mEps As Double 'Coefficiente di schermo
    Private mTipoScherm As Byte 'Tipo di schermo
    Private mFw As Double 'Frazione di apertura
    Private mUpav As Double 'Trasmittanza pavimento (W/m²K)
    Private mUpavSosp As Double 'Trasmittanza pavimento sospeso (W/m²K)
    Private mUmuro As Double 'Trasmittanza muro perimetrale contro terra (W/m²K)
    Private mArea As Double 'Superficie pavimento da terra (m²)
    Private mSpess As Double 'Spessore pavimento da terra (m)

    '*****************************************************************
    '* Proprietà per il calcolo della dispersione attraverso vespaio  *
    '*****************************************************************

    Public Function clone() As clsControTerra
        ' Copies through the properties, so each assignment recalculates. tipoTerr is set
        ' before lambda and tipoScherm before fw, so the copied values override the ones those
        ' setters derive.
        Dim ctr As New clsControTerra
        With ctr
            .bVesp = mBvesp
            .UpavSosp = mUpavSosp
            .Umuro = mUmuro
            .P = mP
            .z = mZ
            .h = mH
            .area = mArea
            .spess = mSpess
            .Upav = mUpav
            .tipoTerr = mTipoTerr
            .lambda = mLambda
            .tipoScherm = mTipoScherm
            .fw = mFw
            .eps = mEps
            .vVent = mVvent
        End With
        Return ctr
    End Function

    Public Property area() As Double
        Get
            Return mArea
        End Get
        Set(ByVal Value As Double)
            mArea = Value
            calcLs()
        End Set
    End Property

    Public Property spess() As Double
        Get
            Return mSpess
        End Get
        Set(ByVal Value As Double)
            mSpess = Value
            calcLs()
        End Set
    End Property

    Public Property Upav() As Double
        Get
            Return mUpav
        End Get
        Set(ByVal Value As Double)
            mUpav = Value
            calcLs()
        End Set
    End Property

    Public Property UpavSosp() As Double
        Get
            Return mUpavSosp
        End Get
        Set(ByVal Value As Double)
            mUpavSosp = Value
            calcLs()
        End Set
    End Property

    Public Property Umuro() As Double
        Get
            Return mUmuro
        End Get
        Set(ByVal Value As Double)
            mUmuro = Value
            calcLs()
        End Set
    End Property

    Public Property vVent() As Double
        Get
            Return mVvent
        End Get
        Set(ByVal Value As Double)
            mVvent = Value
            calcHV()
        End Set
    End Property

    ''' <summary>
    ''' Types 1, 2 and 3 set lambda to 1.5, 2.0 and 3.5; any other value keeps the current
    ''' lambda.
    ''' </summary>
    Public Property tipoTerr() As Byte
        Get
            Return mTipoTerr
        End Get
        Set(ByVal Value As Byte)
            mTipoTerr = Value
            Select Case mTipoTerr
                Case 1
                    mLambda = 1.5
                Case 2
                    mLambda = 2.0
                Case 3
                    mLambda = 3.5
            End Select
            calcLs()
        End Set
    End Property

    ''' <summary>
    ''' Types 0, 1 and 2 set fw; other types keep the current fw. Hv and Ls follow.
    ''' </summary>
    Public Property tipoScherm() As Byte
        Get
            Return mTipoScherm
        End Get
        Set(ByVal Value As Byte)
            mTipoScherm = Value
            Select Case mTipoScherm
                Case 0
                    mFw = 0.02
                Case 1
                    mFw = 0.05
                Case 2
                    mFw = 0.1
            End Select
            calcHV()
        End Set
    End Property

    Public Property lambda() As Double
        Get
            Return mLambda
        End Get
        Set(ByVal Value As Double)
            mLambda = Value
            calcLs()
        End Set
    End Property

    Public ReadOnly Property Hv() As Double
        Get
            Return mHV
        End Get
    End Property

    Public Property P() As Double
        Get
            Return mP
        End Get
        Set(ByVal Value As Double)
            mP = Value
            calcHV()
        End Set
    End Property

    Public Property h() As Double
        Get
            Return mH
        End Get
        Set(ByVal Value As Double)
            mH = Value
            calcLs()
        End Set
    End Property

    Public Property z() As Double
        Get
            Return mZ
        End Get
        Set(ByVal Value As Double)
            mZ = Value
            calcLs()
        End Set
    End Property

    Public Property eps() As Double
        Get
            Return mEps
        End Get
        Set(ByVal Value As Double)
            mEps = Value
            calcHV()
        End Set
    End Property

    Public Property fw() As Double
        Get
            Return mFw
        End Get
        Set(ByVal Value As Double)
            mFw = Value
            calcHV()
        End Set
    End Property

    Public Sub calcHV()
        ' Example: v = 4 m/s, P = 40 m, eps = 0.05, fw = 0.02 gives 725 × 4 × 40 × 0.05 × 0.02
        ' = 116 W/K. calcLs follows because Hv feeds the crawl-space sum.
        mHV = 725.0 * mVvent * mP * mEps * mFw
        calcLs()
    End Sub

    'Dispersione attraverso vespaio espressa in W/K
    Public ReadOnly Property Ls() As Double
        Get
            Return mLs
        End Get
    End Property

    '****************************************************************
    '* Proprietà per il calcolo della dispersione senza vespaio  *
    '* espressa in W/m²K                                            *
    '****************************************************************

    Public ReadOnly Property Ubf() As Double
        Get
            Return mUbf
        End Get
    End Property

    Public ReadOnly Property Ubw() As Double
        Get
            Return mUbw
        End Get
    End Property

    'Procedura per il calcolo della dispersione attraverso vespaio
    Private Sub calcLs()

        'Vengono calcolati i parametri necessari

        'Spessore totale pavimento espresso in m
        If mUpav = 0.0 Then
            ' With no floor transmittance only the surface resistances count, inner and outer.
            mDt = mSpess + mLambda * (0.17 + 0.04)
        Else
            mDt = mSpess + mLambda / mUpav
        End If

        'Larghezza equivalente del pavimento espressa in m
        If mP = 0.0 Then
            ' With no exposed perimeter B is 0, which sends Ubf to the second formula below.
            mB = 0.0
        Else
            ' Example: 100 m² of floor with 40 m of perimeter gives B = 5 m.
            mB = 2.0 * mArea / mP
        End If

        'Conduttanza pavimento controterra senza vespaio
        If mDt + 0.5 * mZ = 0.0 Then
            ' This guards the divisions by dt + z/2 below.
            mUbf = 0.0
        Else
            ' The first formula applies when dt + z/2 < B, the second otherwise. Example: λ =
            ' 1.5, B = 5, dt + z/2 = 0.5 gives 2 × 1.5 × ln(π × 5 / 0.5 + 1) / (π × 5 + 0.5) ≈
            ' 0.64 W/m²K.
            If mDt + 0.5 * z < mB Then
                mUbf = 2.0 * mLambda * Math.Log(Math.PI * mB / (mDt + 0.5 * z) + 1.0) / (Math.PI * B + mDt + 0.5 * z)
            Else
                mUbf = mLambda / (0.457 * mB + mDt + 0.5 * z)
            End If
        End If

        'Spessore totale muro espresso in m
        If mUmuro = 0.0 Then
            ' A zero Umuro gives dw = 0, which forces Ubw to 0 below.
            mDw = 0.0
        Else
            mDw = mLambda / mUmuro
        End If

        'Conduttanza muri a contatto con il terreno senza vespaio
        If z = 0.0 Or mDw = 0.0 Then
            ' With no buried depth or no wall resistance there is no wall loss term.
            mUbw = 0.0
        ElseIf mDw >= mDt Then
            mUbw = 2.0 * mLambda * (1.0 + 0.5 * mDt / (mDt + z)) * Math.Log(z / mDw + 1.0) / (Math.PI * z)
        Else
            mUbw = 2.0 * mLambda * (1.0 + 0.5 * mDw / (mDw + z)) * Math.Log(z / mDw + 1.0) / (Math.PI * z)
        End If

        'Caso di vespaio
        If mBvesp = 1 Then

            'Dispersione attraverso vespaio espressa in W/K
            Dim Ub As Double = mArea * mUpavSosp
            Dim Us As Double = mArea * mUbf + mZ * mP * mUbw + mH * mP * mUmuro + mHV

            If Ub + Us > 0.0 Then
                ' Floor and ground paths act in series. Example: Ub = 50 W/K and Us = 150 W/K
                ' give 50 × 150 / 200 = 37.5 W/K.
                mLs = Ub * Us / (Ub + Us)
            Else
                mLs = 0.0
            End If

        Else

            ' Without a crawl space only floor and buried-wall losses count; Hv and the h × P
            ' × Umuro term are left out.
            mLs = mArea * mUbf + mZ * mP * mUbw

        End If
    End Sub

    Public ReadOnly Property B() As Double
        Get
            Return mB
        End Get
    End Property

    Public ReadOnly Property dt() As Double
        Get
            Return mDt
        End Get
    End Property

    Public ReadOnly Property dw() As Double
        Get
            Return mDw
        End Get
    End Property

    Public Property bVesp() As Byte
        Get
            Return mBvesp
        End Get
        Set(ByVal Value As Byte)
            mBvesp = Value
            calcLs()
        End Set
    End Property

    'Procedura per il calcolo della dispersione senza vespaio
    'espressa in W/m²K
    Default Public ReadOnly Property U(ByVal orient As Integer) As Double
        Get
            ' Default indexer. With a crawl space it returns Ls per m² of floor for any
            ' orient, or 0 when area is 0. Otherwise orient > 0 selects the wall value and
            ' orient <= 0 the floor value.
            If mBvesp = 1 Then
                If mArea = 0.0 Then
                    Return 0.0
                Else
                    Return mLs / mArea
                End If
            Else
                If orient > 0 Then
                    Return mUbw
                Else
                    Return mUbf
                End If
            End If
        End Get
    End Property

    Public Sub New()

        mLs = 0.0
        ' tipoTerr = 1 then replaces this with 1.5, so a new object starts with lambda = 1.5
        ' and all geometry at 0.
        mLambda = 2.0
        tipoTerr = 1

    End Sub
End Class

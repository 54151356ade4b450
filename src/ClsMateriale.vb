''' <summary>
''' Materiale di uno strato: dati fisici, catalogo di provenienza e conversione della conduttività.
''' Mu = -1 indica un materiale con sd variabile con l'umidità relativa (punti ur, sd).
''' </summary>
Public Class ClsMateriale
    Public ID As Integer
    Public cat As String
    Public descr As String
    Public descrMulti As String
    Public azienda As String
    Public Spess As Double 'Spessore (m)
    Public Lambda As Double 'Conduttività (W/mK)
    Public Rho As Double 'Densità (kg/m3)
    Public C As Double 'Calore specifico (J/kgK)
    Public Mu As Double 'Resistenza al vapore
    Public Vent As Byte 'Ventilazione intercapedine 0, 1, 2
    Public bUte As Byte
    Public EpsInt As Double
    Public EpsEst As Double
    Public areaVent As Double
    Public RigDin As Double 'Rigidità dinamica (MN/m3)
    Public ur() As Double
    Public sd() As Double
    Public convLambda As New clsConvLambda

    'Massa superficiale (kg/m²)
    Public ReadOnly Property MassaSup As Double
        Get
            Return Rho * Spess
        End Get
    End Property

    'Resistenza termica (m²K/W)
    Public ReadOnly Property Res As Double
        Get
            If Lambda = 0 Then Return 0
            Return Spess / Lambda
        End Get
    End Property

    Public Function Clone() As ClsMateriale
        Dim copia As ClsMateriale = CType(MemberwiseClone(), ClsMateriale)
        copia.convLambda = convLambda.Clone
        If ur IsNot Nothing Then copia.ur = CType(ur.Clone, Double())
        If sd IsNot Nothing Then copia.sd = CType(sd.Clone, Double())
        Return copia
    End Function
End Class

''' <summary>
''' Dati per la conversione della conduttività dichiarata al valore di progetto.
''' </summary>
Public Class clsConvLambda
    Public LambdaD As Double
    Public Tprog As Double
    Public Tipo As Byte
    Public Ft As Double
    Public W100 As Double
    Public UrRif As Double
    Public Wrif As Double
    Public Fw As Double
    Public UrProg As Double

    Public Function Clone() As clsConvLambda
        Return CType(MemberwiseClone(), clsConvLambda)
    End Function
End Class

''' <summary>
''' Fattori di ombreggiatura della parte vetrata per orientamento (0 a 8) e mese (1 a 12): il
''' fattore della schermatura per gli ostacoli del clima (Fhor, Fov e Ffin all'angolo 0, finestra
''' senza ostruzioni).
''' </summary>
Public Class ClsOmbre
    Private clima As ClsClima
    Private mFshGl(0 To 8, 0 To 12) As Double
    Private mFshGlRif(0 To 8, 0 To 12) As Double

    Public Sub New(ByRef cli As ClsClima)
        clima = cli
    End Sub

    Private Function Fostr(ByVal indOrient As Integer, ByVal indMese As Integer) As Double
        Return clima.Fhor(indMese, indOrient, 0) * clima.Fov(indMese, indOrient, 0) * clima.Ffin(indMese, indOrient, 0)
    End Function

    Public Sub CalcFshGl(ByVal fshut As Double, ByVal indOrient As Integer, ByVal indMese As Integer)
        mFshGl(indOrient, indMese) = fshut * Fostr(indOrient, indMese)
    End Sub
    Public ReadOnly Property FshGl(ByVal indOrient As Integer, ByVal indMese As Integer) As Double
        Get
            Return mFshGl(indOrient, indMese)
        End Get
    End Property

    Public Sub CalcFshGlRif(ByVal fshut As Double, ByVal indOrient As Integer, ByVal indMese As Integer)
        mFshGlRif(indOrient, indMese) = fshut * Fostr(indOrient, indMese)
    End Sub
    Public ReadOnly Property FshGlRif(ByVal indOrient As Integer, ByVal indMese As Integer) As Double
        Get
            Return mFshGlRif(indOrient, indMese)
        End Get
    End Property
End Class

Imports System.Math

''' <summary>
''' Classe che identifica un numero complesso  
''' </summary>
''' <remarks>
''' Variabili in DAO.
''' </remarks>
Public Class ClsCompl
    Public Re As Double
    Public Im As Double

    ''' <summary>
    ''' Magnitude of the number; for Re = 3, Im = 4 it returns 5.
    ''' </summary>
    Public Function Modulo() As Double
        Return Sqrt(Re * Re + Im * Im)
    End Function
End Class

''' <summary>
''' Matrice 2x2 di numeri complessi.
''' </summary>
Public Class ClsMatrCompl
    Public Z11 As New ClsCompl
    Public Z12 As New ClsCompl
    Public Z21 As New ClsCompl
    Public Z22 As New ClsCompl
End Class

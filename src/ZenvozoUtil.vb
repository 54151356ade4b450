Imports System.Math

Public NotInheritable Class ZenvozoUtil

    Public Shared CalToJ As Double = 4184.0 'Calorie-Joule (J/cal)
    Public Shared sigma As Double = 5.67E-08 'Costante di radiazione sigma (W/m²K^4)
    Public Shared deltaAria As Double = 1.87E-10 'densità aria (12 °C, 1bar) (Kg/m^3)

    ''' <summary>
    ''' Nothing returns 0, but an empty array throws at vett(0), so callers must pass at least
    ''' one element. The array is only read.
    ''' </summary>
    Public Shared Function ValoreMassimo(ByRef vett() As Double) As Double
        If vett Is Nothing Then
            Return 0.0
        End If
        Dim res As Double = vett(0)
        For k = 1 To vett.GetLength(0) - 1
            If res < vett(k) Then res = vett(k)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Same rules as ValoreMassimo: Nothing returns 0 and an empty array throws.
    ''' </summary>
    Public Shared Function ValoreMinimo(ByRef vett() As Double) As Double
        'Restituisce il valore minimo di un vettore vett
        If vett Is Nothing Then
            Return 0.0
        End If
        Dim res As Double = vett(0)
        For k = 1 To vett.GetLength(0) - 1
            If res > vett(k) Then res = vett(k)
        Next
        Return res
    End Function

    ''' <summary>
    ''' February is always 28 days, since leap years are not handled. Any index outside 1-12
    ''' returns 31.
    ''' </summary>
    Public Shared Function GiorniMese(ByVal index As Integer) As Integer
        Select Case index
            Case 2
                GiorniMese = 28
            Case 4, 6, 9, 11
                GiorniMese = 30
            Case Else
                GiorniMese = 31
        End Select
    End Function

    ''' <summary>
    ''' Codes are case-sensitive; an unknown code returns an empty string.
    ''' </summary>
    Public Shared Function NomeCatPonti(ByVal sigla As String) As String
        Select Case sigla
            Case "B"
                Return "Balcone"
            Case "C"
                Return "Angolo"
            Case "Ca"
                Return "Angolo convessi"
            Case "Cb"
                Return "Angolo concavi"
            Case "IF"
                Return "Solaio interpiano"
            Case "NF"
                Return "Solaio sotto ambiente non riscaldato"
            Case "P"
                Return "Pilastro"
            Case "PP"
                Return "Piano pilotis"
            Case "R"
                Return "Copertura"
            Case "SF"
                Return "Solaio su ambiente non riscaldato"
            Case "S"
                Return "Cambiamento di spessore o materiale"
            Case "W"
                Return "Serramento"
            Case "IW"
                Return "Parete interna"
            Case "GF"
                Return "Controterra"
            Case "NO"
                Return "Elementi non omogenei"
        End Select
        Return ""
    End Function

    Public Shared Function VirgPunto(ByVal str As String) As String
        'Trasforma numeri tipo 1,234 in 1.234
        If str Is Nothing Then
            Return ""
        End If
        ' Every comma is replaced, so "1.234,5" becomes "1.234.5".
        Return Replace(str, ",", ".")
    End Function

    ''' <summary>
    ''' Letters and punctuation, including '.' and '-', become a null char with a beep. Digits,
    ''' spaces and symbols such as '+' pass through.
    ''' </summary>
    Public Shared Function Interi(ByVal car As Char) As Char
        If Char.IsLetter(car) Or Char.IsPunctuation(car) Then
            car = vbNullChar
            Beep()
        End If
        Return car
    End Function

    Public Shared Function Reali(ByVal car As Char) As Char
        If Char.IsLetter(car) Then
            car = vbNullChar
            Beep()
        End If
        ' This runs after the letter check, and the null char is not punctuation, so a
        ' rejected letter stays null. Any punctuation except '-' becomes '.', so a typed comma
        ' becomes a decimal point.
        If Char.IsPunctuation(car) Then
            If car <> "-" Then car = "."
        End If
        Return car
    End Function

    Public Shared Function Apo2(ByVal str As String) As String
        'Raddoppia gli apostrofi nelle stringhe 
        'per inserimento in database
        If str Is Nothing Then
            Return ""
        End If
        ' Example: "l'acqua" becomes "l''acqua", the form a quoted SQL string literal needs.
        Return Replace(str, "'", "''")
    End Function

    ''' <summary>
    ''' Least-squares fit solved from the normal equations (XᵀX)·be = Xᵀ·Y. Arrays are 1-based:
    ''' Y(1..df), X(1..df, 1..db), be(1..db), and index 0 is never used. On Error Resume Next
    ''' makes a runtime error skip to the next statement instead of throwing.
    ''' </summary>
    Public Shared Sub Regr(ByRef Y() As Double, ByRef X(,) As Double, _
                           ByRef be() As Double)
        'Calcolo regressione lineare

        On Error Resume Next

        'Y() = valori assoluti di Y
        'X(,) = valori assoluti di X
        'be() = coefficienti lineari regressione

        ' df = numero dati
        Dim df As Integer = UBound(Y, 1)

        'db = numero coefficienti lineari regressione multipla
        Dim db As Integer = UBound(be, 1)

        Dim r As Integer
        Dim c As Integer
        Dim k As Integer

        'Aa = matrice delle covarianze di X
        'Bb = Vettore delle covarianze di X con Y
        Dim Aa(db, db) As Double
        Dim Bb(db) As Double

        'Calcolo Bb
        For r = 1 To db
            ' Bb(r) is the dot product of column r of X with Y.
            Bb(r) = 0
            For c = 1 To df
                Bb(r) = Bb(r) + X(c, r) * Y(c)
            Next
        Next

        'Calcolo Aa
        For r = 1 To db
            ' Only the lower triangle is summed; the mirror copy fills the upper one.
            For c = 1 To r
                Aa(r, c) = 0
                For k = 1 To df
                    Aa(r, c) = Aa(r, c) + X(k, r) * X(k, c)
                Next
                'Poichè la matrice delle covarianze è simmetrica
                Aa(c, r) = Aa(r, c)
            Next
        Next

        'Calcolo coefficienti di regressione
        Chol(Aa, Bb, be)

    End Sub

    Public Shared Function Mese(ByVal Index As Integer) As String
        'Restituisce il mese relativo all'indice Index
        Select Case Index
            Case 1 : Return "gennaio"
            Case 2 : Return "febbraio"
            Case 3 : Return "marzo"
            Case 4 : Return "aprile"
            Case 5 : Return "maggio"
            Case 6 : Return "giugno"
            Case 7 : Return "luglio"
            Case 8 : Return "agosto"
            Case 9 : Return "settembre"
            Case 10 : Return "ottobre"
            Case 11 : Return "novembre"
            Case 12 : Return "dicembre"
        End Select
        Return ""
    End Function

    Public Shared Function Orient(ByVal Index As Integer, ByVal bSigla As Byte) As String
        'Restituisce l'orientamento relativo all'indice Index
        Select Case Index
            Case 0
                If bSigla = 1 Then Return "Orizz."
                Return "Orizzontale"
            Case 1
                If bSigla = 1 Then Return "S"
                Return "Sud"
            Case 2
                If bSigla = 1 Then Return "SE"
                Return "Sud-Est"
            Case 3
                If bSigla = 1 Then Return "E"
                Return "Est"
            Case 4
                If bSigla = 1 Then Return "NE"
                Return "Nord-Est"
            Case 5
                If bSigla = 1 Then Return "N"
                Return "Nord"
            Case 6
                If bSigla = 1 Then Return "NO"
                Return "Nord-Ovest"
            Case 7
                If bSigla = 1 Then Return "O"
                Return "Ovest"
            Case 8
                If bSigla = 1 Then Return "SO"
                Return "Sud-Ovest"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Solves A·X = Y for a symmetric positive-definite A, using the factor A = L·Lᵀ stored in
    ''' OO and 1-based like Regr. A non-positive pivot makes Sqrt return NaN, which then spreads
    ''' into X.
    ''' </summary>
    Private Shared Sub Chol(ByRef A(,) As Double, _
                                  ByRef Y() As Double, _
                                  ByRef X() As Double)
        'Risolve il sistema di equazioni lineari Ax=b con la
        'fattorizzazione di Cholesky

        On Error Resume Next

        'Y() = parte nota del sistema
        'X() = soluzione del sistema
        'A(,) = matrice di Cholesky

        'db = numero coefficienti regressione
        Dim db As Integer = UBound(Y, 1)

        Dim r As Integer
        Dim c As Integer
        Dim i As Integer

        Dim OO(db, db) As Double
        Dim Som As Double


        'Calcolo fattore di Cholesky
        For r = 1 To db
            Som = 0
            For c = 1 To r - 1
                Som = Som + (OO(r, c)) ^ 2
            Next
            ' Diagonal of L: the square root of the pivot after subtracting the squares
            ' already on row r.
            OO(r, r) = Math.Sqrt(A(r, r) - Som)
            For i = r + 1 To db
                Som = 0
                For c = 1 To r - 1
                    Som = Som + OO(r, c) * OO(i, c)
                Next
                ' Below-diagonal entries of column r, each divided by the pivot just computed.
                OO(i, r) = (A(i, r) - Som) / OO(r, r)
            Next
        Next

        'Calcolo Soluzione
        For r = 1 To db
            Som = 0
            For c = 1 To r - 1
                Som = Som + OO(r, c) * X(c)
            Next
            ' Forward substitution L·w = Y, with w stored in X.
            X(r) = (Y(r) - Som) / OO(r, r)
        Next
        ' Back substitution with Lᵀ, read as OO(c, r), overwriting X in place from the last
        ' row up.
        For r = db To 1 Step -1
            Som = 0
            For c = r + 1 To db
                Som = Som + OO(c, r) * X(c)
            Next
            X(r) = (X(r) - Som) / OO(r, r)
        Next

    End Sub

    ''' <summary>
    ''' Also extrapolates outside x1..x2. Equal x1 and x2 return y1 to avoid a division by zero.
    ''' Example: x = 5 between (0, 2) and (10, 4) gives 3.
    ''' </summary>
    Public Shared Function Interp(ByVal x As Double, ByVal x1 As Double, ByVal x2 As Double, _
                             ByVal y1 As Double, ByVal y2 As Double) As Double
        'Calcola il valore corrispondente a x per interpolazione lineare 
        If x1 = x2 Then
            Return y1
        End If
        Return y1 + (x - x1) * (y2 - y1) / (x2 - x1)
    End Function

    Public Shared Function PressSat(ByVal theta As Double) As Double
        'Pressione parziale del vapor d'acqua
        'in condizioni di saturazione espressa in Pa
        'Parametro theta in °C
        Dim press0 As Double = 610.5 ' Pa
        Dim a As Double ' -
        Dim b As Double ' °C

        ' Above 0 °C the water coefficients apply, at or below 0 the ice ones. Example: theta
        ' = 20 gives 610.5 × exp(17.269 × 20 / 257.3) ≈ 2337 Pa, and theta = 0 gives 610.5 Pa.
        If theta > 0.0 Then
            a = 17.269 ' -
            b = 237.3 ' °C
        Else
            a = 21.875 ' -
            b = 265.5 ' °C
        End If

        Return press0 * Exp(a * theta / (b + theta))

    End Function

    Public Shared Function UmidAss(ByVal press As Double) As Double
        'Umidità assoluta espressa come rapporto fra pressione parziale
        'del vapor d'acqua (press) e pressione parziale dell'aria secca
        Dim epsilon As Double = 622.0

        ' 101325 Pa is standard atmospheric pressure and 622 is the water/dry-air molar mass
        ' ratio times 1000, so the result is in g/kg. Example: 2337 Pa gives ≈ 14.7 g/kg.
        ' press = 101325 divides by zero.
        Return epsilon * press / (101325.0 - press)

    End Function

    Public Shared Function InvPressSat(ByVal press As Double) As Double
        'Temperatura a cui corrisponde la pressione di saturazione Press
        Dim press0 As Double = 610.5
        Dim a As Double = 17.269 ' -
        Dim b As Double = 237.3 ' °C
        Dim t As Double

        ' Zero pressure returns -265.5, the limit of the ice formula as the logarithm goes to
        ' minus infinity.
        If press = 0.0 Then
            b = 265.5
            t = -b
        Else
            ' A negative press gives NaN from Log. Example: press = 610.5 gives Rapp = 0 and t
            ' = 0.
            Dim Rapp As Double = Log(press / press0)
            t = b * Rapp / (a - Rapp)
            ' The first solve uses the water coefficients; a negative result is recomputed
            ' with the ice ones, matching PressSat.
            If t < 0.0 Then ' Temperatura di brina
                a = 21.875 ' -
                b = 265.5 ' °C
                t = b * Rapp / (a - Rapp)
            End If
        End If
        Return t

    End Function

    Public Shared Function Modulo(ByVal x As Double, ByVal y As Double) As Double
        'Modulo di un vettore in due dimensioni
        Return Math.Sqrt(x * x + y * y)
    End Function

    Public Shared Function Modulo(ByVal x As ClsCompl) As Double
        'Modulo di un numero complesso
        Return Math.Sqrt(x.Re * x.Re + x.Im * x.Im)
    End Function

    Private Shared Function ProdCompl(ByVal x As ClsCompl, ByVal y As ClsCompl) As ClsCompl
        'Prodotto di due numeri complessi
        Dim Risp As New ClsCompl

        Risp.Re = x.Re * y.Re - x.Im * y.Im
        Risp.Im = x.Re * y.Im + x.Im * y.Re

        Return Risp
    End Function

    ''' <summary>
    ''' Product of 2x2 complex matrices with A on the left, so ProdMat(A, B) generally differs
    ''' from ProdMat(B, A). Each element is a row of A times a column of B.
    ''' </summary>
    Public Shared Function ProdMat(ByVal A As ClsMatrCompl, ByVal B As ClsMatrCompl) As ClsMatrCompl
        'Prodotto fra matrici

        Dim Cc As New ClsMatrCompl

        ' ProdCompl runs twice per element, once for Re and once for Im.
        Cc.Z11.Re = ProdCompl(A.Z11, B.Z11).Re + ProdCompl(A.Z12, B.Z21).Re
        Cc.Z11.Im = ProdCompl(A.Z11, B.Z11).Im + ProdCompl(A.Z12, B.Z21).Im
        Cc.Z12.Re = ProdCompl(A.Z11, B.Z12).Re + ProdCompl(A.Z12, B.Z22).Re
        Cc.Z12.Im = ProdCompl(A.Z11, B.Z12).Im + ProdCompl(A.Z12, B.Z22).Im
        Cc.Z21.Re = ProdCompl(A.Z21, B.Z11).Re + ProdCompl(A.Z22, B.Z21).Re
        Cc.Z21.Im = ProdCompl(A.Z21, B.Z11).Im + ProdCompl(A.Z22, B.Z21).Im
        Cc.Z22.Re = ProdCompl(A.Z21, B.Z12).Re + ProdCompl(A.Z22, B.Z22).Re
        Cc.Z22.Im = ProdCompl(A.Z21, B.Z12).Im + ProdCompl(A.Z22, B.Z22).Im

        ProdMat = Cc

    End Function

End Class

''' <summary>
''' Classe che rappresenta un Modulo di Classe contenente tutte le  
''' variabili Private e le Procedure Pubbliche per la gestione dei dati 
''' di riferiemtno per la classificazione
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class ZenvozoRif
    ''' <summary>
    ''' Shared table of 2 rows by 4 columns, written by DefUrif for one climatic zone at a time.
    ''' Column 3 holds the largest value in each row. The values stay as they are until DefUrif is
    ''' called again with a recognised zone.
    ''' </summary>
    Public Shared Urif(,) As Double = New Double(1, 3) {} 'Valori limite Trasmittanze rifeirmento (W/m²K)
    ''' <summary>
    ''' Same 2 by 4 shape as Urif, but written by DefUlim. It is shared, so every caller sees the
    ''' values set by the most recent DefUlim call.
    ''' </summary>
    Public Shared Ulim(,) As Double = New Double(1, 3) {} 'Valori limite Trasmittanze (W/m²K)
    Public Shared gRif As Double = 0.35  'Valore di riferimento fattore solare

    ''' <summary>
    ''' Only a value of exactly 1 gives 50. Any other byte, including 0, gives 65.
    ''' </summary>
    Public Shared Function Kfv(ByVal bAnno As Byte) As Double
        If bAnno = 1 Then
            Kfv = 50.0
        Else
            Kfv = 65.0
        End If
    End Function

    ''' <summary>
    ''' Only destUso = 1 selects the lower limit. Every other code falls to 0.04.
    ''' </summary>
    Public Shared Function AsolLim(ByVal destUso As Byte) As Double
        If destUso = 1 Then
            AsolLim = 0.03    'Residenziale
        Else
            AsolLim = 0.04    'Uffici e assimilabili
        End If
    End Function

    ''' <summary>
    ''' For bInterv = 1 the result depends only on the zone; any other bInterv value also uses sv.
    ''' Zone matching is exact and case-sensitive, so an unknown zone such as "e" leaves res at 0.
    ''' </summary>
    Public Shared Function H1Tlim(ByVal bInterv As Byte, ByVal zc As String, ByVal sv As Double) As Double
        ' Trasmissione e trasmissione + ventilazione art. 4.2 DM 26/1/2010
        Dim res As Double = 0
        If bInterv = 1 Then ' miglioramento
            Select Case zc
                Case "A", "B" : res = 0.73
                Case "C" : res = 0.7
                Case "D" : res = 0.68
                Case "E" : res = 0.65
                Case "F" : res = 0.62
            End Select
        Else ' ristrutturazione
            Select Case zc
                Case "A", "B"
                    ' Select Case takes the first matching range, so sv = 0.4 lands in the first
                    ' band and sv = 0.7 in the second. A negative sv matches neither range and
                    ' falls to Case Else. Example: zone E with sv = 0.5 gives 0.55.
                    Select Case sv 'superficie vetrata
                        Case 0 To 0.4 : res = 0.8
                        Case 0.4 To 0.7 : res = 0.63
                        Case Else : res = 0.58
                    End Select
                Case "C"
                    Select Case sv 'superficie vetrata
                        Case 0 To 0.4 : res = 0.8
                        Case 0.4 To 0.7 : res = 0.6
                        Case Else : res = 0.55
                    End Select
                Case "D"
                    Select Case sv 'superficie vetrata
                        Case 0 To 0.4 : res = 0.8
                        Case 0.4 To 0.7 : res = 0.58
                        Case Else : res = 0.53
                    End Select
                Case "E"
                    Select Case sv 'superficie vetrata
                        Case 0 To 0.4 : res = 0.75
                        Case 0.4 To 0.7 : res = 0.55
                        Case Else : res = 0.5
                    End Select
                Case "F"
                    Select Case sv 'superficie vetrata
                        Case 0 To 0.4 : res = 0.7
                        Case 0.4 To 0.7 : res = 0.53
                        Case Else : res = 0.48
                    End Select
            End Select
        End If
        H1Tlim = res
    End Function

    ''' <summary>
    ''' Writes all eight cells of Urif for zones A to F. Any other string leaves Urif holding the
    ''' previous zone's values, or zeros if it was never filled. It must run before Urif is read.
    ''' </summary>
    Public Shared Sub DefUrif(ByVal ZC As String)
        'Valori limiti trasmittanze di riferimento (W/m²K)
        Select Case ZC
            Case "A", "B"
                Urif(0, 0) = 0.38 : Urif(0, 1) = 0.45 : Urif(0, 2) = 0.46 : Urif(0, 3) = 3.2
                Urif(1, 0) = 0.35 : Urif(1, 1) = 0.43 : Urif(1, 2) = 0.44 : Urif(1, 3) = 3
            Case "C"
                Urif(0, 0) = 0.36 : Urif(0, 1) = 0.38 : Urif(0, 2) = 0.4 : Urif(0, 3) = 2.4
                Urif(1, 0) = 0.33 : Urif(1, 1) = 0.34 : Urif(1, 2) = 0.38 : Urif(1, 3) = 2.2
            Case "D"
                Urif(0, 0) = 0.3 : Urif(0, 1) = 0.34 : Urif(0, 2) = 0.32 : Urif(0, 3) = 2
                Urif(1, 0) = 0.26 : Urif(1, 1) = 0.29 : Urif(1, 2) = 0.29 : Urif(1, 3) = 1.8
            Case "E"
                Urif(0, 0) = 0.25 : Urif(0, 1) = 0.3 : Urif(0, 2) = 0.3 : Urif(0, 3) = 1.8
                Urif(1, 0) = 0.22 : Urif(1, 1) = 0.26 : Urif(1, 2) = 0.26 : Urif(1, 3) = 1.4
            Case "F"
                Urif(0, 0) = 0.23 : Urif(0, 1) = 0.28 : Urif(0, 2) = 0.25 : Urif(0, 3) = 1.5
                Urif(1, 0) = 0.2 : Urif(1, 1) = 0.24 : Urif(1, 2) = 0.24 : Urif(1, 3) = 1.1
        End Select
    End Sub

    ''' <summary>
    ''' reg changes only cell (0,3), and only in zones E and F. It is compared exactly against
    ''' "LOMBARDIA". Example: zone F gives 1.6 for "LOMBARDIA" and 1.7 for any other reg. An
    ''' unrecognised zone leaves Ulim untouched.
    ''' </summary>
    Public Shared Sub DefUlim(ByVal ZC As String, ByVal reg As String)
        'Valori limiti
        Select Case ZC
            Case "A", "B"
                Ulim(0, 0) = 0.34 : Ulim(0, 1) = 0.45 : Ulim(0, 2) = 0.48 : Ulim(0, 3) = 3.2
                Ulim(1, 0) = 0.32 : Ulim(1, 1) = 0.4 : Ulim(1, 2) = 0.42 : Ulim(1, 3) = 3
            Case "C"
                Ulim(0, 0) = 0.34 : Ulim(0, 1) = 0.4 : Ulim(0, 2) = 0.42 : Ulim(0, 3) = 2.4
                Ulim(1, 0) = 0.32 : Ulim(1, 1) = 0.36 : Ulim(1, 2) = 0.38 : Ulim(1, 3) = 2
            Case "D"
                Ulim(0, 0) = 0.28 : Ulim(0, 1) = 0.36 : Ulim(0, 2) = 0.36 : Ulim(0, 3) = 2.1
                Ulim(1, 0) = 0.26 : Ulim(1, 1) = 0.32 : Ulim(1, 2) = 0.32 : Ulim(1, 3) = 1.8
            Case "E"
                Ulim(0, 0) = 0.26 : Ulim(0, 1) = 0.3 : Ulim(0, 2) = 0.31
                If reg = "LOMBARDIA" Then Ulim(0, 3) = 1.8 Else Ulim(0, 3) = 1.9
                Ulim(1, 0) = 0.24 : Ulim(1, 1) = 0.28 : Ulim(1, 2) = 0.29 : Ulim(1, 3) = 1.4
            Case "F"
                Ulim(0, 0) = 0.24 : Ulim(0, 1) = 0.28 : Ulim(0, 2) = 0.3
                If reg = "LOMBARDIA" Then Ulim(0, 3) = 1.6 Else Ulim(0, 3) = 1.7
                Ulim(1, 0) = 0.22 : Ulim(1, 1) = 0.26 : Ulim(1, 2) = 0.28 : Ulim(1, 3) = 1
        End Select
    End Sub

End Class

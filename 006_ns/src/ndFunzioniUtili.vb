Imports Microsoft.VisualBasic.CompilerServices

''' <summary>
''' Funzioni generiche
''' </summary>
''' <remarks></remarks>
Public Module ndFunzioniUtili
    ' Caratteri utili al calcolo del codice fiscale
    Private Alfabeto As String = "abcdefghijklmnopqrstuvwxyz"
    Private Numeri As String = "0123456789"

    ''' <summary>
    ''' Verifica la validita della stringa fornita come Partita Iva Italiana
    ''' </summary>
    ''' <param name="PIva">Stringa da verificare come Partita Iva</param>
    ''' <returns>
    ''' True: stringa valida;
    ''' False; Stringa non valida
    ''' </returns>
    ''' <remarks>
    ''' Link: http://www.verificaformale.it/staticpage.php?stp=115
    ''' </remarks>
    Public Function ndIsPartitaIvaValida(PIva As String) As Boolean
        Dim i As Integer
        Dim somma As Integer
        Dim sommaT As Integer

        ' La Partita Iva deve avere 11 cifre ...
        If PIva.Length <> 11 Then Return False

        somma = 0
        sommaT = 0
        ' Indexes 0, 2, 4, 6 and 8 (the 1st, 3rd, ... 9th digits) are added as they are. Any
        ' non-digit rejects the whole number.
        For i = 0 To 9 Step 2
            If Char.IsDigit(PIva(i)) Then
                sommaT = sommaT + Val(PIva(i))
            Else
                Return False
            End If
        Next i

        ' Indexes 1, 3, 5, 7 and 9 are doubled, and the two digits of the product are added. For
        ' example, 7 gives 14, which adds 1 + 4 = 5. A digit of 0 to 4 adds just its double.
        For i = 1 To 9 Step 2
            If Char.IsDigit(PIva(i)) Then
                somma = Val(PIva(i))
                somma = somma * 2
                sommaT = sommaT + (somma \ 10 + somma Mod 10)
            Else
                Return False
            End If
        Next i

        ' Valore da 0 a 9: la differenza col multiplo di 10 superiore
        sommaT = (10 - sommaT Mod 10) Mod 10

        ' The check digit is the last character. With a total of 37 it must be 3. With a total of
        ' 40 it must be 0, because of the outer Mod 10.
        Return Char.IsDigit(PIva(10)) AndAlso Val(PIva(10)) = sommaT
    End Function

    ''' <summary>
    ''' Verifica la validita della stringa fornita come Codice Fiscale Italiano
    ''' </summary>
    ''' <param name="CF">Stringa da verificare come Codice Fiscale</param>
    ''' <param name="consideraValidoSePartitaIva">Se il codice fiscale è una partita iva indica se è valido o non valido</param>
    ''' <returns>
    ''' True: Stringa valida
    ''' False: Stringa non valida
    ''' </returns>
    ''' <remarks>
    ''' Link: http://www.verificaformale.it/staticpage.php?stp=114 
    ''' </remarks>
    Public Function ndIsCodiceFiscaleValido(CF As String, consideraValidoSePartitaIva As Boolean) As Boolean
        ' Posizioni dei caratteri alfabetici e numerici
        Dim Sdisparituno As Integer() = {1, 2, 3, 4, 5, 6, 9, 12, 16}
        Dim Sdispariaa As Integer() = {7, 8, 10, 11, 13, 14, 15}
        Dim i As Integer
        Dim appo As Integer

        ' Lowercasing is required because Alfabeto and every case in ValoreDispari are lowercase.
        ' A Nothing input throws here.
        CF = CF.ToLower

        ' Verifica se è una partita iva ...
        If CF.Length = 11 Then
            ' Any 11-character input is judged only as a VAT number. The lowercasing above leaves
            ' digits unchanged.
            Return consideraValidoSePartitaIva AndAlso ndIsPartitaIvaValida(CF)
        End If

        ' Deve essere un codice fiscale: 16 caratteri
        If CF.Length <> 16 Then Return False

        ' Controlli di forma
        For Each i In Sdisparituno
            ' The positions in these arrays are 1-based, hence the i - 1. After both loops, every
            ' character is a known letter or digit, so ValoreDispari never gets a character
            ' without a case.
            If Alfabeto.ndContains(CChar(CF.Substring(i - 1, 1))) = False Then Return False
        Next i

        For Each i In Sdispariaa
            If Numeri.ndContains(CChar(CF.Substring(i - 1, 1))) = False Then Return False
        Next i

        appo = 0
        ' Even indexes are the 1st, 3rd, ... 15th characters. The 16th character, the check
        ' letter, is excluded from both sums.
        For i = 0 To 14 Step 2
            appo = appo + ValoreDispari(CF(i))
        Next

        For i = 1 To 14 Step 2
            appo = appo + ValorePari(CF(i))
        Next

        ' Se il modulo 26 coincide con il 16° carattere del CF risulta valido
        appo = appo Mod 26

        ' The remainder 0 to 25 maps to a letter: 0 is "a" and 1 is "b". A total of 53 gives 53
        ' Mod 26 = 1, so the check letter must be "b".
        Return CF(15) = Alfabeto(appo)
    End Function

    ''' <summary>
    ''' Restituice il valore del singolo carattere nella posizione dispari di un Codice Fiscale
    ''' </summary>
    ''' <param name="car">Carattere</param>
    ''' <returns>Valore corrispondente</returns>
    ''' <remarks></remarks>
    Private Function ValoreDispari(ByVal car As Char) As Integer
        Select Case car
            Case "0"c, "a"c
                Return 1
            Case "1"c, "b"c
                Return 0
            Case "2"c, "c"c
                Return 5
            Case "3"c, "d"c
                Return 7
            Case "4"c, "e"c
                Return 9
            Case "5"c, "f"c
                Return 13
            Case "6"c, "g"c
                Return 15
            Case "7"c, "h"c
                Return 17
            Case "8"c, "i"c
                Return 19
            Case "9"c, "j"c
                Return 21
            Case "k"c
                Return 2
            Case "l"c
                Return 4
            Case "m"c
                Return 18
            Case "n"c
                Return 20
            Case "o"c
                Return 11
            Case "p"c
                Return 3
            Case "q"c
                Return 6
            Case "r"c
                Return 8
            Case "s"c
                Return 12
            Case "t"c
                Return 14
            Case "u"c
                Return 16
            Case "v"c
                Return 10
            Case "w"c
                Return 22
            Case "x"c
                Return 25
            Case "y"c
                Return 24
            Case "z"c
                Return 23
        End Select
    End Function

    ''' <summary>
    ''' Restituice il valore del singolo carattere nella posizione pari di un Codice Fiscale
    ''' </summary>
    ''' <param name="car">Carattere</param>
    ''' <returns>Valore corrispondente</returns>
    ''' <remarks></remarks>
    Private Function ValorePari(ByVal car As Char) As Integer
        If Char.IsDigit(car) Then
            ' In even positions a digit and its letter of the same rank are worth the same: "0"
            ' and "a" are 0, and "9" and "j" are 9.
            Return Numeri.IndexOf(car)
        Else
            Return Alfabeto.IndexOf(car)
        End If
    End Function
End Module

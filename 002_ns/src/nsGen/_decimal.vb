Namespace nsGen
Public Module _decimal
#Region "ndDivide"
    ''' <summary>
    ''' Pairs the fraction dropped by Math.Floor with the index of its part, so the parts keep their
    ''' place after the sort.
    ''' </summary>
    Private Class clsDec
        Public dec As Decimal
        Public indice As Integer

        Public Sub New(ByVal dec As Decimal, ByVal indice As Integer)
            Me.dec = dec
            Me.indice = indice
        End Sub
    End Class

    Private Class clsComparer
        Implements IComparer(Of clsDec)

        ''' <summary>
        ''' Sorts in descending order of dropped fraction, so the parts that lost the most to
        ''' Math.Floor come first.
        ''' </summary>
        Public Function Compare(ByVal x As clsDec, ByVal y As clsDec) As Integer Implements System.Collections.Generic.IComparer(Of clsDec).Compare
            If x.dec > y.dec Then
                Return -1
            ElseIf x.dec < y.dec Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class

    ''' <summary>
    ''' Divide il valore tot in base ai pesi presenti in frazPar(). La somma dei valori restituiti come risultato è esattamente uguale a tot
    ''' </summary>
    ''' <param name="tot">Valore da dividere</param>
    ''' <param name="frazPar">Pesi in base a cui viene diviso tot</param>
    ''' <param name="nDecimali">Numero di decimali che deve avere ogni elemento del risultato</param>
    <Obsolete("ndDivide", True)>
    Public Function fnDivide(ByVal tot As Decimal, ByVal nDecimali As Integer, ByVal ParamArray frazPar() As Decimal) As Decimal()
        Dim somma As Decimal
        Dim decimali() As clsDec
        Dim frazionari() As Decimal
        Dim totAssegnato As Decimal
        Dim resto As Long
        Dim vals() As Decimal
        Dim frazPart As Decimal
        Dim k As Integer

        ' A zero total returns all zeros, one per weight, before nDecimali is checked.
        If tot = 0 Then
            ReDim vals(frazPar.Length - 1)

            Return vals
        End If

        ' Scale factor: with nDecimali = 2 it is 100, and all the work below is done in whole
        ' hundredths.
        totAssegnato = 10 ^ nDecimali

        ' Rejects a total finer than nDecimali. For example, 1.005 with 2 decimals gives 100.5,
        ' which is not whole, so it throws.
        If Decimal.Truncate(tot * totAssegnato) <> tot * totAssegnato Then
            Throw New Exception("Il valore tot ha più decimali di quelli specificati in nDecimali")
        End If

        ReDim frazionari(frazPar.Length - 1)
        ReDim vals(frazPar.Length - 1)
        ReDim decimali(frazPar.Length - 1)

        'Calcola la somma delle frazioni
        For k = 0 To frazPar.Length - 1
            somma = somma + frazPar(k)
        Next

        ' Weights that sum to zero would make the division below throw DivideByZeroException, so
        ' the call goes to ndDivide with one part per weight instead.
        If somma = 0 Then
            Return ndDivide(tot, nDecimali, frazPar.Length)
        End If

        'Calcolo totAssegnato * tot
        resto = Convert.ToInt64(tot * totAssegnato)

        'Calcolo delle frazioni
        For k = 0 To frazPar.Length - 1
            frazionari(k) = frazPar(k) / somma
            ' Example: tot 10, nDecimali 2, weights 1 and 2. The parts are 333.33 and 666.67
            ' hundredths. They floor to 333 and 666, which leaves resto = 1000 - 999 = 1.
            frazPart = tot * frazionari(k) * totAssegnato
            vals(k) = Math.Floor(frazPart)
            resto = resto - Convert.ToInt64(vals(k))
            decimali(k) = New clsDec(frazPart - vals(k), k)
        Next

        ' The extra units go to the largest dropped fractions. In the example, part 1 gets the
        ' extra unit, giving 3.33 and 6.67. Array.Sort is not stable, so when fractions are equal
        ' the part that gets the unit is not fixed.
        Array.Sort(decimali, New clsComparer())

        ' Each of the first resto parts in sorted order gets one unit, so the sum comes back to
        ' exactly tot.
        For k = 0 To resto - 1
            vals(decimali(k).indice) = vals(decimali(k).indice) + 1
        Next

        For k = 0 To vals.Length - 1
            vals(k) = vals(k) / totAssegnato
        Next

        Return vals
    End Function

    ''' <summary>
    ''' Divide il valore tot in nParti uguali. La somma dei valori restituiti come risultato è esattamente uguale a tot
    ''' </summary>
    ''' <param name="tot">Valore da dividere</param>
    ''' <param name="nDecimali">Numero di decimali che deve avere ogni elemento del risultato</param>
    ''' <param name="nParti">Numero di parti in cui viene diviso tot</param>
    <Obsolete("ndDivide", False)>
    Public Function fnDivide(ByVal tot As Decimal, ByVal nDecimali As Integer, ByVal nParti As Integer) As Decimal()
        Dim decimali() As clsDec
        Dim frazionari() As Decimal
        Dim totAssegnato As Decimal
        Dim resto As Long
        Dim vals() As Decimal
        Dim frazPart As Decimal
        Dim k As Integer

        If tot = 0 Then
            ReDim vals(nParti - 1)

            Return vals
        End If

        totAssegnato = 10 ^ nDecimali

        If Decimal.Truncate(tot * totAssegnato) <> tot * totAssegnato Then
            Throw New Exception("Il valore tot ha più decimali di quelli specificati in nDecimali")
        End If

        ReDim frazionari(nParti - 1)
        ReDim vals(nParti - 1)
        ReDim decimali(nParti - 1)

        'Calcolo totAssegnato * tot
        resto = Convert.ToInt64(tot * totAssegnato)

        'Calcolo delle frazioni
        For k = 0 To nParti - 1
            frazionari(k) = 1D / nParti
            frazPart = tot * frazionari(k) * totAssegnato
            vals(k) = Math.Floor(frazPart)
            resto = resto - Convert.ToInt64(vals(k))
            decimali(k) = New clsDec(frazPart - vals(k), k)
        Next

        ' Here the leftover units go to the earliest parts by index. For example, 10 in 3 parts
        ' with 2 decimals gives 3.34, 3.33, 3.33.
        For k = 0 To resto - 1
            vals(k) = vals(k) + 1
        Next

        For k = 0 To vals.Length - 1
            vals(k) = vals(k) / totAssegnato
        Next

        Return vals
    End Function
#End Region
End Module
End Namespace

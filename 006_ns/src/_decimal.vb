Public Module _decimal


#Region "Public"
    ''' <summary>
    ''' Divide il valore tot in base ai valore presenti in fraz senza perdita dei decimali
    ''' N.B. VEDI ESEMPIO ndDivideTest in Modulo Test
    ''' </summary>
    ''' <param name="tot">Valore da dividere es 10.01</param>
    ''' <param name="nDecimali">Numero di decimali desiderati es. 2 </param>
    ''' <param name="frazPar">Parti con cui deve essere diviso il numero tot es 2.343 , 78, 98 </param>
    ''' <returns>Ritorna un array delle stesse dimensione e nella medesima posizione delle frazioni rispetto al vettore in input. 
    ''' La somma di ogni elemento dell'array in uscita è uguale a tot</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndDivide(ByVal tot As Decimal, ByVal nDecimali As Integer, ByVal ParamArray frazPar() As Decimal) As Decimal()
        If tot = 0 Then Return New Decimal(frazPar.Length - 1) {}

        Dim denomin As Decimal = New Decimal(System.Math.Pow(10, nDecimali))

        If Decimal.Truncate(tot * denomin) <> (tot * denomin) Then Throw New Exception("Il valore tot ha più decimali di quelli specificati in nDecimali")

        Dim fraz(frazPar.Length - 1) As Decimal

        Dim partTotFloor(frazPar.Length - 1) As Decimal
        Dim arrCls(frazPar.Length - 1) As clsDec
        Dim i As Integer

        'Trovo la fraz sommando frazPar
        Dim fraz2 As Decimal
        For i = 0 To frazPar.Length - 1
            fraz2 += frazPar(i)
        Next
        If fraz2 = 0 Then Return ndDivide(tot, nDecimali, frazPar.Length)

        Dim numPartIntere As Long = tot * denomin
        Dim partTot As Decimal

        'Calcolo l'array per trovare ogni frazione di tot
        For i = 0 To frazPar.Length - 1
            fraz(i) = frazPar(i) / fraz2
            partTot = tot * fraz(i) * denomin
            partTotFloor(i) = Math.Floor(partTot)

            numPartIntere -= CLng(partTotFloor(i))
            arrCls(i) = New clsDec(partTot - partTotFloor(i), i)
        Next

        'Ordino
        Array.Sort(arrCls, New clsComparer)

        For i = 0 To numPartIntere - 1
            partTotFloor(arrCls(i).indice) += 1
        Next


        For i = 0 To partTotFloor.Length - 1
            partTotFloor(i) = partTotFloor(i) / denomin
        Next

        Return partTotFloor
    End Function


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

        Public Function Compare(ByVal x As clsDec, ByVal y As clsDec) As Integer Implements IComparer(Of clsDec).Compare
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
    ''' Divide il valore tot in nParti uguali
    ''' N.B. VEDI ESEMPIO ndDivideTest in Modulo Test
    ''' </summary>
    ''' <param name="tot"> Valore da dividere es 10.01</param>
    ''' <param name="nDecimali"> Numero di decimali massimi del risultato es. 2 </param>
    ''' <param name="nParti"> Parti con cui deve essere diviso il numero tot es 9 </param>
    ''' <returns>Ritorna un vettore con le sue posizioni contenenti i vari risultati ottenuti </returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndDivide(ByVal tot As Decimal, ByVal nDecimali As Integer, ByVal nParti As Integer) As Decimal()
        If tot = 0 Then Return New Decimal(nParti - 1) {}
        Dim denomin As Decimal = New Decimal(System.Math.Pow(10, nDecimali))
        If Decimal.Truncate(tot * denomin) <> (tot * denomin) Then Throw New Exception("Il valore tot ha più decimali di quelli specificati in nDecimali")

        Dim fraz(nParti - 1) As Decimal
        Dim partTotFloor(nParti - 1) As Decimal
        Dim arrCls(nParti - 1) As clsDec
        Dim i As Integer

        Dim numPartIntere As Long = tot * denomin

        Dim partTot As Decimal
        For i = 0 To nParti - 1
            fraz(i) = 1D / nParti
            partTot = tot * fraz(i) * denomin
            partTotFloor(i) = Math.Floor(partTot)

            numPartIntere -= CLng(partTotFloor(i))
            arrCls(i) = New clsDec(partTot - partTotFloor(i), i)
        Next
        For i = 0 To numPartIntere - 1
            partTotFloor(i) += 1
        Next


        For i = 0 To partTotFloor.Length - 1
            partTotFloor(i) = partTotFloor(i) / denomin
        Next

        Return partTotFloor
    End Function

    ''' <summary>
    ''' Metodo che ritorna true se il valore è compreso tra min e max (È comprensivo, quindi se i valori di min e max
    ''' coincidono con value allora verrà ritornato true)
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndBetween(ByVal value As Decimal, min As Decimal, ByVal max As Decimal) As Boolean
        If value < min OrElse value > max Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

End Module

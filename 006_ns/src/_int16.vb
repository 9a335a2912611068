Public Module _int16


#Region "Public"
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
    Public Function ndBetween(ByVal value As Int16, ByVal min As Int16, ByVal max As Int16) As Boolean
        If value < min OrElse value > max Then
            Return False
        Else
            Return True
        End If
    End Function


#End Region

End Module

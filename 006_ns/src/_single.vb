Public Module _single

    ''' <summary>
    ''' Verifica se il valore è compreso tra min e max (estremi inclusi)
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndBetween(value As Single, min As Single, max As Single) As Boolean
        ' Both ends are included. If min is greater than max, or any argument is NaN, the result
        ' is False.
        If value >= min AndAlso value <= max Then
            Return True
        End If
        Return False
    End Function

End Module

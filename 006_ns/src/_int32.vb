Public Module _int32


#Region "Public"
    ''' <summary>
    ''' Convetti un numero specificato in formato OA (Esempio 20091025 = 25-10-2009) in DateTime
    ''' </summary>
    ''' <param name="data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndToDate(ByVal data As Int32) As DateTime
        Dim d As New DateTime(data \ 10000, data \ 100 Mod 100, data Mod 100)
        Return d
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
    Public Function ndBetween(ByVal value As Int32, ByVal min As Int32, ByVal max As Int32) As Boolean
        If value < min OrElse value > max Then
            Return False
        Else
            Return True
        End If
    End Function


#End Region

End Module

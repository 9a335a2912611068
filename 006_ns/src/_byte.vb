Imports System.Runtime.CompilerServices

Public Module _byte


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
    <Extension()> _
    Public Function ndBetween(ByVal value As Byte, ByVal min As Byte, ByVal max As Byte) As Boolean
        If value >= min AndAlso value <= max Then Return True
        Return False
    End Function
#End Region

End Module

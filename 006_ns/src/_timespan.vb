Public Module _timespan

    ''' <summary>
    ''' Conversione di un TimeSpan in una data
    ''' </summary>
    ''' <param name="t"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndToDate(t As TimeSpan) As DateTime
        ' Ticks count from 1 January of year 1, so 1h30 gives 0001-01-01 01:30. A negative span
        ' throws ArgumentOutOfRangeException.
        Dim d As New DateTime(t.Ticks)
        Return d
    End Function

End Module

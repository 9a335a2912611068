Public Module _date


#Region "Public"

    ''' <summary>
    ''' Confronta due "range" e ritorna la quantità di tempo condivisa
    ''' </summary>
    ''' <param name="dataInizio1">Data d'inizio dell'intervallo 1 (Inclusa)</param>
    ''' <param name="dataFine1">Data di fine dell'intevallo 1 (inclusa)</param>
    ''' <param name="dataInizio2">Data d'inizio dell'intervallo 2 (Inclusa)</param>
    ''' <param name="dataFine2">Data di fine dell'intevallo 2 (inclusa)</param>
    ''' <param name="interval">Intervallo in cui sarà calcolato il periodo condiviso</param>
    ''' <returns>Valore maggiore di 0 se i periodi collidono</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndOverlap(ByVal dataInizio1 As DateTime, ByVal dataFine1 As DateTime, ByVal dataInizio2 As DateTime, ByVal dataFine2 As DateTime, ByVal interval As Microsoft.VisualBasic.DateInterval) As Long

        If dataInizio1 > dataFine1 OrElse dataInizio2 > dataFine2 Then
            Throw New Exception("La data di inizio deve essere minore/uguale alla data di fine")
        End If

        '12/1-4/1  +  12/2-4/3
        'Controllo sovrapposizione
        If dataFine1 < dataInizio2 OrElse dataInizio1 > dataFine2 Then Return 0

        'Controllo se uno è incluso nell'altro
        If dataInizio1 >= dataInizio2 AndAlso dataFine1 <= dataFine2 Then
            Return Microsoft.VisualBasic.DateDiff(interval, dataInizio1, dataFine1) + 1
        End If

        If dataInizio1 <= dataInizio2 AndAlso dataFine1 >= dataFine2 Then
            Return Microsoft.VisualBasic.DateDiff(interval, dataInizio2, dataFine2) + 1
        End If

        'Calcolo quelli collidono
        If dataInizio1 < dataInizio2 Then
            Return Microsoft.VisualBasic.DateDiff(interval, dataInizio2, dataFine1) + 1
        Else
            Return Microsoft.VisualBasic.DateDiff(interval, dataInizio1, dataFine2) + 1
        End If
    End Function

    ''' <summary>
    ''' Il metodo ritorna il lunedi della settimana della data. Quindi se il parametro è domenica ritorna il giorno di 6 giorni precedenti.
    ''' Se il parametro è lunedi allora ritorna il parametro stesso
    ''' </summary>
    ''' <param name="data">[DateTime] Qualsiasi data del "Range"</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndGetPreviousMonday(ByVal data As Date) As Date
        If data.DayOfWeek = DayOfWeek.Sunday Then
            Return data.AddDays(-6)
        Else
            Return data.AddDays(-data.DayOfWeek + 1)
        End If
    End Function
    ''' <summary>
    ''' Ritorna l'ultima data possibile del mese
    ''' </summary>
    ''' <param name="data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndGetEndMonth(ByVal data As Date) As Date
        Dim d As New DateTime(data.Year, data.Month, 1)
        d = d.AddMonths(1).AddDays(-1)
        Return d
    End Function
    ''' <summary>
    ''' Calcola la settimana a partire dall'anno
    ''' </summary>
    ''' <param name="data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndGetYearWeek(ByVal data As Date) As Integer
        Dim iSettimana As Integer = DatePart(DateInterval.WeekOfYear, data, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFullWeek)

        If data.Month = 1 AndAlso iSettimana > 40 Then
            'Gennaio con settimana di fine anno
            Return (data.Year - 1) * 100 + iSettimana

        Else
            Return (data.Year) * 100 + iSettimana
        End If

    End Function
#End Region

End Module

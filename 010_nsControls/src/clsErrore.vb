''' <summary>Errore di un controllo associato.</summary>
Public Class clsErrore
    Public tipo As enTipoErrore
    Public descr As String

    ''' <summary>
    ''' Both fields are kept as passed, without any check.
    ''' </summary>
    Public Sub New(ByVal tipo As enTipoErrore, ByVal descr As String)
        Me.tipo = tipo
        Me.descr = descr
    End Sub
End Class

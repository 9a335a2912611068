Public Module _datarow

    Enum enTipoConfronto
        campiDaControllare
        campiDaEscludere
    End Enum

    ''' <summary>
    ''' Verifica se un datarow è uguale ad un altro
    ''' </summary>
    ''' <param name="dr"></param>
    ''' <param name="dr2"></param>
    ''' <param name="tipoConfronto"></param>
    ''' <param name="lstCampi"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Function ndIsEqual(dr As DataRow,
                        dr2 As DataRow,
                        tipoConfronto As enTipoConfronto,
                        ParamArray lstCampi() As String) As Boolean
        Select Case tipoConfronto
            Case enTipoConfronto.campiDaControllare
                For Each c In lstCampi
                    ' Strings compare without regard to case. Each column pair must hold the same
                    ' type, as _object.ndIsEqual requires. An empty lstCampi gives True.
                    If Not _object.ndIsEqual(dr.Item(c), dr2.Item(c), True) Then
                        Return False
                    End If
                Next
            Case enTipoConfronto.campiDaEscludere
                ' Columns are taken from dr, and dr2 must have each one or Item throws.
                For Each c As DataColumn In dr.Table.Columns
                    If Not lstCampi.Contains(c.ColumnName, New ndGen.clsCaseInsensitiveEqualityComparer) Then
                        If Not _object.ndIsEqual(dr.Item(c.ColumnName), dr2.Item(c.ColumnName), True) Then
                            Return False
                        End If
                    End If
                Next
            Case Else
                Throw New Exception("Valore non ammesso")
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Copia i dati di un DataRow in un altro
    ''' </summary>
    ''' <param name="dr"></param>
    ''' <param name="drSrc"></param>
    ''' <param name="lstCampiDaEscludere"></param>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Sub ndCopyFrom(dr As DataRow, drSrc As DataRow, ParamArray lstCampiDaEscludere() As String)
        ' Walks the destination columns, so drSrc needs every column that is not excluded.
        For Each c As DataColumn In dr.Table.Columns
            If Not lstCampiDaEscludere.Contains(c.ColumnName, New ndGen.clsCaseInsensitiveEqualityComparer) Then
                dr.Item(c.ColumnName) = drSrc.Item(c.ColumnName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copi i campi detto avviene scegliendo un match tra i nomi dei campi dell'origine e quelli della destinazione
    ''' </summary>
    ''' <param name="dr"></param>
    ''' <param name="drSrc"></param>
    ''' <param name="lstMapping"></param>
    ''' <param name="lstCampiDaEscludere"></param>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Sub ndCopyFrom(dr As DataRow, drSrc As DataRow,
                   lstMapping As Generic.Dictionary(Of String, String),
                   lstCampiDaEscludere As Generic.List(Of String))
        ' Walks the source columns. The mapping gives the destination name, otherwise the same
        ' name is used, and that column must exist in dr.
        For Each c As DataColumn In drSrc.Table.Columns
            If lstCampiDaEscludere.Contains(c.ColumnName, New ndGen.clsCaseInsensitiveEqualityComparer) Then
            Else
                Dim nomeIstanza = ""
                If Not lstMapping.TryGetValue(c.ColumnName, nomeIstanza) Then
                    dr.Item(c.ColumnName) = drSrc.Item(c.ColumnName)
                Else
                    dr.Item(nomeIstanza) = drSrc.Item(c.ColumnName)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Somma campi numerici in base ai dati della lista passata come parametro
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="lst"></param>
    ''' <param name="fieldName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ndSum(Of T)(lst As Generic.IEnumerable(Of DataRow), fieldName As String) As T
        ' Starts at T's default value, so an empty list returns 0 for numeric types.
        Dim res As T
        For I As Integer = 0 To lst.Count - 1
            res += lst(I).Item(fieldName)
        Next
        Return res
    End Function
End Module

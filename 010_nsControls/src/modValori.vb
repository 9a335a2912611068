Imports System.Globalization

''' <summary>
''' Conversioni tra il testo mostrato nei controlli e i valori delle colonne. Il programma è italiano:
''' virgola decimale e date gg/mm/aaaa qualunque sia la cultura della macchina.
''' </summary>
Friend Module modValori

    Friend ReadOnly cultura As CultureInfo = CultureInfo.GetCultureInfo("it-IT")

    Friend Function fnIsVuoto(ByVal v As Object) As Boolean
        Return v Is Nothing OrElse IsDBNull(v) OrElse (TypeOf v Is String AndAlso CStr(v) = "")
    End Function

    ''' <summary>Valore da mostrare: "" per DBNull, date gg/mm/aaaa (con l'ora se c'è), numeri con la virgola.</summary>
    Friend Function fnFormat(ByVal v As Object) As String
        If v Is Nothing OrElse IsDBNull(v) Then Return ""
        If TypeOf v Is Date Then
            Dim d As Date = CDate(v)
            If d.TimeOfDay = TimeSpan.Zero Then Return d.ToString("dd/MM/yyyy", cultura)
            Return d.ToString("dd/MM/yyyy HH:mm", cultura)
        End If
        If TypeOf v Is Byte() Then Return ""
        If TypeOf v Is IFormattable Then Return DirectCast(v, IFormattable).ToString(Nothing, cultura)
        Return v.ToString
    End Function

    ''' <summary>
    ''' Converte v (testo digitato o valore qualsiasi) nel tipo della colonna; vuoto dà DBNull.
    ''' Torna False se il valore non è convertibile.
    ''' </summary>
    Friend Function fnConverti(ByVal v As Object, ByVal tipo As Type, ByRef ris As Object) As Boolean
        ris = DBNull.Value
        If fnIsVuoto(v) Then Return True
        If tipo Is Nothing OrElse tipo Is GetType(Object) OrElse tipo.IsInstanceOfType(v) Then ris = v : Return True
        Try
            If TypeOf v Is String Then
                Dim s As String = CStr(v).Trim
                If s = "" Then Return True
                Select Case Type.GetTypeCode(tipo)
                    Case TypeCode.String : ris = CStr(v)
                    Case TypeCode.DateTime : ris = Date.Parse(s, cultura)
                    Case TypeCode.Boolean
                        Select Case s.ToLowerInvariant
                            Case "1", "true", "vero", "si", "sì", "s" : ris = True
                            Case "0", "false", "falso", "no", "n" : ris = False
                            Case Else : Return False
                        End Select
                    Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64,
                         TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                        ris = Convert.ChangeType(Long.Parse(s, NumberStyles.Integer Or NumberStyles.AllowThousands, cultura), tipo, cultura)
                    Case TypeCode.Decimal, TypeCode.Double, TypeCode.Single
                        ris = Convert.ChangeType(Decimal.Parse(s, NumberStyles.Number, cultura), tipo, cultura)
                    Case Else : ris = Convert.ChangeType(s, tipo, cultura)
                End Select
            ElseIf tipo Is GetType(String) Then
                ris = fnFormat(v)
            Else
                ris = Convert.ChangeType(v, tipo, cultura)
            End If
            Return True
        Catch ex As Exception
            ris = DBNull.Value
            Return False
        End Try
    End Function

    ''' <summary>Confronto di due valori di colonna (DBNull = Nothing, byte() per contenuto).</summary>
    Friend Function fnUguali(ByVal a As Object, ByVal b As Object) As Boolean
        Dim na As Boolean = a Is Nothing OrElse IsDBNull(a)
        Dim nb As Boolean = b Is Nothing OrElse IsDBNull(b)
        If na OrElse nb Then Return na = nb
        If TypeOf a Is Byte() AndAlso TypeOf b Is Byte() Then
            Return DirectCast(a, Byte()).SequenceEqual(DirectCast(b, Byte()))
        End If
        Return a.Equals(b)
    End Function

    ''' <summary>Testo per un'espressione DataTable (Select/RowFilter): stringa tra apici, numeri invariant.</summary>
    Friend Function fnLiteral(ByVal v As Object) As String
        If TypeOf v Is Date Then Return "#" & CDate(v).ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "#"
        If TypeOf v Is IFormattable Then Return DirectCast(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
        Return "'" & CStr(v).Replace("'", "''") & "'"
    End Function
End Module

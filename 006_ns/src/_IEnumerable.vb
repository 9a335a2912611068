Imports System.Text

Public Module _IEnumerable


#Region "Public"

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndContains(ByVal lst As IEnumerable(Of String), ByVal stringaDaCercare As String, Optional ByVal blnIgnoreCase As Boolean = True) As Boolean
        If IsNothing(lst) Then Return False
        Dim ndc As StringComparison = IIf(blnIgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)

        For Each s As String In lst
            If stringaDaCercare.Equals(s, ndc) Then Return True

        Next
        Return False

    End Function

    ''' <summary>
    ''' Metodo che ritorna una HashSet, che contiene solo elementi distinti della lista in input
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="lst"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndGetDistinctValue(Of T)(ByVal lst As IEnumerable(Of T)) As HashSet(Of T)
        Dim hs As New HashSet(Of T)
        For i As Integer = 0 To lst.Count - 1
            hs.Add(lst(i))
        Next
        Return hs
    End Function

    ''' <summary>
    ''' Ritorna la stringa tra parentesi
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndToString(Of T)(ByVal lst As IEnumerable(Of T)) As String
        Return ndToString(lst, "(", ")", ",")
    End Function
    ''' <summary>
    ''' Costruisce in una singola stringa, tutti i valori della list, separati dai parametri strInizio, strFine e strSeparatore
    ''' ES: strInizio="BEGIN', strFine="END" e strSeparatore="-" Dato un array di stringhe ritorna Begin1-stringa2-stringa3 end
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="lst"></param>
    ''' <param name="strInizio"></param>
    ''' <param name="strFine"></param>
    ''' <param name="strSeparatore"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndToString(Of T)(ByVal lst As IEnumerable(Of T), ByVal strInizio As String, ByVal strFine As String, ByVal strSeparatore As String) As String
        If IsNothing(lst) OrElse lst.Count = 0 Then Return ""
        Dim bu As New StringBuilder(strInizio, 1000)
        bu.Append(lst(0).ToString)
        For i As Integer = 1 To lst.Count - 1
            bu.Append(strSeparatore + lst(i).ToString)
        Next
        bu.Append(strFine)
        Return bu.ToString
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndToAutoCompleteStringCollection(ByVal l As IEnumerable(Of String)) As AutoCompleteStringCollection
        Dim cc As New AutoCompleteStringCollection
        cc.AddRange(l.ToArray)
        Return cc

    End Function
#End Region

End Module

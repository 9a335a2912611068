''' <summary>
''' Extension that reports whether a sequence holds a value, scanning in order and stopping at the
''' first equal element.
''' </summary>
Friend Module _IEquatable


#Region "Public"

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ndContains(Of T As IEquatable(Of T))(ByVal list As IEnumerable(Of T), ByVal valoreDaCercare As T) As Boolean
        ' A Nothing sequence yields False rather than an error.
        If IsNothing(list) Then Return False
        For Each elemento As T In list
            If elemento.Equals(valoreDaCercare) Then Return True

        Next
        Return False

    End Function

#End Region

End Module

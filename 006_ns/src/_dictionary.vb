''' <summary>
''' Adds two generic Dictionary helpers: one inserts a key or overwrites the value it already has,
''' and the other reads a key and falls back to a given default when the key is absent.
''' </summary>
Public Module _dictionary

    Public Sub ndAddOrSet(Of T1, T2)(ByVal lst As Dictionary(Of T1, T2), _
                                     ByVal key As T1, ByVal value As T2)

        If lst.ContainsKey(key) Then
            lst(key) = value
        Else
            lst.Add(key, value)
        End If

    End Sub

    Public Function ndGet(Of T1, T2)(ByVal lst As Dictionary(Of T1, T2), ByVal key As T1, ByVal defaultValue As T2) As T2

        If Not lst.TryGetValue(key, ndGet) Then
            ndGet = defaultValue
        End If

    End Function

End Module

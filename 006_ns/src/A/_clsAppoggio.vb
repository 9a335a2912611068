Imports System
Imports System.Collections.Generic
Namespace A
Public Module _clsAppoggio
    ''' <summary>
    ''' Tree node for grouped data rows: children in nodes, a back link in parent, and running
    ''' decimal totals keyed by name.
    ''' </summary>
    Public Class clsNodeDT
        Public nodes As New List(Of clsNodeDT)
        ''' <summary>
        ''' Set only on nodes that carry rows directly; lstDr_ throws on any node where it is still
        ''' Nothing.
        ''' </summary>
        Friend lstDr As List(Of Data.DataRow)
        Public parent As clsNodeDT
        Public value() As Object

        Private myLstTot As New Dictionary(Of String, Decimal)
        Public Sub New(parentNode As clsNodeDT)
            parent = parentNode
        End Sub
        ''' <summary>
        ''' Reading a key never stored returns 0, because TryGetValue leaves d at the Decimal
        ''' default; writing adds the key or overwrites it, so repeated keys never throw.
        ''' </summary>
        Default Public Property lstTot(key As String) As Decimal
            Get
                Dim d As Decimal = Nothing
                myLstTot.TryGetValue(key, d)
                Return d
            End Get
            Set(value As Decimal)
                If Not myLstTot.ContainsKey(key) Then
                    myLstTot.Add(key, value)
                Else
                    myLstTot(key) = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gives the node's own rows, or throws when this node has no row list assigned.
        ''' </summary>
        Public Function lstDr_() As List(Of Data.DataRow)
            If Not IsNothing(lstDr) Then Return lstDr

            Throw New Exception("lstDr_ non implementata per nodi di livello superiore")
        End Function
    End Class

    <Serializable()> _
    Public Class clsFileInfo
        Public nome As String
        Public dataUltimaModifica As DateTime

        Public Sub New(nome As String, dataUltimaModifica As DateTime)
            Me.nome = nome
            Me.dataUltimaModifica = dataUltimaModifica
        End Sub
    End Class
    <Serializable()> _
    Public Class clsCheckDiffRis
        Public ndFile As clsFileInfo
        Public ndDiff As ndEnum.enCheckDiff
        Public Sub New(file As clsFileInfo, diff As ndEnum.enCheckDiff)
            Me.ndFile = file
            Me.ndDiff = diff
        End Sub
    End Class
End Module

End Namespace

' Shared helper types. They are a tree node that groups data rows and keeps named decimal totals,
' a serializable record of a file's name and last-change time, and a file-listing helper built on
' ndIO.ndReadFolder. fnLeggiFile passes the caller's file and folder filters through to that
' reader and copies each result's name and time into a new clsFileInfo. clsFileSync is a remotable
' object whose listing field carries such a list.
Imports Welvevik.VB.Comments

Namespace nsAppoggio
Public Module _Appoggio
    Public k2() As Byte = New Byte(19) {}
    Public i2() As Byte = New Byte(31) {}

    ''' <summary>
    ''' Tree node: nodes holds the children, parent points back up and value holds the node's own
    ''' values; only nodes that were given lstDr carry rows.
    ''' </summary>
    Public Class clsNodeDT
        Public nodes As New List(Of clsNodeDT)
        Friend lstDr As List(Of Data.DataRow)
        Public parent As clsNodeDT
        Public value() As Object
        Public Sub New(parentNode As clsNodeDT)
            parent = parentNode
        End Sub
        ''' <summary>
        ''' A node whose lstDr was never set throws here instead of returning Nothing.
        ''' </summary>
        Public Function lstDr_() As List(Of Data.DataRow)
            If IsNothing(lstDr) = False Then
                Return lstDr
            Else
                Throw New Exception("lstDr_ non implementata per nodi di livello superiore")
            End If
        End Function
        Private myLstTot As New Dictionary(Of String, Decimal)
        ''' <summary>
        ''' Named totals per node. Reading a key that was never stored yields 0, because TryGetValue
        ''' leaves val at the Decimal default. Setting adds the key or overwrites it.
        ''' </summary>
        Default Public Property lstTot(key As String) As Decimal
            Get
                Dim val As Decimal
                myLstTot.TryGetValue(key, val)
                Return val
            End Get
            Set(ByVal value As Decimal)
                If myLstTot.ContainsKey(key) = False Then
                    myLstTot.Add(key, value)
                Else
                    myLstTot(key) = value
                End If
            End Set
        End Property


    End Class
    <Serializable, VBXmlComment("Classe utilizzata per memorizzare informazioni sui file (nome file, data ultima modifica)")> _
    Public Class clsFileInfo
        Public nome As String
        Public dataUltimaModifica As DateTime
        Public Sub New(nome As String, dataUltimaModifica As DateTime)
            Me.nome = nome
            Me.dataUltimaModifica = dataUltimaModifica
        End Sub
    End Class

    Public Delegate Function delLeggiFile(fi As IO.FileInfo, relativeFileName As String) As Boolean
    Public Delegate Function delLeggiCartella(di As IO.DirectoryInfo, relativePath As String) As Boolean
    Public Delegate Sub delTotaliDT(dr As Data.DataRow, node As clsNodeDT)

    ''' <summary>
    ''' The files of a folder and of its subfolders, named relative to it, that the filters accept.
    ''' </summary>
    Public Function fnLeggiFile(cartella As String, leggiFile As delLeggiFile, leggiCartella As delLeggiCartella) As List(Of clsFileInfo)
        Dim lst As New List(Of clsFileInfo)
        For Each fi In ndIO.ndReadFolder(cartella, Function(f, n) leggiFile(f, n), Function(d, n) leggiCartella(d, n))
            lst.Add(New clsFileInfo(fi.nome, fi.dataUltimaModifica))
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Published by the server for the client updater: the listing of its client-update folder.
    ''' </summary>
    Public Class clsFileSync
        Inherits MarshalByRefObject
        Public ReadOnly cartella As String
        Public listaFileOrigine As List(Of clsFileInfo)
        Public Sub New(cartella As String)
            Me.cartella = cartella
        End Sub
        ''' <summary>
        ''' Returning Nothing gives the remoted object an unlimited lease, so .NET Remoting does not
        ''' disconnect it when the default lifetime runs out.
        ''' </summary>
        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function
    End Class
End Module
End Namespace

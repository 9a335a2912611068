' Represents one database table by name and caches everything it learns about that table. newRow
' and newRowEx build empty tables from queries filtered by "where 1=0", which return only columns,
' and create detached rows shaped like them. lstCampi loads column metadata once from the
' connection's schema. lstTabFigli scans the database's table list for child tables. Each cache is
' built on first use and reused after that.
Imports ndGen.sviluppo
Imports ndGen
Imports ns.nsDB.clsMdbDb

Namespace nsDB
Public Class clsMdbTab
    ''' <summary>
    ''' Filled on the first newRow call and then reused. Rows from NewRow are not added to this
    ''' table.
    ''' </summary>
    Private _Dt As DataTable = Nothing
    Private myDb As clsMdbDb
    Private myLstCampi As Dictionary(Of String, clsField) = Nothing
    Private myName As String
    Private mydtEx As DataTable = Nothing ' tabella extra per inserimento/modifica con campi specifici
    Private myLstTabFigli As Dictionary(Of String, clsMdbTab) = Nothing

    Public Sub New(nome As String, db As clsMdbDb)
        myName = nome
        myDb = db
    End Sub

    Public ReadOnly Property name As String
        Get
            Return myName
        End Get
    End Property

    Public Function newRow() As DataRow

        If IsNothing(_Dt) Then
            ' The condition 1=0 matches no rows, so the result carries the table's columns with no
            ' data.
            _Dt = myDb.fnExeDT("select * from " & myName & " where 1=0")
            _Dt.TableName = myName
        End If
        Return _Dt.NewRow
    End Function

    Public Function newRowEx(blnFiglio As Boolean) As DataRow
        Dim strSql As String
        ' The extra table is built once. blnFiglio only counts on the first call, and later calls
        ' reuse whichever shape was built first.
        If IsNothing(mydtEx) Then
            strSql = ""
            If blnFiglio Then
                strSql = "select false as deleted, true as created, * from " & name & " where 1=0"
                mydtEx = myDb.fnExeDT(strSql)
                ' New rows start with deleted as 0 (false) and created as -1, the value VB and
                ' Access use for True.
                mydtEx.Columns("deleted").DefaultValue = 0
                mydtEx.Columns("created").DefaultValue = -1
            Else
                strSql = "select true as created, * from " & name & " where 1=0"
                mydtEx = myDb.fnExeDT(strSql)
                mydtEx.Columns("created").DefaultValue = -1
            End If

        End If
        Return mydtEx.NewRow

    End Function

    Public Function lstNomiCampi() As List(Of String)
        Dim lst As New List(Of String)
        ' Reading lstCampi loads the schema on first use.
        For Each sCampo As String In lstCampi.Keys
            lst.Add(sCampo)
        Next
        Return lst
    End Function

    Public Class clsField
        Public name As String
        Public nullable As Boolean
        Public dataType As OleDb.OleDbType
        Public numPrecision As Integer
        Public numScale As Integer
        Public maxLength As Integer
        ''' <summary>
        ''' -1 is passed to _object.nvl as the fallback for precision, scale and length.
        ''' </summary>
        Public Sub New(name As String, dataType As OleDb.OleDbType, nullable As Boolean, numPrecision As Object, numScale As Object, maxLength As Object)
            Me.name = name
            Me.dataType = dataType
            If nullable Then
                Me.nullable = True
            Else
                Me.nullable = False
            End If
            Me.numPrecision = _object.nvl(numPrecision, -1)
            Me.numScale = _object.nvl(numScale, -1)
            Me.maxLength = _object.nvl(maxLength, -1)
        End Sub

        Public Function getTypeCategory() As enTypeCategory
            Return ndTypeGest.getCategoryFromType(Me.dataType)
        End Function
    End Class

    ''' <summary>
    ''' The getter loads the columns only when none are cached. The setter replaces the cache
    ''' without reading the schema.
    ''' </summary>
    Public Property lstCampi As Dictionary(Of String, clsField)
        Get
            If IsNothing(myLstCampi) Then
                caricaListaCampi()
            End If
            Return myLstCampi
        End Get
        Set(value As Dictionary(Of String, clsField))
            myLstCampi = value
        End Set
    End Property

    Private Sub caricaListaCampi()
        ' Keys are column names. A repeated name would make Add throw.
        myLstCampi = New Dictionary(Of String, clsField)(New ndGen.clsCaseInsensitiveEqualityComparer)
        Dim dtTmp As DataTable
        Dim SchemaRows As New List(Of Object())
        Dim sTmp As String
        Dim campo As DataRow
        ' Columns restrictions are catalog, schema, table and column, so only this table's columns
        ' are returned.
        Dim restrictions = New String() {Nothing, Nothing, myName, Nothing}

        dtTmp = myDb._cn.GetSchema("Columns", restrictions)

        For Each campo In dtTmp.Rows
            sTmp = campo.Item("COLUMN_NAME")
            myLstCampi.Add(sTmp, New clsField(sTmp, CInt(campo.Item("DATA_TYPE")), CBool(campo.Item("IS_NULLABLE")), campo.Item("NUMERIC_PRECISION"), campo.Item("NUMERIC_SCALE"), campo.Item("CHARACTER_MAXIMUM_LENGTH")))
        Next
    End Sub

    ''' <summary>
    ''' Turns the nullable flag into the matching SQL column clause.
    ''' </summary>
    Private Function strNull(nullable As Boolean) As String
        If nullable Then
            Return "NULL"
        Else
            Return "NOT NULL"
        End If
    End Function

    Public Function lstTabFigli() As Dictionary(Of String, clsMdbTab)
        If IsNothing(myLstTabFigli) Then
            myLstTabFigli = New Dictionary(Of String, clsMdbTab)(New ndGen.clsCaseInsensitiveEqualityComparer)
            Dim sTmp As String

            ' A child table is named as the parent followed by "_" and a suffix.
            sTmp = name & "_"

            For Each t As clsMdbTab In myDb.lstTab.Values
                If t.name.StartsWith(sTmp, StringComparison.OrdinalIgnoreCase) Then
                    ' For parent "ordini" (length 6), "ordini_righe" has its last underscore at 6
                    ' and is kept. "ordini_righe_x" has it at 12 and is skipped, so only direct
                    ' children are listed.
                    If t.name.LastIndexOf("_") = name.Length Then
                        myLstTabFigli.Add(t.name, t)
                    End If
                End If
            Next
        End If
        Return myLstTabFigli
    End Function
End Class

End Namespace

Imports System.data.sqlclient
Imports Welvevik.VB.Comments
Namespace nsDB
<Serializable()>
<VBXmlComment("Classe utilizzata per memorizzare informazioni sulle tabelle di un database Sql Server")>
Public Class clsSqlTab
   Private _Dt As datatable = Nothing
   Private myDb As clsSqlDb
   Private myLstCampi As dictionary(Of String, clsField) = Nothing
   Private myName As String

   Sub New(ByVal nome As String, ByVal db As clsSqlDb)
      myName = nome
      myDb = db
   End Sub

   Public ReadOnly Property name As String
      Get
         Return myName
      End Get
   End Property
   ''' <summary>
   ''' The first call runs a "where 1=0" query, which returns the table's schema with no rows. Later
   ''' calls reuse that DataTable, and the rows it returns are not added to it.
   ''' </summary>
   Public Function newRow() As DataRow
      If IsNothing(_Dt) Then
         _Dt = myDb.fnExeDT("select * from " & myName & " where 1=0")
         _Dt.TableName = myName
      End If
      Return _Dt.NewRow
   End Function
   ''' <summary>
   ''' Copies the column names in the dictionary's key order. clsSqlRowCopy walks this list twice
   ''' and relies on both passes giving the same order.
   ''' </summary>
   Public Function lstNomiCampi() As List(Of String)
      Dim lst As New List(Of String)
      Dim s As String
      For Each s In lstCampi.Keys
         lst.Add(s)
      Next
      Return lst
   End Function
   ''' <summary>
   ''' Describes one column. A precision, scale or length passed as a null value is stored through
   ''' nvl with -1 as its fallback.
   ''' </summary>
   Public Class clsField
      Public name As String
      Public nullable As Boolean
      Public dataType As SqlDbType
      Public numPrecision As Integer
      Public numScale As Integer
      Public maxLength As Integer

      ''' <summary>
      ''' Only a value equal to "no", after trimming and ignoring case, marks the column
      ''' non-nullable. Any other text, including "YES", gives True.
      ''' </summary>
      Sub New(name As String, dataType As String, nullable As String, ByVal numPrecision As Object,
              ByVal numScale As Object, ByVal maxLength As Object)
         Me.name = name
         Me.dataType = clsSqlDb.fnSqlDbType(dataType)
         If nullable.Trim.Equals("no", StringComparison.OrdinalIgnoreCase) Then
            Me.nullable = False
         Else
            Me.nullable = True
         End If
         Me.numPrecision = nvl(numPrecision, -1)
         Me.numScale = nvl(numScale, -1)
         Me.maxLength = nvl(maxLength, -1)
      End Sub

      Public Function getTypeCategory() As enTypeCategory
         Return ndTypeGest.getCategoryFromType(dataType)
      End Function
   End Class
   ''' <summary>
   ''' The setter lets callers supply the column list directly. The getter queries the database only
   ''' when no list has been set.
   ''' </summary>
   Public Property lstCampi() As dictionary(Of String, clsField)
      Set(value As dictionary(Of String, clsField))
         myLstCampi = value
      End Set
      Get
         If IsNothing(myLstCampi) Then
            caricaListaCampi()
         End If
         Return myLstCampi
      End Get
   End Property

   ''' <summary>
   ''' Queries INFORMATION_SCHEMA.COLUMNS for the table name, limited to the schema that object_id
   ''' resolves for that name, and orders the rows by ordinal_position. A null name is sent as an
   ''' empty string. Keys compare without case, so "Nome" and "nome" find the same column.
   ''' </summary>
   Private Sub caricaListaCampi()
      Dim lstParametri As New List(Of Object())
      Dim p As Object()
      Dim c As String
      myLstCampi = New Dictionary(Of String, clsField)(New ndGen.clsCaseInsensitiveEqualityComparer)
      myDb.fnExeReader(lstParametri, "select Table_Name, Column_Name, data_type, is_nullable, numeric_precision, numeric_scale, character_maximum_length from Information_Schema.columns where table_name=@tableName and table_schema=object_schema_name(object_id(@tableName)) order by ordinal_position",
                       New SqlParameter() {New SqlParameter("@tableName", If(myName, String.Empty))})
      ' Each row follows the SELECT order: index 1 is the column name, and indexes 2 to 6 are the
      ' type, nullable flag, precision, scale and maximum length.
      For Each p In lstParametri
         c = p(1)
         myLstCampi.Add(c, New clsField(c, p(2), p(3), p(4), p(5), p(6)))
      Next
   End Sub

   ''' <summary>
   ''' Maps the flag to the DDL keyword, "NULL" or "NOT NULL".
   ''' </summary>
   Private Function strNull(ByVal nullable As Boolean) As String
      If nullable Then
         Return "NULL"
      Else
         Return "NOT NULL"
      End If
   End Function
End Class
End Namespace

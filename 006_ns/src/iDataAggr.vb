''' <summary>
''' Declares row counts and Decimal column sums, each optionally taking a filter column name and
''' value.
''' </summary>
Public Interface iDataAggr

    Function ndCount() As Integer

    ''' <summary>
    ''' Passing a Boolean value picks this overload, not the Object one below.
    ''' </summary>
    Function ndCount(ByVal filterColNameBoolean As String, ByVal filterColValue As Boolean) As Integer

    Function ndCount(ByVal filterColName As String, _
                     ByVal filterColValue As Object) As Integer

    Function ndSum(ByVal colName As String) As Decimal

    Function ndSum(ByVal colName As String, _
                   ByVal filterColNameBoolean As String, _
                   ByVal filterColValue As Boolean) As Decimal


End Interface

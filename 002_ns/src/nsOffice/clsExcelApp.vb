' Wraps an Excel application, either a private instance or one instance shared by all wrappers
' built with sharedExcelApplication set to True. isValid probes whether an instance still answers,
' so a shared Excel that has quit or died is replaced at the next shared construction. fnOpenXls
' returns workbook wrappers that keep a reference back to this wrapper.
Imports Microsoft
Imports Microsoft.Office.Interop

Namespace nsOffice
Public Class clsExcelApp
    Private Shared WithEvents _firstExcel As Excel.Application
    Private _base As Excel.Application

    Public Sub New(Optional sharedExcelApplication As Boolean = False)
        If Not sharedExcelApplication Then
            _base = New Excel.ApplicationClass
        Else
            ' The shared instance is reused only while isValid still reaches it; otherwise a new
            ' Excel process replaces it for this wrapper and for later shared ones.
            If IsNothing(_firstExcel) OrElse Not isValid(_firstExcel) Then _firstExcel = New Excel.ApplicationClass
            _base = _firstExcel
        End If
    End Sub

#Region "Proprietà"
    Public ReadOnly Property ndBase As Excel.Application
        Get
            Return _base
        End Get
    End Property

    Public Property ndVisible As Boolean
        Get
            Return _base.Visible
        End Get
        Set(value As Boolean)
            _base.Visible = value
        End Set
    End Property
#End Region

#Region "Metodi"
    Public Sub fnActivate()
        _base.Visible = True
    End Sub

    ''' <summary>
    ''' On the shared instance this quits Excel for every wrapper holding it, and the next shared
    ''' constructor then creates a new one.
    ''' </summary>
    Public Sub fnQuit()
        _base.Quit()
    End Sub

    Public Function isValid() As Boolean
        Return isValid(_base)
    End Function

    ''' <summary>
    ''' Returns True whenever reading Visible succeeds, whatever its value; a Nothing reference or a
    ''' read that throws gives False.
    ''' </summary>
    Public Function isValid(Excel As Excel.Application) As Boolean
        Dim bln As Boolean
        If IsNothing(Excel) Then
            bln = False
        Else
            Try
                bln = Excel.Visible
            Catch ex As Exception
                Return False
            End Try
            bln = True
        End If
        Return bln
    End Function

    Public Function fnOpenXls(nomeFile As String, Optional [readOnly] As Boolean = False) As clsExcelWorkbook
        Dim workbook As Excel.Workbook = ndBase.Workbooks.Open(nomeFile, [ReadOnly]:=[readOnly])
        Return New clsExcelWorkbook(Me, workbook)
    End Function
#End Region

End Class
End Namespace

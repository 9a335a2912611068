' Loads a PDF from bytes into a PDFLibNet wrapper and turns pages into bitmaps. It also passes
' page count and page navigation through to the wrapper. ndLoad must be called first, because
' every other member uses the wrapper it creates. ndGetImage sets the wrapper's current page,
' position and DPI, renders the page to a temporary window handle, then draws it into a new
' bitmap.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System

Public Class clsPdf

    Private _pdfWrapper As PDFLibNet.PDFWrapper
    Private Const RENDER_DPI As Integer = 72

    Public Sub ndLoad(pdf As Byte())
        ' A second load disposes the previous wrapper before replacing it.
        If _pdfWrapper IsNot Nothing Then _pdfWrapper.Dispose()
        _pdfWrapper = New PDFLibNet.PDFWrapper("")

        Dim ms As New System.IO.MemoryStream(pdf)
        _pdfWrapper.LoadPDF(ms)

    End Sub

    Public Function ndGetImage(pag As Integer) As System.Drawing.Image
        Return GetImageFromPDF(_pdfWrapper, pag, RENDER_DPI)
    End Function

    Public Function ndGetImage() As System.Drawing.Image
        Return (ndGetImage(ndCurrentPage))
    End Function

    ''' <summary>
    ''' Moves the wrapper to PageNumber and resets the scroll offset to 0,0. A DPI below 1 falls
    ''' back to 72. Returns Nothing when no document is loaded.
    ''' </summary>
    Private Function GetImageFromPDF(ByRef pdfDoc As PDFLibNet.PDFWrapper, ByVal PageNumber As Integer, Optional ByVal DPI As Integer = 72) As System.Drawing.Image
        Dim Image As System.Drawing.Image = Nothing
        If Not pdfDoc Is Nothing Then
            pdfDoc.CurrentPage = PageNumber
            pdfDoc.CurrentX = 0
            pdfDoc.CurrentY = 0
            If DPI < 1 Then DPI = RENDER_DPI
            pdfDoc.RenderDPI = DPI

            Dim pictureBox As New System.Windows.Forms.PictureBox
            ' The page is first rendered against the handle of a temporary PictureBox, which is
            ' disposed once Render has copied the page into a bitmap.
            pdfDoc.RenderPage(pictureBox.Handle)
            Image = Render(pdfDoc)
            pictureBox.Dispose()
        End If


        Return Image
    End Function

    Private Function Render(ByRef pdfDoc As PDFLibNet.PDFWrapper) As Bitmap
        If Not pdfDoc Is Nothing Then
            ' The bitmap takes the wrapper's page size, and ClientBounds covers that whole area,
            ' so the entire page is drawn from its top-left corner.
            Dim bmp As New System.Drawing.Bitmap(pdfDoc.PageWidth, pdfDoc.PageHeight)
            pdfDoc.ClientBounds = New System.Drawing.Rectangle(0, 0, pdfDoc.PageWidth, pdfDoc.PageHeight)
            Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            Using g
                Dim bmpHdc As IntPtr = g.GetHdc()
                pdfDoc.DrawPageHDC(bmpHdc)
                ' The device context must be released before the bitmap is returned and used.
                g.ReleaseHdc()
            End Using
            g.Dispose()
            Return bmp
        Else
            Return Nothing
        End If
    End Function

    ReadOnly Property ndPageCount() As Integer
        Get
            Return (_pdfWrapper.PageCount)
        End Get
    End Property

    Property ndCurrentPage() As Integer
        Get
            Return (_pdfWrapper.CurrentPage)
        End Get
        Set(value As Integer)
            _pdfWrapper.CurrentPage = value
        End Set
    End Property

    Public Sub ndNextPage()
        _pdfWrapper.NextPage()
    End Sub

    Public Sub ndPreviousPage()
        _pdfWrapper.PreviousPage()
    End Sub

End Class

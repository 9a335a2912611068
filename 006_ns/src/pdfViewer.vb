''' <summary>
''' Shows a PDF page as an image in the picture box pb, sizing that box to set the zoom and letting
''' a left-button drag scroll its parent. ndLoad passes the bytes to a clsPdf and raises evLoaded,
''' and a caller then shows a page with ndView. The page-turning methods move clsPdf, redraw the
''' page and raise evPageChanged. No zoom value is stored: ndZoom recomputes it from the box size
''' over the image size, so the zoom and fit methods work by resizing pb and need pb.Image to be
''' set.
''' </summary>
Public Class pdfViewer

    Public Event evLoaded()
    Public Event evPageChanged()
    Dim pdf As clsPdf
    Dim m_PanStartPoint As New Point

    Public Sub ndLoad(ByVal filePdf As Byte())
        pdf = New clsPdf
        pdf.ndLoad(filePdf)
        pb.Location = New Point(0, 0)
        pb.Size = Me.Size
        RaiseEvent evLoaded()
    End Sub

    Public Sub ndLoad(ByVal filePdf As String)
        Dim _filePdf As Byte() = System.IO.File.ReadAllBytes(filePdf)
        ndLoad(_filePdf)
    End Sub

    Public Sub ndView(ByVal page As Integer)
        Dim img As Image = pdf.ndGetImage(page)
        pb.Image = img
        ' pb.Image already holds the new page here, so this zoom is the old box size over the new
        ' page size, which keeps the previous zoom when both pages have the same size.
        Dim zoom As Single = ndZoom
        pb.Width = CInt(pb.Image.Width * zoom)
        pb.Height = CInt(pb.Image.Height * zoom)
    End Sub

    Public Sub ndNextPage()
        pdf.ndNextPage()
        ndView(pdf.ndCurrentPage)
        RaiseEvent evPageChanged()
    End Sub

    Public Sub ndPreviousPage()
        pdf.ndPreviousPage()
        ndView(pdf.ndCurrentPage)
        RaiseEvent evPageChanged()
    End Sub

    Public ReadOnly Property ndCurrentPage() As Integer
        Get
            Return pdf.ndCurrentPage
        End Get
    End Property

    Public ReadOnly Property ndPageCount() As Integer
        Get
            Return pdf.ndPageCount
        End Get
    End Property

    Public ReadOnly Property ndZoom() As Single
        Get
            ' The smaller ratio is the one that limits the box; for example, an 800x1000 image in
            ' a 400x500 box gives 0.5.
            Dim zoom1 As Single = pb.Width / pb.Image.Width
            Dim zoom2 As Single = pb.Height / pb.Image.Height
            Return Math.Min(zoom1, zoom2)
        End Get
    End Property

    Public Sub ndSetZoom(ByVal zoom As Single)
        Dim w As Single = pb.Image.Width * zoom
        Dim h As Single = pb.Image.Height * zoom
        pb.Size = New Size(CInt(w), CInt(h))
    End Sub

    Public Sub ndFitPage()
        If (IsNothing(pb.Image)) Then Exit Sub
        Dim zoom1 As Single = Me.Width / pb.Image.Width
        Dim zoom2 As Single = Me.Height / pb.Image.Height
        Dim zoom As Single = Math.Min(zoom1, zoom2)
        ndSetZoom(zoom)
    End Sub

    Public Sub ndFitWidth()
        If (IsNothing(pb.Image)) Then Exit Sub
        Dim w As Integer = Me.Width - SystemInformation.VerticalScrollBarWidth
        ' For example, a width of 820 and a 17-pixel scroll bar give w = 803, so an 800x1000 page
        ' gets h = 1004 after rounding, which keeps its aspect ratio.
        Dim h As Integer = w / pb.Image.Width * pb.Image.Height
        pb.SetBounds(0, 0, w, h)
    End Sub

    Private Sub pdfViewer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        pb.Location = New Point(0, 0)
    End Sub

    Private Sub picImage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb.MouseDown
        m_PanStartPoint = New Point(e.X, e.Y)
    End Sub

    Private Sub picImage_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb.MouseUp
        Cursor = Cursors.Default
    End Sub

    Private Sub picImage_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim dX As Integer = (m_PanStartPoint.X - e.X)
            Dim dY As Integer = (m_PanStartPoint.Y - e.Y)
            ' AutoScrollPosition reads back as negative, so subtracting it adds the current
            ' offset: if the view is scrolled 100 to the right (read as -100), a 20-pixel drag to
            ' the left gives dX = 20 and a new position of 120.
            sender.Parent.AutoScrollPosition = New Point(dX - sender.Parent.AutoScrollPosition.X, dY - sender.Parent.AutoScrollPosition.Y)
        End If
    End Sub

End Class

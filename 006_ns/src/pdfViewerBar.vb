''' <summary>
''' Provides a toolbar that drives a pdfViewer: its buttons call the viewer's page and zoom methods,
''' and the viewer's evLoaded and evPageChanged events rewrite the page label. Because the field is
''' declared WithEvents, assigning the pdfViewer property attaches these handlers, and a viewer must
''' be assigned before any button is clicked. ndInitialize builds the items in code and runs from
''' the constructor after InitializeComponent. Zoom in and zoom out multiply or divide the viewer's
''' current zoom by 1.25 rather than stepping through fixed levels.
''' </summary>
Public Class pdfViewerBar

    Private WithEvents _pdfViewer As pdfViewer

    Public Property pdfViewer() As pdfViewer
        Get
            Return _pdfViewer
        End Get
        Set(ByVal value As pdfViewer)
            ' Assigning a new viewer moves the event handlers from the old viewer to the new one,
            ' but the label does not change until the new viewer raises one of its events.
            _pdfViewer = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        'Questa chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()
        'Aggiungere le eventuali dichiarazioni di inizializzazione dopo la chiamata a InitializeComponent().
        ndInitialize()
    End Sub

    Private Sub ndInitialize()

        ' The resource manager reads each button image from this class's resources under the key
        ' "<name>.Image".
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(pdfViewerBar))
        Me.tsPrint = New System.Windows.Forms.ToolStripButton
        Me.tsPrevious = New System.Windows.Forms.ToolStripButton
        Me.tsPageLabel = New System.Windows.Forms.ToolStripLabel
        Me.tsNext = New System.Windows.Forms.ToolStripButton
        Me.tsZoomOut = New System.Windows.Forms.ToolStripButton
        Me.tsZoomIn = New System.Windows.Forms.ToolStripButton
        Me.tsFitPage = New System.Windows.Forms.ToolStripButton
        Me.tsFitWidth = New System.Windows.Forms.ToolStripButton
        ' Layout is held until ResumeLayout(False) at the end, so the strip is not laid out again
        ' after every property set, and False leaves the pending layout to run later.
        Me.SuspendLayout()

        '
        'tsPrint
        '
        Me.tsPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsPrint.Image = CType(resources.GetObject("tsPrint.Image"), System.Drawing.Image)
        Me.tsPrint.ImageTransparentColor = System.Drawing.Color.Black
        Me.tsPrint.Name = "tsPrint"
        Me.tsPrint.Size = New System.Drawing.Size(23, 22)
        Me.tsPrint.Text = "ToolStripButton1"
        Me.tsPrint.ToolTipText = "Print"
        ' The print button is created and added to the strip but kept hidden.
        Me.tsPrint.Visible = False
        '
        'tsPrevious
        '
        Me.tsPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsPrevious.Image = CType(resources.GetObject("tsPrevious.Image"), System.Drawing.Image)
        Me.tsPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsPrevious.Name = "tsPrevious"
        Me.tsPrevious.Size = New System.Drawing.Size(23, 22)
        Me.tsPrevious.Text = "ToolStripButton1"
        Me.tsPrevious.ToolTipText = "Previous Page"
        '
        'tsPageLabel
        '
        Me.tsPageLabel.Name = "tsPageLabel"
        Me.tsPageLabel.Size = New System.Drawing.Size(68, 22)
        ' This placeholder text stays until the viewer's first evLoaded rewrites it with the real
        ' page number and count.
        Me.tsPageLabel.Text = "Pagina 1 di 1"
        '
        'tsNext
        '
        Me.tsNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsNext.Image = CType(resources.GetObject("tsNext.Image"), System.Drawing.Image)
        Me.tsNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsNext.Name = "tsNext"
        Me.tsNext.Size = New System.Drawing.Size(23, 22)
        Me.tsNext.Text = "ToolStripButton2"
        Me.tsNext.ToolTipText = "Next Page"
        '
        'tsZoomOut
        '
        Me.tsZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsZoomOut.Image = CType(resources.GetObject("tsZoomOut.Image"), System.Drawing.Image)
        Me.tsZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsZoomOut.Name = "tsZoomOut"
        Me.tsZoomOut.Size = New System.Drawing.Size(23, 22)
        Me.tsZoomOut.Text = "ToolStripButton3"
        Me.tsZoomOut.ToolTipText = "Zoom Out"
        '
        'tsZoomIn
        '
        Me.tsZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsZoomIn.Image = CType(resources.GetObject("tsZoomIn.Image"), System.Drawing.Image)
        Me.tsZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsZoomIn.Name = "tsZoomIn"
        Me.tsZoomIn.Size = New System.Drawing.Size(23, 22)
        Me.tsZoomIn.Text = "ToolStripButton4"
        Me.tsZoomIn.ToolTipText = "Zoom In"
        '
        'tsFitPage
        '
        Me.tsFitPage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsFitPage.Image = CType(resources.GetObject("tsFitPage.Image"), System.Drawing.Image)
        Me.tsFitPage.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsFitPage.Name = "tsFitPage"
        Me.tsFitPage.Size = New System.Drawing.Size(23, 22)
        Me.tsFitPage.Text = "ToolStripButton4"
        Me.tsFitPage.ToolTipText = "Adatta alla pagina"
        '
        'tsFitWidth
        '
        Me.tsFitWidth.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsFitWidth.Image = CType(resources.GetObject("tsFitWidth.Image"), System.Drawing.Image)
        Me.tsFitWidth.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsFitWidth.Name = "tsFitWidth"
        Me.tsFitWidth.Size = New System.Drawing.Size(23, 22)
        Me.tsFitWidth.Text = "ToolStripButton4"
        Me.tsFitWidth.ToolTipText = "Adatta alla larghezza"
        '
        'pdfViewerBar
        '
        Me.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsPrint, ndSep(), Me.tsPrevious, Me.tsPageLabel, Me.tsNext, ndSep(), Me.tsZoomIn, Me.tsZoomOut, Me.tsFitPage, Me.tsFitWidth})
        Me.ResumeLayout(False)

    End Sub

    Private Function ndSep() As ToolStripSeparator
        ' A new separator is made on each call because one ToolStripItem instance can occupy only
        ' one place on a strip.
        Dim newSep As New ToolStripSeparator
        Return newSep
    End Function

    Private Sub _pdfViewer_evLoaded() Handles _pdfViewer.evLoaded
        ' Loading reuses the page-change handler, so the label shows the current page and page
        ' count of the newly loaded document.
        _pdfViewer_evPageChanged()
    End Sub

    Private Sub tsNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsNext.Click
        _pdfViewer.ndNextPage()
    End Sub

    Private Sub tsPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsPrevious.Click
        _pdfViewer.ndPreviousPage()
    End Sub

    Private Sub _pdfViewer_evPageChanged() Handles _pdfViewer.evPageChanged
        tsPageLabel.Text = "Pagina " & _pdfViewer.ndCurrentPage & " di " & _pdfViewer.ndPageCount
    End Sub

    Private Sub tsZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsZoomIn.Click
        ' For example, a zoom of 0.5 becomes 0.625 here and dividing goes back to 0.5; since the
        ' viewer reads its zoom back from the rounded box size, repeated steps can shift it
        ' slightly.
        _pdfViewer.ndSetZoom(_pdfViewer.ndZoom * 1.25)
    End Sub

    Private Sub tsZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsZoomOut.Click
        _pdfViewer.ndSetZoom(_pdfViewer.ndZoom / 1.25)
    End Sub

    Private Sub tsFitPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsFitPage.Click
        _pdfViewer.ndFitPage()
    End Sub

    Private Sub tsFitWidth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsFitWidth.Click
        _pdfViewer.ndFitWidth()
    End Sub
End Class

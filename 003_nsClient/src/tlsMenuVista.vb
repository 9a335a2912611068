''' <summary>
''' Builds a toolbar that is docked at the top of its container and holds ten ToolStripButton
''' subclasses, each nested below. Each button class presets its own image, name, size and caption
''' in its constructor. The constructor adds the buttons to Items in a fixed order. Each button's
''' Click is handled here and re-raised as a parameterless event, so a hosting form subscribes to
''' evNuovoClick and its siblings rather than to the buttons themselves. The btnXxx properties
''' expose the same instances to the designer. Setting ndReadOnly stores a flag and switches Enabled
''' on the new, delete and duplicate buttons together.
''' </summary>
Public Class tlsMenuVista


#Region "oggetti"

    ''' <summary>
    ''' These buttons are created by field initializers, which run before the constructor body, so
    ''' they already exist when the constructor adds them to Items. WithEvents is what lets the
    ''' Handles clauses in the click region attach to each button's Click.
    ''' </summary>
    Private WithEvents myBtnNuovo As New tlsMenuVista.clsBtnNuovo()
    Private WithEvents myBtnModifica As New tlsMenuVista.clsBtnModifica()
    Private WithEvents myBtnStampa As New tlsMenuVista.clsBtnStampa()
    Private WithEvents myBtnElimina As New tlsMenuVista.clsBtnElimina()
    Private WithEvents myBtnDuplica As New tlsMenuVista.clsBtnDuplica()
    Private WithEvents myBtnEsportaExcel As New tlsMenuVista.clsBtnEsportaExcel()
    Private WithEvents myBtnImporta As New tlsMenuVista.clsBtnImporta()
    ''' <summary>
    ''' This button and the four declared after it start with Visible set to False in their own
    ''' constructors. Only Nuovo, Modifica, Stampa and Elimina are shown until a host turns the
    ''' others on.
    ''' </summary>
    Private WithEvents myBtnSalvaImpostazioni As New tlsMenuVista.clsBtnSalvaImpostazioni()
    Private WithEvents myBtnDocumenti As New tlsMenuVista.clsBtnDocumenti()
    Private WithEvents myBtnHelp As New tlsMenuVista.clsBtnHelp()

#End Region
#Region "property"
    ''' <summary>
    ''' Holds the value returned by ndReadOnly. Within this class it is written only by that
    ''' property's setter, and it starts as False, so the three buttons that ndReadOnly controls
    ''' begin enabled.
    ''' </summary>
    Private myReadOnly As Boolean

#End Region
#Region "eventi"

    ''' <summary>
    ''' These events carry no arguments. A subscriber learns which kind of button was clicked, but
    ''' receives neither the sender nor any EventArgs.
    ''' </summary>
    Public Event evEliminaClick()
    Public Event evModificaClick()
    Public Event evNuovoClick()
    Public Event evDuplicaClick()
    Public Event evImportaClick()
    Public Event evStampaClick()
    Public Event evDocumentiClick()
    Public Event evHelpClick()
#End Region
    ''' <summary>
    ''' The constructor calls InitializeComponent first, then fills and sizes the strip inside a
    ''' SuspendLayout/ResumeLayout pair. The buttons must already exist at that point, which the
    ''' field initializers guarantee.
    ''' </summary>
    Sub New()
        MyBase.New()

        InitializeComponent()
        ' Suspending layout stops adding the ten items and setting Location and Size from each
        ' triggering a layout pass. ResumeLayout(True) at the end performs one pending layout
        ' instead.
        Me.SuspendLayout()
        ' Hiding the grip removes the move handle, so the user cannot drag the strip to a new
        ' position inside a ToolStripPanel.
        Me.GripStyle = ToolStripGripStyle.Hidden

        ' The array order sets the left-to-right order of the items, so Duplica comes before
        ' Elimina even though its field is declared later. clsBtnHelp sets its own Alignment to
        ' Right, so it sits at the far end of the strip whatever its position in this array.
        Me.Items.AddRange(New System.Windows.Forms.ToolStripItem() _
        {Me.myBtnNuovo, Me.myBtnModifica, Me.myBtnDuplica, Me.myBtnElimina, _
        Me.myBtnStampa, Me.myBtnImporta, Me.myBtnEsportaExcel, Me.myBtnSalvaImpostazioni, _
        Me.myBtnDocumenti, Me.myBtnHelp})
        ' Docking to the top, a few lines below, lets the container stretch the strip across its
        ' full width. The width given here therefore only matters until the strip is docked.
        Me.Location = New System.Drawing.Point(3, 0)
        Me.Size = New System.Drawing.Size(318, 39)
        MyBase.Dock = DockStyle.Top

        Me.ResumeLayout(True)
    End Sub
#Region "referenze"
    ''' <summary>
    ''' Content serialization makes the designer write the button's own property values, such as
    ''' Text, Visible or Enabled, into the hosting form's code, rather than creating and assigning a
    ''' new object. The setter only swaps the field. WithEvents moves the Click handling to the new
    ''' instance, while Items keeps the instance the constructor added.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property btnNuovo() As tlsMenuVista.clsBtnNuovo
        Get
            Return Me.myBtnNuovo
        End Get
        Set(ByVal value As tlsMenuVista.clsBtnNuovo)
            Me.myBtnNuovo = value
        End Set
    End Property

    ''' <summary>
    ''' Modifica is not touched by ndReadOnly, so it stays enabled while the strip is read-only.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property btnModifica() As tlsMenuVista.clsBtnModifica
        Get
            Return Me.myBtnModifica
        End Get
        Set(ByVal value As tlsMenuVista.clsBtnModifica)
            Me.myBtnModifica = value
        End Set
    End Property

    ''' <summary>
    ''' Stampa is likewise left out of ndReadOnly and keeps whatever Enabled state it was given.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property btnStampa() As tlsMenuVista.clsBtnStampa
        Get
            Return Me.myBtnStampa
        End Get
        Set(ByVal value As tlsMenuVista.clsBtnStampa)
            Me.myBtnStampa = value
        End Set
    End Property

    ''' <summary>
    ''' Any Enabled value serialized for this button through the designer is overwritten every time
    ''' code assigns ndReadOnly.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property btnElimina() As tlsMenuVista.clsBtnElimina
        Get
            Return Me.myBtnElimina
        End Get
        Set(ByVal value As tlsMenuVista.clsBtnElimina)
            Me.myBtnElimina = value
        End Set
    End Property

    ''' <summary>
    ''' This button starts hidden, and ndReadOnly also sets its Enabled. Visibility and enabling are
    ''' independent, so a host must set Visible to show it.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property btnDuplica() As tlsMenuVista.clsBtnDuplica
        Get
            Return Me.myBtnDuplica
        End Get
        Set(ByVal value As tlsMenuVista.clsBtnDuplica)
            Me.myBtnDuplica = value
        End Set
    End Property

    ''' <summary>
    ''' The button behind this property has no image assigned in its constructor, and it starts
    ''' hidden.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property btnSalvaImpostazioni() As tlsMenuVista.clsBtnSalvaImpostazioni
        Get
            Return Me.myBtnSalvaImpostazioni
        End Get
        Set(ByVal value As tlsMenuVista.clsBtnSalvaImpostazioni)
            Me.myBtnSalvaImpostazioni = value
        End Set
    End Property

    ''' <summary>
    ''' This button starts hidden; a host shows it by setting Visible through this property or in
    ''' the designer.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property btnEsportaExcel() As tlsMenuVista.clsBtnEsportaExcel
        Get
            Return Me.myBtnEsportaExcel
        End Get
        Set(ByVal value As tlsMenuVista.clsBtnEsportaExcel)
            Me.myBtnEsportaExcel = value
        End Set
    End Property

    ''' <summary>
    ''' Like Salva impostazioni, this button gets no image in its constructor and starts hidden.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property btnImporta() As tlsMenuVista.clsBtnImporta
        Get
            Return Me.myBtnImporta
        End Get
        Set(ByVal value As tlsMenuVista.clsBtnImporta)
            Me.myBtnImporta = value
        End Set
    End Property

    ''' <summary>
    ''' This button starts hidden, and its click is forwarded as evDocumentiClick.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property btnDocumenti() As tlsMenuVista.clsBtnDocumenti
        Get
            Return Me.myBtnDocumenti
        End Get
        Set(ByVal value As tlsMenuVista.clsBtnDocumenti)
            Me.myBtnDocumenti = value
        End Set
    End Property

    ''' <summary>
    ''' The Help button starts hidden, shows only its image, and is aligned to the right end of the
    ''' strip.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property btnHelp() As tlsMenuVista.clsBtnHelp
        Get
            Return Me.myBtnHelp
        End Get
        Set(ByVal value As tlsMenuVista.clsBtnHelp)
            Me.myBtnHelp = value
        End Set
    End Property
#End Region
#Region "eventi click"

    ''' <summary>
    ''' Each handler re-raises the click as this strip's own event and drops the sender and
    ''' EventArgs. A form therefore reacts to the kind of button clicked, not to a specific
    ''' instance.
    ''' </summary>
    Private Sub myBtnNuovo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myBtnNuovo.Click
        RaiseEvent evNuovoClick()
    End Sub
    Private Sub myBtnModifica_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myBtnModifica.Click
        RaiseEvent evModificaClick()
    End Sub
    ''' <summary>
    ''' While ndReadOnly is True this button is disabled, so a user click does not reach this
    ''' handler and evEliminaClick is not raised.
    ''' </summary>
    Private Sub myBtnElimina_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myBtnElimina.Click
        RaiseEvent evEliminaClick()
    End Sub
    Private Sub myBtnStampa_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myBtnStampa.Click
        RaiseEvent evStampaClick()
    End Sub
    Private Sub myBtnDuplica_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myBtnDuplica.Click
        RaiseEvent evDuplicaClick()
    End Sub

    Private Sub myBtnEsportaExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myBtnEsportaExcel.Click

    End Sub
    Private Sub myBtnImporta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myBtnImporta.Click
        RaiseEvent evImportaClick()
    End Sub

    Private Sub myBtnSalvaImpostazioni_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myBtnSalvaImpostazioni.Click

    End Sub

    Private Sub myBtnDocumenti_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myBtnDocumenti.Click
        RaiseEvent evDocumentiClick()
    End Sub

    Private Sub myBtnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myBtnHelp.Click
        RaiseEvent evHelpClick()
    End Sub

#End Region
    ''' <summary>
    ''' Browsable(False) and Hidden keep this property out of the property grid and out of generated
    ''' designer code, so it can only be set from code at run time. For example, setting True
    ''' disables Nuovo, Elimina and Duplica. Modifica, Stampa, Importa, Documenti, Esporta in Excel,
    ''' Salva impostazioni and Help keep their current Enabled state.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ndReadOnly() As Boolean
        Get
            Return Me.myReadOnly
        End Get
        Set(ByVal value As Boolean)
            Me.myReadOnly = value
            ' Every assignment rewrites Enabled on these three buttons, even when the flag is
            ' unchanged. Setting False therefore re-enables them, even if other code had disabled
            ' one of them.
            Me.myBtnNuovo.Enabled = Not value
            Me.myBtnElimina.Enabled = Not value
            Me.myBtnDuplica.Enabled = Not value
        End Set
    End Property
#Region "classi controllo"
    ''' <summary>
    ''' The constructor presets the image, native-size drawing, magenta transparency, the name, an
    ''' 82 by 36 size and the caption, with automatic tooltips off. The Overloads members shadow the
    ''' base ones: Text gains a designer default, while Image and ImageTransparentColor become
    ''' read-only and hidden. Shadowing applies only through this type. Code holding the button as a
    ''' ToolStripButton still reaches the writable base properties.
    ''' </summary>
    Public Class clsBtnModifica
        Inherits System.Windows.Forms.ToolStripButton


        Sub New()
            MyBase.New()
            ' The image comes from the project resources, and it is the only place this button's
            ' picture is set. The read-only Image property below blocks changing it through this
            ' type.
            MyBase.Image = My.Resources.Resources.frmVModifica
            ' With None, the image is drawn at its own pixel size instead of being scaled to the
            ' strip's ImageScalingSize.
            MyBase.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            ' Pixels of exactly this color in the image are drawn as transparent, so the button
            ' background shows through them.
            MyBase.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.Name = "btnModifica"
            MyBase.Size = New System.Drawing.Size(82, 36)
            ' With AutoToolTip off, no tooltip is derived from the caption, and none appears
            ' unless ToolTipText is set.
            MyBase.AutoToolTip = False
            MyBase.Text = "Modifica"
        End Sub

        ''' <summary>
        ''' The designer compares Text against this default to decide whether to write it into a
        ''' form and what Reset restores. It must match the caption set in the constructor, or every
        ''' form would serialize the caption even when it was never changed.
        ''' </summary>
        <ComponentModel.DefaultValue(GetType(System.String), "Modifica")> _
        Public Overloads Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property

        ''' <summary>
        ''' The property is read-only, hidden from the grid and not serialized, so a form cannot
        ''' replace the preset image through the designer.
        ''' </summary>
        <System.ComponentModel.Browsable(False), _
        ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property Image() As System.Drawing.Image
            Get
                Return MyBase.Image
            End Get
        End Property

        ''' <summary>
        ''' Unlike in the Stampa class and those after it, ImageScaling stays writable and visible
        ''' here, so a form can switch this button back to scaled drawing.
        ''' </summary>
        Public Overloads Property ImageScaling() As System.Windows.Forms.ToolStripItemImageScaling
            Get
                Return MyBase.ImageScaling
            End Get
            Set(ByVal value As System.Windows.Forms.ToolStripItemImageScaling)
                MyBase.ImageScaling = value
            End Set
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property ImageTransparentColor() As System.Drawing.Color
            Get
                Return MyBase.ImageTransparentColor
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This class follows the clsBtnModifica pattern with its own image, name, caption and a
    ''' 67-pixel width. ImageScaling stays writable here as well.
    ''' </summary>
    Public Class clsBtnNuovo
        Inherits System.Windows.Forms.ToolStripButton


        Sub New()
            MyBase.New()
            MyBase.Image = My.Resources.Resources.frmVNuovo
            MyBase.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            MyBase.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.Name = "btnNuovo"
            MyBase.Size = New System.Drawing.Size(67, 36)
            MyBase.AutoToolTip = False
            MyBase.Text = "Nuovo"
        End Sub

        ''' <summary>
        ''' The default equals the constructor caption "Nuovo", so the designer writes Text only
        ''' when a form changes it.
        ''' </summary>
        <ComponentModel.DefaultValue(GetType(System.String), "Nuovo")> _
        Public Overloads Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property

        <System.ComponentModel.Browsable(False), _
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property Image() As System.Drawing.Image
            Get
                Return MyBase.Image
            End Get
        End Property

        Public Overloads Property ImageScaling() As System.Windows.Forms.ToolStripItemImageScaling
            Get
                Return MyBase.ImageScaling
            End Get
            Set(ByVal value As System.Windows.Forms.ToolStripItemImageScaling)
                MyBase.ImageScaling = value
            End Set
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property ImageTransparentColor() As System.Drawing.Color
            Get
                Return MyBase.ImageTransparentColor
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This class follows the same pattern with a 75-pixel width. Its Enabled state is driven by
    ''' ndReadOnly in the enclosing strip.
    ''' </summary>
    Public Class clsBtnElimina
        Inherits System.Windows.Forms.ToolStripButton


        Sub New()
            MyBase.New()
            MyBase.Image = My.Resources.Resources.frmVElimina
            MyBase.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            MyBase.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.Name = "btnElimina"
            MyBase.Size = New System.Drawing.Size(75, 36)
            MyBase.AutoToolTip = False
            MyBase.Text = "Elimina"
        End Sub

        ''' <summary>
        ''' The default matches the caption set in the constructor, which keeps an unchanged caption
        ''' out of generated form code.
        ''' </summary>
        <ComponentModel.DefaultValue(GetType(System.String), "Elimina")> _
        Public Overloads Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property Image() As System.Drawing.Image
            Get
                Return MyBase.Image
            End Get
        End Property

        Public Overloads Property ImageScaling() As System.Windows.Forms.ToolStripItemImageScaling
            Get
                Return MyBase.ImageScaling
            End Get
            Set(ByVal value As System.Windows.Forms.ToolStripItemImageScaling)
                MyBase.ImageScaling = value
            End Set
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property ImageTransparentColor() As System.Drawing.Color
            Get
                Return MyBase.ImageTransparentColor
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Unlike the other buttons, this one uses White as its transparent key. It also shadows
    ''' ImageScaling as read-only and hidden, so none of its image settings can be changed through
    ''' this type.
    ''' </summary>
    Public Class clsBtnStampa
        Inherits System.Windows.Forms.ToolStripButton


        Sub New()
            MyBase.New()
            MyBase.Image = My.Resources.Resources.frmVStampa2
            MyBase.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            ' White pixels of this image are not drawn. Any white area inside the picture will
            ' therefore show the background instead.
            MyBase.ImageTransparentColor = System.Drawing.Color.White
            Me.Name = "btnStampa"
            MyBase.Size = New System.Drawing.Size(79, 36)
            MyBase.AutoToolTip = False
            MyBase.Text = "Stampa"
        End Sub

        <ComponentModel.DefaultValue(GetType(System.String), "Stampa")> _
    Public Overloads Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
    Public Overloads ReadOnly Property Image() As System.Drawing.Image
            Get
                Return MyBase.Image
            End Get
        End Property
        ''' <summary>
        ''' Read-only and hidden here, so the None scaling from the constructor cannot be changed
        ''' through the designer.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property ImageScaling() As System.Windows.Forms.ToolStripItemImageScaling
            Get
                Return MyBase.ImageScaling
            End Get
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property ImageTransparentColor() As System.Drawing.Color
            Get
                Return MyBase.ImageTransparentColor
            End Get
        End Property
    End Class

    ''' <summary>
    ''' No image is assigned, so this button shows only its caption unless an image is set through
    ''' the base type. It starts hidden, and Visible is shadowed with a matching default.
    ''' </summary>
    Public Class clsBtnSalvaImpostazioni
        Inherits System.Windows.Forms.ToolStripButton


        Sub New()
            MyBase.New()
            MyBase.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            MyBase.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.Name = "btnSalvaImpostazioni"
            MyBase.Size = New System.Drawing.Size(100, 36)
            MyBase.AutoToolTip = False
            MyBase.Text = "Salva impostazioni"
            ' The hidden start state must stay in step with DefaultValue(False) on the shadowed
            ' Visible. Otherwise the designer would misjudge whether a form's value differs from
            ' the default.
            MyBase.Visible = False
        End Sub
        <ComponentModel.DefaultValue(GetType(System.String), "Salva impostazioni")> _
        Public Overloads Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property
        ''' <summary>
        ''' The getter passes through the base Visible. For a ToolStripItem, that also reflects
        ''' whether the parent strip is shown, so it can read False before the strip is displayed
        ''' even after True was assigned.
        ''' </summary>
        <ComponentModel.DefaultValue(False)> _
        Public Overloads Property Visible() As Boolean
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                MyBase.Visible = value
            End Set
        End Property
        <System.ComponentModel.Browsable(False), _
        ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property Image() As System.Drawing.Image
            Get
                Return MyBase.Image
            End Get
        End Property
        ''' <summary>
        ''' Read-only and hidden, so the scaling mode set in the constructor stays fixed for code
        ''' that uses this type.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property ImageScaling() As System.Windows.Forms.ToolStripItemImageScaling
            Get
                Return MyBase.ImageScaling
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property ImageTransparentColor() As System.Drawing.Color
            Get
                Return MyBase.ImageTransparentColor
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This class uses the common pattern but starts hidden. The strip's ndReadOnly also toggles
    ''' its Enabled, independently of Visible.
    ''' </summary>
    Public Class clsBtnDuplica
        Inherits System.Windows.Forms.ToolStripButton


        Sub New()
            MyBase.New()
            MyBase.Image = My.Resources.Resources.frmVDuplica
            MyBase.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            MyBase.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.Name = "btnDuplica"
            MyBase.Size = New System.Drawing.Size(82, 36)
            MyBase.AutoToolTip = False
            MyBase.Text = "Duplica"
            MyBase.Visible = False
        End Sub

        <ComponentModel.DefaultValue(GetType(System.String), "Duplica")> _
        Public Overloads Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property
        ''' <summary>
        ''' DefaultValue(False) matches the hidden start, so only forms that show the button
        ''' serialize Visible = True.
        ''' </summary>
        <ComponentModel.DefaultValue(False)> _
        Public Overloads Property Visible() As Boolean
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                MyBase.Visible = value
            End Set
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property Image() As System.Drawing.Image
            Get
                Return MyBase.Image
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property ImageScaling() As System.Windows.Forms.ToolStripItemImageScaling
            Get
                Return MyBase.ImageScaling
            End Get
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property ImageTransparentColor() As System.Drawing.Color
            Get
                Return MyBase.ImageTransparentColor
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This class has an image but starts hidden, and it shadows Visible with a matching False
    ''' default, like the other hidden buttons.
    ''' </summary>
    Public Class clsBtnEsportaExcel
        Inherits System.Windows.Forms.ToolStripButton


        Sub New()
            MyBase.New()
            MyBase.Image = My.Resources.Resources.frmVEsportaExcel
            MyBase.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            MyBase.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.Name = "btnEsportaExcel"
            MyBase.Size = New System.Drawing.Size(82, 36)
            MyBase.AutoToolTip = False
            MyBase.Text = "Esporta in Excel"
            ' Hidden at start, so a host must set Visible to True to offer this command.
            MyBase.Visible = False
        End Sub

        <ComponentModel.DefaultValue(GetType(System.String), "Esporta in Excel")> _
        Public Overloads Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property

        ''' <summary>
        ''' The designer writes Visible only when a form sets it to True, because False is the
        ''' declared default.
        ''' </summary>
        <ComponentModel.DefaultValue(False)> _
        Public Overloads Property Visible() As Boolean
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                MyBase.Visible = value
            End Set
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property Image() As System.Drawing.Image
            Get
                Return MyBase.Image
            End Get
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property ImageScaling() As System.Windows.Forms.ToolStripItemImageScaling
            Get
                Return MyBase.ImageScaling
            End Get
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property ImageTransparentColor() As System.Drawing.Color
            Get
                Return MyBase.ImageTransparentColor
            End Get
        End Property
    End Class

    ''' <summary>
    ''' No image is set in this constructor, so the button shows its caption only. It starts hidden.
    ''' </summary>
    Public Class clsBtnImporta
        Inherits System.Windows.Forms.ToolStripButton


        Sub New()
            MyBase.New()
            MyBase.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            MyBase.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.Name = "btnImporta"
            MyBase.Size = New System.Drawing.Size(82, 36)
            MyBase.AutoToolTip = False
            MyBase.Text = "Importa"
            ' Hidden at start. The strip forwards its click as evImportaClick once a host makes it
            ' visible.
            MyBase.Visible = False

        End Sub

        <ComponentModel.DefaultValue(GetType(System.String), "Importa")> _
        Public Overloads Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property
        ''' <summary>
        ''' The default of False matches the constructor, so an unchanged hidden state stays out of
        ''' form code.
        ''' </summary>
        <ComponentModel.DefaultValue(False)> _
        Public Overloads Property Visible() As Boolean
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                MyBase.Visible = value
            End Set
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property Image() As System.Drawing.Image
            Get
                Return MyBase.Image
            End Get
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property ImageScaling() As System.Windows.Forms.ToolStripItemImageScaling
            Get
                Return MyBase.ImageScaling
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property ImageTransparentColor() As System.Drawing.Color
            Get
                Return MyBase.ImageTransparentColor
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This class has its own image, starts hidden, and follows the same shadowing pattern as the
    ''' other hidden buttons.
    ''' </summary>
    Public Class clsBtnDocumenti
        Inherits System.Windows.Forms.ToolStripButton


        Sub New()
            MyBase.New()
            MyBase.Image = My.Resources.Resources.frmVDocumenti
            MyBase.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            MyBase.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.Name = "btnDocumenti"
            MyBase.Size = New System.Drawing.Size(82, 36)
            MyBase.AutoToolTip = False
            MyBase.Text = "Documenti"
            MyBase.Visible = False
        End Sub

        <ComponentModel.DefaultValue(GetType(System.String), "Documenti")> _
        Public Overloads Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property
        ''' <summary>
        ''' This default must remain False as long as the constructor hides the button.
        ''' </summary>
        <ComponentModel.DefaultValue(False)> _
        Public Overloads Property Visible() As Boolean
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                MyBase.Visible = value
            End Set
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property Image() As System.Drawing.Image
            Get
                Return MyBase.Image
            End Get
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property ImageScaling() As System.Windows.Forms.ToolStripItemImageScaling
            Get
                Return MyBase.ImageScaling
            End Get
        End Property
        <System.ComponentModel.Browsable(False), _
System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property ImageTransparentColor() As System.Drawing.Color
            Get
                Return MyBase.ImageTransparentColor
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This button shows only its image and is aligned to the right end of the strip. It starts
    ''' hidden. DisplayStyle and Alignment are shadowed with defaults that match these presets.
    ''' </summary>
    Public Class clsBtnHelp
        Inherits System.Windows.Forms.ToolStripButton


        Sub New()
            MyBase.New()
            ' With DisplayStyle set to Image, the caption "Help" is assigned but never drawn.
            ' AutoToolTip is off, so the caption does not appear as a tooltip either.
            MyBase.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            ' Right alignment places the button after all left-aligned items, so moving it within
            ' the Items array does not change where it appears.
            MyBase.Alignment = Windows.Forms.ToolStripItemAlignment.Right
            MyBase.Image = My.Resources.Resources.frmVHelp
            MyBase.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            MyBase.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.Name = "btnHelp"
            MyBase.Size = New System.Drawing.Size(82, 36)
            MyBase.AutoToolTip = False
            MyBase.Text = "Help"
            MyBase.Visible = False
        End Sub

        <ComponentModel.DefaultValue(GetType(System.String), "Help")> _
        Public Overloads Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property
        <ComponentModel.DefaultValue(False)> _
        Public Overloads Property Visible() As Boolean
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                MyBase.Visible = value
            End Set
        End Property
        ''' <summary>
        ''' The type-and-string form lets the designer convert "Image" to the enum value through its
        ''' type converter. It must name the same member the constructor sets.
        ''' </summary>
        <ComponentModel.DefaultValue(GetType(System.Windows.Forms.ToolStripItemDisplayStyle), "Image")> _
        Public Overloads Property DisplayStyle() As System.Windows.Forms.ToolStripItemDisplayStyle
            Get
                Return MyBase.DisplayStyle
            End Get
            Set(ByVal value As System.Windows.Forms.ToolStripItemDisplayStyle)
                MyBase.DisplayStyle = value
            End Set
        End Property
        ''' <summary>
        ''' "Right" must match the Alignment set in the constructor, so the designer serializes
        ''' Alignment only when a form moves the button left.
        ''' </summary>
        <ComponentModel.DefaultValue(GetType(System.Windows.Forms.ToolStripItemAlignment), "Right")> _
        Public Overloads Property Alignment() As System.Windows.Forms.ToolStripItemAlignment
            Get
                Return MyBase.Alignment
            End Get
            Set(ByVal value As System.Windows.Forms.ToolStripItemAlignment)
                MyBase.Alignment = value
            End Set
        End Property
        <System.ComponentModel.Browsable(False)> _
        <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property Image() As System.Drawing.Image
            Get
                Return MyBase.Image
            End Get
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <System.ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property ImageScaling() As System.Windows.Forms.ToolStripItemImageScaling
            Get
                Return MyBase.ImageScaling
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property ImageTransparentColor() As System.Drawing.Color
            Get
                Return MyBase.ImageTransparentColor
            End Get
        End Property
    End Class
#End Region


End Class

''' <summary>
''' A status strip that is given a fixed position, size and professional rendering at construction
''' and holds one status label. The lblConnesso property exposes that label and swaps a replacement
''' into the same slot in Items.
''' </summary>
Public Class stsStatusVista
    Inherits StatusStrip

    Private WithEvents myLblConnesso As New clsLblConnesso

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Add any initialization after the call to InitializeComponent().
        Me.SuspendLayout()
        Me.Location = New System.Drawing.Point(0, 435)
        Me.RenderMode = ToolStripRenderMode.Professional
        Me.Size = New System.Drawing.Size(721, 22)
        myLblConnesso.Name = "lblConnesso"
        Me.Items.AddRange(New ToolStripItem() {myLblConnesso})

        ' Passing True forces a layout pass, so the added label is placed right away.
        MyBase.ResumeLayout(True)

    End Sub


    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Restituisce il riferimento al controllo con cui è possibile notificare lo stato della connessione
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property lblConnesso() As clsLblConnesso
        Get
            Return myLblConnesso
        End Get
        Set(ByVal value As clsLblConnesso)
            ' The old label's slot is kept. For example, if it was at index 2, the new label goes
            ' in at 2. If it was absent (idx -1), the new label goes in at index 0. Setting
            ' Nothing only removes the old label.
            Dim idx As Integer = Me.Items.IndexOf(myLblConnesso)
            If idx >= 0 Then Me.Items.RemoveAt(idx)
            myLblConnesso = value
            If value IsNot Nothing Then Me.Items.Insert(Math.Max(idx, 0), value)
        End Set
    End Property

    Public Class clsLblConnesso
        Inherits System.Windows.Forms.ToolStripStatusLabel

        Public Sub New()
            MyBase.New
            MyBase.Size = New System.Drawing.Size(95, 17)
            MyBase.Text = ""
        End Sub

        ''' <summary>
        ''' This matches the empty Text set in the constructor, so the designer does not serialize
        ''' an unchanged Text.
        ''' </summary>
        <System.ComponentModel.DefaultValue(GetType(String), "")> _
        Public Overloads Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property

    End Class

End Class

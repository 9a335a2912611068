<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDettagli
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.btnChiudi = New System.Windows.Forms.Button
        Me.btnCopiaInAppunti = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.txtDettagli = New System.Windows.Forms.TextBox
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.btnChiudi)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnCopiaInAppunti)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 527)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(903, 34)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'btnChiudi
        '
        Me.btnChiudi.Location = New System.Drawing.Point(825, 0)
        Me.btnChiudi.Margin = New System.Windows.Forms.Padding(3, 0, 3, 6)
        Me.btnChiudi.Name = "btnChiudi"
        Me.btnChiudi.Size = New System.Drawing.Size(75, 28)
        Me.btnChiudi.TabIndex = 1
        Me.btnChiudi.Text = "Chiudi"
        Me.btnChiudi.UseVisualStyleBackColor = True
        '
        'btnCopiaInAppunti
        '
        Me.btnCopiaInAppunti.Location = New System.Drawing.Point(744, 0)
        Me.btnCopiaInAppunti.Margin = New System.Windows.Forms.Padding(3, 0, 3, 6)
        Me.btnCopiaInAppunti.Name = "btnCopiaInAppunti"
        Me.btnCopiaInAppunti.Size = New System.Drawing.Size(75, 28)
        Me.btnCopiaInAppunti.TabIndex = 0
        Me.btnCopiaInAppunti.Text = "Copia"
        Me.btnCopiaInAppunti.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtDettagli)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(6)
        Me.Panel1.Size = New System.Drawing.Size(903, 527)
        Me.Panel1.TabIndex = 1
        '
        'txtDettagli
        '
        Me.txtDettagli.BackColor = System.Drawing.Color.White
        Me.txtDettagli.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDettagli.Location = New System.Drawing.Point(6, 6)
        Me.txtDettagli.Multiline = True
        Me.txtDettagli.Name = "txtDettagli"
        Me.txtDettagli.ReadOnly = True
        Me.txtDettagli.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDettagli.Size = New System.Drawing.Size(891, 515)
        Me.txtDettagli.TabIndex = 1
        Me.txtDettagli.TabStop = False
        '
        'frmDettagli
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(903, 561)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.MinimizeBox = False
        Me.Name = "frmDettagli"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Dettagli"
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnCopiaInAppunti As System.Windows.Forms.Button
    Friend WithEvents btnChiudi As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtDettagli As System.Windows.Forms.TextBox
End Class

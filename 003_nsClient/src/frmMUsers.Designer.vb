<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMUsers
    Inherits nsClient.frmModelloMod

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
    Private Sub InitializeComponent()
        Me.userName = New nsControls.ndTextBox()
        Me.nomeCompleto = New nsControls.ndTextBox()
        Me.password = New nsControls.ndTextBox()
        Me.pnlStandard = New System.Windows.Forms.Panel()
        Me.flgImpersonate = New nsControls.ndCheckBox()
        Me.flgAmministratore = New nsControls.ndCheckBox()
        Me.pnlCustom = New System.Windows.Forms.Panel()
        Me.pnlStandard.SuspendLayout()
        Me.SuspendLayout()
        '
        'userName
        '
        Me.userName.BackColor = System.Drawing.Color.Transparent
        Me.userName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.userName.Location = New System.Drawing.Point(5, 4)
        Me.userName.Name = "userName"
        Me.userName.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.userName.ndLblText = "Username"
        Me.userName.Size = New System.Drawing.Size(423, 20)
        Me.userName.TabIndex = 0
        '
        'nomeCompleto
        '
        Me.nomeCompleto.BackColor = System.Drawing.Color.Transparent
        Me.nomeCompleto.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nomeCompleto.Location = New System.Drawing.Point(5, 32)
        Me.nomeCompleto.Name = "nomeCompleto"
        Me.nomeCompleto.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.nomeCompleto.ndLblText = "Nome completo"
        Me.nomeCompleto.Size = New System.Drawing.Size(423, 20)
        Me.nomeCompleto.TabIndex = 1
        '
        'password
        '
        Me.password.BackColor = System.Drawing.Color.Transparent
        Me.password.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.password.Location = New System.Drawing.Point(5, 60)
        Me.password.Name = "password"
        Me.password.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.password.ndLblText = "Password"
        Me.password.ndNegaLettura = True
        Me.password.Size = New System.Drawing.Size(423, 20)
        Me.password.TabIndex = 2
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.flgImpersonate)
        Me.pnlStandard.Controls.Add(Me.flgAmministratore)
        Me.pnlStandard.Controls.Add(Me.password)
        Me.pnlStandard.Controls.Add(Me.nomeCompleto)
        Me.pnlStandard.Controls.Add(Me.userName)
        Me.pnlStandard.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStandard.Location = New System.Drawing.Point(0, 0)
        Me.pnlStandard.Name = "pnlStandard"
        Me.pnlStandard.Size = New System.Drawing.Size(434, 112)
        Me.pnlStandard.TabIndex = 3
        '
        'flgImpersonate
        '
        Me.flgImpersonate.BackColor = System.Drawing.Color.Transparent
        Me.flgImpersonate.Location = New System.Drawing.Point(210, 88)
        Me.flgImpersonate.Name = "flgImpersonate"
        Me.flgImpersonate.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.flgImpersonate.ndLblText = "Può impersonare altri utenti"
        Me.flgImpersonate.ndLblWidth = 180
        Me.flgImpersonate.Size = New System.Drawing.Size(218, 20)
        Me.flgImpersonate.TabIndex = 4
        Me.flgImpersonate.value = System.Windows.Forms.CheckState.Unchecked
        '
        'flgAmministratore
        '
        Me.flgAmministratore.BackColor = System.Drawing.Color.Transparent
        Me.flgAmministratore.Location = New System.Drawing.Point(5, 88)
        Me.flgAmministratore.Name = "flgAmministratore"
        Me.flgAmministratore.ndLblFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.flgAmministratore.ndLblText = "Amministratore"
        Me.flgAmministratore.Size = New System.Drawing.Size(190, 20)
        Me.flgAmministratore.TabIndex = 3
        Me.flgAmministratore.value = System.Windows.Forms.CheckState.Unchecked
        '
        'pnlCustom
        '
        Me.pnlCustom.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCustom.Location = New System.Drawing.Point(0, 112)
        Me.pnlCustom.Name = "pnlCustom"
        Me.pnlCustom.Size = New System.Drawing.Size(434, 18)
        Me.pnlCustom.TabIndex = 4
        '
        'frmMUsers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(434, 195)
        Me.Controls.Add(Me.pnlCustom)
        Me.Controls.Add(Me.pnlStandard)
        Me.Name = "frmMUsers"
        Me.Text = "Utente"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.pnlCustom, 0)
        Me.pnlStandard.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents pnlCustom As System.Windows.Forms.Panel
    Private WithEvents pnlStandard As System.Windows.Forms.Panel
    Public WithEvents nomeCompleto As nsControls.ndTextBox
    Public WithEvents password As nsControls.ndTextBox
    Public WithEvents userName As nsControls.ndTextBox
    Public WithEvents flgAmministratore As nsControls.ndCheckBox
    Public WithEvents flgImpersonate As nsControls.ndCheckBox
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMessageBox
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMessageBox))
        Me.tlp = New System.Windows.Forms.TableLayoutPanel
        Me.btnDettagli = New System.Windows.Forms.Button
        Me.lblMessage = New System.Windows.Forms.Label
        Me.imgMessage = New System.Windows.Forms.PictureBox
        Me.btnOk = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.flp = New System.Windows.Forms.FlowLayoutPanel
        Me.btnNo = New System.Windows.Forms.Button
        Me.btnYes = New System.Windows.Forms.Button
        Me.tlp.SuspendLayout()
        CType(Me.imgMessage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.flp.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlp
        '
        Me.tlp.AutoSize = True
        Me.tlp.BackColor = System.Drawing.SystemColors.Control
        Me.tlp.ColumnCount = 2
        Me.tlp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tlp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp.Controls.Add(Me.lblMessage, 1, 0)
        Me.tlp.Controls.Add(Me.imgMessage, 0, 0)
        Me.tlp.Controls.Add(Me.Panel1, 0, 1)
        Me.tlp.Controls.Add(Me.flp, 0, 2)
        Me.tlp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp.Location = New System.Drawing.Point(0, 0)
        Me.tlp.Name = "tlp"
        Me.tlp.RowCount = 3
        Me.tlp.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tlp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlp.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp.Size = New System.Drawing.Size(244, 90)
        Me.tlp.TabIndex = 0
        '
        'btnDettagli
        '
        Me.btnDettagli.BackColor = System.Drawing.SystemColors.Control
        Me.btnDettagli.Location = New System.Drawing.Point(127, 3)
        Me.btnDettagli.Name = "btnDettagli"
        Me.btnDettagli.Size = New System.Drawing.Size(54, 23)
        Me.btnDettagli.TabIndex = 2
        Me.btnDettagli.Text = "Dettagli"
        Me.btnDettagli.UseVisualStyleBackColor = False
        Me.btnDettagli.Visible = False
        '
        'lblMessage
        '
        Me.lblMessage.BackColor = System.Drawing.Color.White
        Me.lblMessage.Location = New System.Drawing.Point(60, 0)
        Me.lblMessage.Margin = New System.Windows.Forms.Padding(0)
        Me.lblMessage.Name = "lblMessage"
        Me.tlp.SetRowSpan(Me.lblMessage, 2)
        Me.lblMessage.Size = New System.Drawing.Size(184, 61)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "Test"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'imgMessage
        '
        Me.imgMessage.BackColor = System.Drawing.Color.White
        Me.imgMessage.BackgroundImage = CType(resources.GetObject("imgMessage.BackgroundImage"), System.Drawing.Image)
        Me.imgMessage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.imgMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.imgMessage.Location = New System.Drawing.Point(0, 0)
        Me.imgMessage.Margin = New System.Windows.Forms.Padding(0)
        Me.imgMessage.Name = "imgMessage"
        Me.imgMessage.Size = New System.Drawing.Size(60, 60)
        Me.imgMessage.TabIndex = 1
        Me.imgMessage.TabStop = False
        '
        'btnOk
        '
        Me.btnOk.BackColor = System.Drawing.SystemColors.Control
        Me.btnOk.Location = New System.Drawing.Point(187, 3)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(54, 23)
        Me.btnOk.TabIndex = 3
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = False
        Me.btnOk.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 60)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(60, 1)
        Me.Panel1.TabIndex = 1
        '
        'flp
        '
        Me.tlp.SetColumnSpan(Me.flp, 2)
        Me.flp.Controls.Add(Me.btnOk)
        Me.flp.Controls.Add(Me.btnDettagli)
        Me.flp.Controls.Add(Me.btnNo)
        Me.flp.Controls.Add(Me.btnYes)
        Me.flp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flp.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flp.Location = New System.Drawing.Point(0, 61)
        Me.flp.Margin = New System.Windows.Forms.Padding(0)
        Me.flp.Name = "flp"
        Me.flp.Size = New System.Drawing.Size(244, 29)
        Me.flp.TabIndex = 6
        '
        'btnNo
        '
        Me.btnNo.BackColor = System.Drawing.SystemColors.Control
        Me.btnNo.Location = New System.Drawing.Point(67, 3)
        Me.btnNo.Name = "btnNo"
        Me.btnNo.Size = New System.Drawing.Size(54, 23)
        Me.btnNo.TabIndex = 1
        Me.btnNo.Text = "No"
        Me.btnNo.UseVisualStyleBackColor = False
        Me.btnNo.Visible = False
        '
        'btnYes
        '
        Me.btnYes.BackColor = System.Drawing.SystemColors.Control
        Me.btnYes.Location = New System.Drawing.Point(7, 3)
        Me.btnYes.Name = "btnYes"
        Me.btnYes.Size = New System.Drawing.Size(54, 23)
        Me.btnYes.TabIndex = 0
        Me.btnYes.Text = "Sì"
        Me.btnYes.UseVisualStyleBackColor = False
        Me.btnYes.Visible = False
        '
        'frmMessageBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(244, 90)
        Me.Controls.Add(Me.tlp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMessageBox"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Attenzione"
        Me.tlp.ResumeLayout(False)
        CType(Me.imgMessage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.flp.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tlp As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents imgMessage As System.Windows.Forms.PictureBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents btnDettagli As System.Windows.Forms.Button
    Friend WithEvents flp As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnNo As System.Windows.Forms.Button
    Friend WithEvents btnYes As System.Windows.Forms.Button
End Class

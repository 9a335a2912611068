<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogin
   Inherits System.Windows.Forms.Form

   'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
   <System.Diagnostics.DebuggerNonUserCode()> _
   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
         If Not (components Is Nothing) Then
            components.Dispose()
         End If
      End If
      MyBase.Dispose(disposing)
   End Sub

   'Richiesto da Progettazione Windows Form
   Private components As System.ComponentModel.IContainer

   Friend WithEvents UsernameLabel As System.Windows.Forms.Label
   Friend WithEvents PasswordLabel As System.Windows.Forms.Label
   Friend WithEvents txtPassword As System.Windows.Forms.TextBox
   Friend WithEvents OK As System.Windows.Forms.Button
   Friend WithEvents Cancel As System.Windows.Forms.Button

   'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
   'Può essere modificata in Progettazione Windows Form.  
   'Non modificarla mediante l'editor del codice.
   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container()
      Me.UsernameLabel = New System.Windows.Forms.Label()
      Me.PasswordLabel = New System.Windows.Forms.Label()
      Me.txtPassword = New System.Windows.Forms.TextBox()
      Me.OK = New System.Windows.Forms.Button()
      Me.Cancel = New System.Windows.Forms.Button()
      Me.TimerLoad = New System.Windows.Forms.Timer(Me.components)
      Me.cmbUtente = New System.Windows.Forms.ComboBox()
      Me.SuspendLayout()
      '
      'UsernameLabel
      '
      Me.UsernameLabel.AutoSize = True
      Me.UsernameLabel.BackColor = System.Drawing.Color.Transparent
      Me.UsernameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.UsernameLabel.ForeColor = System.Drawing.SystemColors.ControlLightLight
      Me.UsernameLabel.Location = New System.Drawing.Point(108, 9)
      Me.UsernameLabel.Name = "UsernameLabel"
      Me.UsernameLabel.Size = New System.Drawing.Size(79, 13)
      Me.UsernameLabel.TabIndex = 0
      Me.UsernameLabel.Text = "&Nome utente"
      Me.UsernameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'PasswordLabel
      '
      Me.PasswordLabel.AutoSize = True
      Me.PasswordLabel.BackColor = System.Drawing.Color.Transparent
      Me.PasswordLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.PasswordLabel.ForeColor = System.Drawing.SystemColors.ControlLightLight
      Me.PasswordLabel.Location = New System.Drawing.Point(123, 35)
      Me.PasswordLabel.Name = "PasswordLabel"
      Me.PasswordLabel.Size = New System.Drawing.Size(61, 13)
      Me.PasswordLabel.TabIndex = 2
      Me.PasswordLabel.Text = "&Password"
      Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'txtPassword
      '
      Me.txtPassword.BackColor = System.Drawing.Color.AliceBlue
      Me.txtPassword.Location = New System.Drawing.Point(193, 32)
      Me.txtPassword.Name = "txtPassword"
      Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
      Me.txtPassword.Size = New System.Drawing.Size(152, 20)
      Me.txtPassword.TabIndex = 3
      '
      'OK
      '
      Me.OK.BackColor = System.Drawing.Color.PaleTurquoise
      Me.OK.Location = New System.Drawing.Point(259, 58)
      Me.OK.Name = "OK"
      Me.OK.Size = New System.Drawing.Size(37, 23)
      Me.OK.TabIndex = 4
      Me.OK.Text = "&OK"
      Me.OK.UseVisualStyleBackColor = False
      '
      'Cancel
      '
      Me.Cancel.BackColor = System.Drawing.Color.PaleTurquoise
      Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.Cancel.Location = New System.Drawing.Point(301, 58)
      Me.Cancel.Name = "Cancel"
      Me.Cancel.Size = New System.Drawing.Size(44, 23)
      Me.Cancel.TabIndex = 5
      Me.Cancel.Text = "&Esci"
      Me.Cancel.UseVisualStyleBackColor = False
      '
      'TimerLoad
      '
      Me.TimerLoad.Interval = 10
      '
      'cmbUtente
      '
      Me.cmbUtente.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
      Me.cmbUtente.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
      Me.cmbUtente.BackColor = System.Drawing.Color.AliceBlue
      Me.cmbUtente.DisplayMember = "user"
      Me.cmbUtente.FormattingEnabled = True
      Me.cmbUtente.Location = New System.Drawing.Point(193, 6)
      Me.cmbUtente.Name = "cmbUtente"
      Me.cmbUtente.Size = New System.Drawing.Size(152, 21)
      Me.cmbUtente.TabIndex = 1
      Me.cmbUtente.ValueMember = "user"
      '
      'frmLogin
      '
      Me.AcceptButton = Me.OK
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.BackgroundImage = My.Resources.Resources.frmLogin
      Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
      Me.CancelButton = Me.Cancel
      Me.ClientSize = New System.Drawing.Size(404, 84)
      Me.ControlBox = False
      Me.Controls.Add(Me.cmbUtente)
      Me.Controls.Add(Me.Cancel)
      Me.Controls.Add(Me.OK)
      Me.Controls.Add(Me.txtPassword)
      Me.Controls.Add(Me.PasswordLabel)
      Me.Controls.Add(Me.UsernameLabel)
      Me.DoubleBuffered = True
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
      Me.MaximizeBox = False
      Me.Name = "frmLogin"
      Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.Text = "   Login"
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
   Friend WithEvents TimerLoad As System.Windows.Forms.Timer
   Friend WithEvents cmbUtente As System.Windows.Forms.ComboBox
End Class

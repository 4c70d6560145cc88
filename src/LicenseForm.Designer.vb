<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LicenseForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblHardwareCode As Label
    Friend WithEvents txtHardwareCode As TextBox
    Friend WithEvents btnCopyCode As Button
    Friend WithEvents groupBoxRequest As GroupBox
    Friend WithEvents txtEmail As TextBox
    Friend WithEvents lblEmail As Label
    Friend WithEvents btnSendRequest As Button
    Friend WithEvents txtName As TextBox
    Friend WithEvents lblName As Label
    Friend WithEvents txtCompany As TextBox
    Friend WithEvents lblCompany As Label
    Friend WithEvents groupBoxLicense As GroupBox
    Friend WithEvents txtLicenseKey As TextBox
    Friend WithEvents lblLicenseKey As Label
    Friend WithEvents btnVerifyLicense As Button
    Friend WithEvents btnDemo As Button

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseForm))
        Me.lblHardwareCode = New System.Windows.Forms.Label()
        Me.txtHardwareCode = New System.Windows.Forms.TextBox()
        Me.btnCopyCode = New System.Windows.Forms.Button()
        Me.groupBoxRequest = New System.Windows.Forms.GroupBox()
        Me.txtCompany = New System.Windows.Forms.TextBox()
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.btnSendRequest = New System.Windows.Forms.Button()
        Me.groupBoxLicense = New System.Windows.Forms.GroupBox()
        Me.txtLicenseKey = New System.Windows.Forms.TextBox()
        Me.lblLicenseKey = New System.Windows.Forms.Label()
        Me.btnVerifyLicense = New System.Windows.Forms.Button()
        Me.btnDemo = New System.Windows.Forms.Button()
        Me.groupBoxRequest.SuspendLayout()
        Me.groupBoxLicense.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblHardwareCode
        '
        Me.lblHardwareCode.AutoSize = True
        Me.lblHardwareCode.Location = New System.Drawing.Point(12, 15)
        Me.lblHardwareCode.Name = "lblHardwareCode"
        Me.lblHardwareCode.Size = New System.Drawing.Size(101, 15)
        Me.lblHardwareCode.TabIndex = 0
        Me.lblHardwareCode.Text = "Codice Hardware:"
        '
        'txtHardwareCode
        '
        Me.txtHardwareCode.Location = New System.Drawing.Point(113, 12)
        Me.txtHardwareCode.Name = "txtHardwareCode"
        Me.txtHardwareCode.ReadOnly = True
        Me.txtHardwareCode.Size = New System.Drawing.Size(300, 23)
        Me.txtHardwareCode.TabIndex = 1
        '
        'btnCopyCode
        '
        Me.btnCopyCode.Location = New System.Drawing.Point(419, 12)
        Me.btnCopyCode.Name = "btnCopyCode"
        Me.btnCopyCode.Size = New System.Drawing.Size(75, 23)
        Me.btnCopyCode.TabIndex = 2
        Me.btnCopyCode.Text = "Copia"
        Me.btnCopyCode.UseVisualStyleBackColor = True
        '
        'groupBoxRequest
        '
        Me.groupBoxRequest.Controls.Add(Me.txtCompany)
        Me.groupBoxRequest.Controls.Add(Me.lblCompany)
        Me.groupBoxRequest.Controls.Add(Me.txtName)
        Me.groupBoxRequest.Controls.Add(Me.lblName)
        Me.groupBoxRequest.Controls.Add(Me.txtEmail)
        Me.groupBoxRequest.Controls.Add(Me.lblEmail)
        Me.groupBoxRequest.Controls.Add(Me.btnSendRequest)
        Me.groupBoxRequest.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxRequest.Location = New System.Drawing.Point(12, 50)
        Me.groupBoxRequest.Name = "groupBoxRequest"
        Me.groupBoxRequest.Size = New System.Drawing.Size(482, 214)
        Me.groupBoxRequest.TabIndex = 3
        Me.groupBoxRequest.TabStop = False
        Me.groupBoxRequest.Text = "Richiesta Attivazione"
        '
        'txtCompany
        '
        Me.txtCompany.Location = New System.Drawing.Point(6, 137)
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.Size = New System.Drawing.Size(470, 23)
        Me.txtCompany.TabIndex = 6
        '
        'lblCompany
        '
        Me.lblCompany.AutoSize = True
        Me.lblCompany.Location = New System.Drawing.Point(6, 119)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(54, 15)
        Me.lblCompany.TabIndex = 5
        Me.lblCompany.Text = "Azienda:"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(6, 93)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(470, 23)
        Me.txtName.TabIndex = 4
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(6, 75)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(44, 15)
        Me.lblName.TabIndex = 3
        Me.lblName.Text = "Nome:"
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(6, 49)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(470, 23)
        Me.txtEmail.TabIndex = 2
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Location = New System.Drawing.Point(6, 31)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(39, 15)
        Me.lblEmail.TabIndex = 1
        Me.lblEmail.Text = "Email:"
        '
        'btnSendRequest
        '
        Me.btnSendRequest.Location = New System.Drawing.Point(6, 179)
        Me.btnSendRequest.Name = "btnSendRequest"
        Me.btnSendRequest.Size = New System.Drawing.Size(470, 24)
        Me.btnSendRequest.TabIndex = 0
        Me.btnSendRequest.Text = "Invia Richiesta Attivazione"
        Me.btnSendRequest.UseVisualStyleBackColor = True
        '
        'groupBoxLicense
        '
        Me.groupBoxLicense.Controls.Add(Me.txtLicenseKey)
        Me.groupBoxLicense.Controls.Add(Me.lblLicenseKey)
        Me.groupBoxLicense.Controls.Add(Me.btnVerifyLicense)
        Me.groupBoxLicense.Controls.Add(Me.btnDemo)
        Me.groupBoxLicense.Location = New System.Drawing.Point(12, 285)
        Me.groupBoxLicense.Name = "groupBoxLicense"
        Me.groupBoxLicense.Size = New System.Drawing.Size(482, 120)
        Me.groupBoxLicense.TabIndex = 4
        Me.groupBoxLicense.TabStop = False
        Me.groupBoxLicense.Text = "Chiave Licenza"
        '
        'txtLicenseKey
        '
        Me.txtLicenseKey.Location = New System.Drawing.Point(6, 42)
        Me.txtLicenseKey.Multiline = True
        Me.txtLicenseKey.Name = "txtLicenseKey"
        Me.txtLicenseKey.Size = New System.Drawing.Size(470, 40)
        Me.txtLicenseKey.TabIndex = 2
        '
        'lblLicenseKey
        '
        Me.lblLicenseKey.AutoSize = True
        Me.lblLicenseKey.Location = New System.Drawing.Point(6, 24)
        Me.lblLicenseKey.Name = "lblLicenseKey"
        Me.lblLicenseKey.Size = New System.Drawing.Size(82, 15)
        Me.lblLicenseKey.TabIndex = 1
        Me.lblLicenseKey.Text = "Incolla chiave:"
        '
        'btnVerifyLicense
        '
        Me.btnVerifyLicense.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVerifyLicense.Location = New System.Drawing.Point(6, 88)
        Me.btnVerifyLicense.Name = "btnVerifyLicense"
        Me.btnVerifyLicense.Size = New System.Drawing.Size(232, 23)
        Me.btnVerifyLicense.TabIndex = 0
        Me.btnVerifyLicense.Text = "Verifica Licenza"
        Me.btnVerifyLicense.UseVisualStyleBackColor = True
        '
        'btnDemo
        '
        Me.btnDemo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDemo.Location = New System.Drawing.Point(244, 88)
        Me.btnDemo.Name = "btnDemo"
        Me.btnDemo.Size = New System.Drawing.Size(232, 23)
        Me.btnDemo.TabIndex = 3
        Me.btnDemo.Text = "Demo"
        Me.btnDemo.UseVisualStyleBackColor = True
        '
        'LicenseForm
        '
        Me.AcceptButton = Me.btnVerifyLicense
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(506, 417)
        Me.Controls.Add(Me.groupBoxLicense)
        Me.Controls.Add(Me.groupBoxRequest)
        Me.Controls.Add(Me.btnCopyCode)
        Me.Controls.Add(Me.txtHardwareCode)
        Me.Controls.Add(Me.lblHardwareCode)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LicenseForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Protezione Software"
        Me.groupBoxRequest.ResumeLayout(False)
        Me.groupBoxRequest.PerformLayout()
        Me.groupBoxLicense.ResumeLayout(False)
        Me.groupBoxLicense.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

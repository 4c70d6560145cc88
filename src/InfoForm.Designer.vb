<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class InfoForm
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InfoForm))
        Me.lblLicenseStatus = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.pictureBoxLogo = New System.Windows.Forms.PictureBox()
        Me.lblAuthor = New System.Windows.Forms.Label()
        Me.btnCheckUpdates = New System.Windows.Forms.Button()
        CType(Me.pictureBoxLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblLicenseStatus
        '
        Me.lblLicenseStatus.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblLicenseStatus.Location = New System.Drawing.Point(12, 9)
        Me.lblLicenseStatus.Name = "lblLicenseStatus"
        Me.lblLicenseStatus.Size = New System.Drawing.Size(396, 25)
        Me.lblLicenseStatus.TabIndex = 0
        Me.lblLicenseStatus.Text = "Stato Licenza: OK"
        Me.lblLicenseStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Location = New System.Drawing.Point(12, 34)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(396, 25)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "ScadaViewer"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(12, 59)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(396, 17)
        Me.lblVersion.TabIndex = 2
        Me.lblVersion.Text = "Versione: 1.3.1.1 - dd/MM/yyyy HH:mm"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pictureBoxLogo
        '
        Me.pictureBoxLogo.Image = CType(resources.GetObject("pictureBoxLogo.Image"), System.Drawing.Image)
        Me.pictureBoxLogo.InitialImage = Nothing
        Me.pictureBoxLogo.Location = New System.Drawing.Point(12, 139)
        Me.pictureBoxLogo.Name = "pictureBoxLogo"
        Me.pictureBoxLogo.Size = New System.Drawing.Size(396, 79)
        Me.pictureBoxLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pictureBoxLogo.TabIndex = 4
        Me.pictureBoxLogo.TabStop = False
        '
        'lblAuthor
        '
        Me.lblAuthor.Location = New System.Drawing.Point(12, 221)
        Me.lblAuthor.Name = "lblAuthor"
        Me.lblAuthor.Size = New System.Drawing.Size(396, 22)
        Me.lblAuthor.TabIndex = 5
        Me.lblAuthor.Text = "Sviluppato da SOLRENIA - www.solrenia.com"
        Me.lblAuthor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnCheckUpdates
        '
        Me.btnCheckUpdates.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCheckUpdates.Location = New System.Drawing.Point(130, 79)
        Me.btnCheckUpdates.Name = "btnCheckUpdates"
        Me.btnCheckUpdates.Size = New System.Drawing.Size(159, 26)
        Me.btnCheckUpdates.TabIndex = 6
        Me.btnCheckUpdates.Text = "Controlla aggiornamenti"
        Me.btnCheckUpdates.UseVisualStyleBackColor = True
        '
        'InfoForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(420, 252)
        Me.Controls.Add(Me.btnCheckUpdates)
        Me.Controls.Add(Me.lblAuthor)
        Me.Controls.Add(Me.pictureBoxLogo)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblLicenseStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "InfoForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Informazioni"
        CType(Me.pictureBoxLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblLicenseStatus As Label
    Friend WithEvents lblTitle As Label
    Friend WithEvents lblVersion As Label
    Friend WithEvents pictureBoxLogo As PictureBox
    Friend WithEvents lblAuthor As Label
    Friend WithEvents btnCheckUpdates As Button
End Class

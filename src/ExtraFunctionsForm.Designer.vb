<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExtraFunctionsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExtraFunctionsForm))
        Me.groupBoxLanguage = New System.Windows.Forms.GroupBox()
        Me.comboLanguage = New System.Windows.Forms.ComboBox()
        Me.groupBoxEncoding = New System.Windows.Forms.GroupBox()
        Me.comboEncoding = New System.Windows.Forms.ComboBox()
        Me.groupBoxLiveFolder = New System.Windows.Forms.GroupBox()
        Me.txtLiveFolderPath = New System.Windows.Forms.TextBox()
        Me.btnBrowseLiveFolder = New System.Windows.Forms.Button()
        Me.groupBoxPrint = New System.Windows.Forms.GroupBox()
        Me.radioPrintPrinter = New System.Windows.Forms.RadioButton()
        Me.radioPrintPdf = New System.Windows.Forms.RadioButton()
        Me.groupBoxArchiveLabels = New System.Windows.Forms.GroupBox()
        Me.txtArchiveLabelLive = New System.Windows.Forms.TextBox()
        Me.lblArchiveLabelLive = New System.Windows.Forms.Label()
        Me.txtArchiveLabelDatabase = New System.Windows.Forms.TextBox()
        Me.lblArchiveLabelDatabase = New System.Windows.Forms.Label()
        Me.groupBoxDatabase = New System.Windows.Forms.GroupBox()
        Me.btnRebuildIndex = New System.Windows.Forms.Button()
        Me.btnOptimizeDatabase = New System.Windows.Forms.Button()
        Me.btnClearDatabase = New System.Windows.Forms.Button()
        Me.groupBoxDebug = New System.Windows.Forms.GroupBox()
        Me.chkEnableLogs = New System.Windows.Forms.CheckBox()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.groupBoxLanguage.SuspendLayout()
        Me.groupBoxEncoding.SuspendLayout()
        Me.groupBoxLiveFolder.SuspendLayout()
        Me.groupBoxPrint.SuspendLayout()
        Me.groupBoxArchiveLabels.SuspendLayout()
        Me.groupBoxDatabase.SuspendLayout()
        Me.groupBoxDebug.SuspendLayout()
        Me.SuspendLayout()
        '
        'groupBoxLanguage
        '
        Me.groupBoxLanguage.Controls.Add(Me.comboLanguage)
        Me.groupBoxLanguage.Location = New System.Drawing.Point(12, 12)
        Me.groupBoxLanguage.Name = "groupBoxLanguage"
        Me.groupBoxLanguage.Size = New System.Drawing.Size(376, 60)
        Me.groupBoxLanguage.TabIndex = 0
        Me.groupBoxLanguage.TabStop = False
        Me.groupBoxLanguage.Text = "Lingua"
        '
        'comboLanguage
        '
        Me.comboLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboLanguage.FormattingEnabled = True
        Me.comboLanguage.Items.AddRange(New Object() {"Italiano", "English", "Français"})
        Me.comboLanguage.Location = New System.Drawing.Point(6, 28)
        Me.comboLanguage.Name = "comboLanguage"
        Me.comboLanguage.Size = New System.Drawing.Size(364, 23)
        Me.comboLanguage.TabIndex = 0
        '
        'groupBoxEncoding
        '
        Me.groupBoxEncoding.Controls.Add(Me.comboEncoding)
        Me.groupBoxEncoding.Location = New System.Drawing.Point(12, 78)
        Me.groupBoxEncoding.Name = "groupBoxEncoding"
        Me.groupBoxEncoding.Size = New System.Drawing.Size(376, 80)
        Me.groupBoxEncoding.TabIndex = 0
        Me.groupBoxEncoding.TabStop = False
        Me.groupBoxEncoding.Text = "Codifica File"
        '
        'comboEncoding
        '
        Me.comboEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEncoding.FormattingEnabled = True
        Me.comboEncoding.Items.AddRange(New Object() {"utf-8", "cp1252", "latin1"})
        Me.comboEncoding.Location = New System.Drawing.Point(6, 35)
        Me.comboEncoding.Name = "comboEncoding"
        Me.comboEncoding.Size = New System.Drawing.Size(364, 23)
        Me.comboEncoding.TabIndex = 0
        '
        'groupBoxLiveFolder
        '
        Me.groupBoxLiveFolder.Controls.Add(Me.txtLiveFolderPath)
        Me.groupBoxLiveFolder.Controls.Add(Me.btnBrowseLiveFolder)
        Me.groupBoxLiveFolder.Location = New System.Drawing.Point(12, 164)
        Me.groupBoxLiveFolder.Name = "groupBoxLiveFolder"
        Me.groupBoxLiveFolder.Size = New System.Drawing.Size(376, 78)
        Me.groupBoxLiveFolder.TabIndex = 5
        Me.groupBoxLiveFolder.TabStop = False
        Me.groupBoxLiveFolder.Text = "Cartella Dati Live"
        '
        'txtLiveFolderPath
        '
        Me.txtLiveFolderPath.Location = New System.Drawing.Point(6, 28)
        Me.txtLiveFolderPath.Name = "txtLiveFolderPath"
        Me.txtLiveFolderPath.ReadOnly = True
        Me.txtLiveFolderPath.Size = New System.Drawing.Size(280, 23)
        Me.txtLiveFolderPath.TabIndex = 0
        '
        'btnBrowseLiveFolder
        '
        Me.btnBrowseLiveFolder.Location = New System.Drawing.Point(292, 27)
        Me.btnBrowseLiveFolder.Name = "btnBrowseLiveFolder"
        Me.btnBrowseLiveFolder.Size = New System.Drawing.Size(78, 25)
        Me.btnBrowseLiveFolder.TabIndex = 1
        Me.btnBrowseLiveFolder.Text = "Sfoglia..."
        Me.btnBrowseLiveFolder.UseVisualStyleBackColor = True
        '
        'groupBoxPrint
        '
        Me.groupBoxPrint.Controls.Add(Me.radioPrintPrinter)
        Me.groupBoxPrint.Controls.Add(Me.radioPrintPdf)
        Me.groupBoxPrint.Location = New System.Drawing.Point(12, 248)
        Me.groupBoxPrint.Name = "groupBoxPrint"
        Me.groupBoxPrint.Size = New System.Drawing.Size(376, 78)
        Me.groupBoxPrint.TabIndex = 6
        Me.groupBoxPrint.TabStop = False
        Me.groupBoxPrint.Text = "Modalità Stampa"
        '
        'radioPrintPrinter
        '
        Me.radioPrintPrinter.AutoSize = True
        Me.radioPrintPrinter.Location = New System.Drawing.Point(6, 48)
        Me.radioPrintPrinter.Name = "radioPrintPrinter"
        Me.radioPrintPrinter.Size = New System.Drawing.Size(200, 19)
        Me.radioPrintPrinter.TabIndex = 1
        Me.radioPrintPrinter.Text = "Stampa su stampante di sistema"
        Me.radioPrintPrinter.UseVisualStyleBackColor = True
        '
        'radioPrintPdf
        '
        Me.radioPrintPdf.AutoSize = True
        Me.radioPrintPdf.Checked = True
        Me.radioPrintPdf.Location = New System.Drawing.Point(6, 22)
        Me.radioPrintPdf.Name = "radioPrintPdf"
        Me.radioPrintPdf.Size = New System.Drawing.Size(140, 19)
        Me.radioPrintPdf.TabIndex = 0
        Me.radioPrintPdf.TabStop = True
        Me.radioPrintPdf.Text = "Esporta su file PDF"
        Me.radioPrintPdf.UseVisualStyleBackColor = True
        '
        'groupBoxArchiveLabels
        '
        Me.groupBoxArchiveLabels.Controls.Add(Me.txtArchiveLabelLive)
        Me.groupBoxArchiveLabels.Controls.Add(Me.lblArchiveLabelLive)
        Me.groupBoxArchiveLabels.Controls.Add(Me.txtArchiveLabelDatabase)
        Me.groupBoxArchiveLabels.Controls.Add(Me.lblArchiveLabelDatabase)
        Me.groupBoxArchiveLabels.Location = New System.Drawing.Point(12, 332)
        Me.groupBoxArchiveLabels.Name = "groupBoxArchiveLabels"
        Me.groupBoxArchiveLabels.Size = New System.Drawing.Size(376, 118)
        Me.groupBoxArchiveLabels.TabIndex = 7
        Me.groupBoxArchiveLabels.TabStop = False
        Me.groupBoxArchiveLabels.Text = "Etichetta Versione Archivio"
        '
        'txtArchiveLabelLive
        '
        Me.txtArchiveLabelLive.Location = New System.Drawing.Point(6, 86)
        Me.txtArchiveLabelLive.Name = "txtArchiveLabelLive"
        Me.txtArchiveLabelLive.Size = New System.Drawing.Size(364, 23)
        Me.txtArchiveLabelLive.TabIndex = 3
        '
        'lblArchiveLabelLive
        '
        Me.lblArchiveLabelLive.AutoSize = True
        Me.lblArchiveLabelLive.Location = New System.Drawing.Point(6, 68)
        Me.lblArchiveLabelLive.Name = "lblArchiveLabelLive"
        Me.lblArchiveLabelLive.Size = New System.Drawing.Size(110, 15)
        Me.lblArchiveLabelLive.TabIndex = 2
        Me.lblArchiveLabelLive.Text = "Modalità live:"
        '
        'txtArchiveLabelDatabase
        '
        Me.txtArchiveLabelDatabase.Location = New System.Drawing.Point(6, 38)
        Me.txtArchiveLabelDatabase.Name = "txtArchiveLabelDatabase"
        Me.txtArchiveLabelDatabase.Size = New System.Drawing.Size(364, 23)
        Me.txtArchiveLabelDatabase.TabIndex = 1
        '
        'lblArchiveLabelDatabase
        '
        Me.lblArchiveLabelDatabase.AutoSize = True
        Me.lblArchiveLabelDatabase.Location = New System.Drawing.Point(6, 20)
        Me.lblArchiveLabelDatabase.Name = "lblArchiveLabelDatabase"
        Me.lblArchiveLabelDatabase.Size = New System.Drawing.Size(130, 15)
        Me.lblArchiveLabelDatabase.TabIndex = 0
        Me.lblArchiveLabelDatabase.Text = "Modalità database:"
        '
        'groupBoxDatabase
        '
        Me.groupBoxDatabase.Controls.Add(Me.btnRebuildIndex)
        Me.groupBoxDatabase.Controls.Add(Me.btnOptimizeDatabase)
        Me.groupBoxDatabase.Controls.Add(Me.btnClearDatabase)
        Me.groupBoxDatabase.Location = New System.Drawing.Point(12, 456)
        Me.groupBoxDatabase.Name = "groupBoxDatabase"
        Me.groupBoxDatabase.Size = New System.Drawing.Size(376, 150)
        Me.groupBoxDatabase.TabIndex = 1
        Me.groupBoxDatabase.TabStop = False
        Me.groupBoxDatabase.Text = "Gestione Database"
        '
        'btnRebuildIndex
        '
        Me.btnRebuildIndex.Location = New System.Drawing.Point(6, 89)
        Me.btnRebuildIndex.Name = "btnRebuildIndex"
        Me.btnRebuildIndex.Size = New System.Drawing.Size(364, 23)
        Me.btnRebuildIndex.TabIndex = 2
        Me.btnRebuildIndex.Text = "Ricostruisci Indice Date/Cabine"
        Me.btnRebuildIndex.UseVisualStyleBackColor = True
        '
        'btnOptimizeDatabase
        '
        Me.btnOptimizeDatabase.Location = New System.Drawing.Point(6, 60)
        Me.btnOptimizeDatabase.Name = "btnOptimizeDatabase"
        Me.btnOptimizeDatabase.Size = New System.Drawing.Size(364, 23)
        Me.btnOptimizeDatabase.TabIndex = 1
        Me.btnOptimizeDatabase.Text = "Ottimizza e Compatta Database"
        Me.btnOptimizeDatabase.UseVisualStyleBackColor = True
        '
        'btnClearDatabase
        '
        Me.btnClearDatabase.Location = New System.Drawing.Point(6, 31)
        Me.btnClearDatabase.Name = "btnClearDatabase"
        Me.btnClearDatabase.Size = New System.Drawing.Size(364, 23)
        Me.btnClearDatabase.TabIndex = 0
        Me.btnClearDatabase.Text = "Svuota Database"
        Me.btnClearDatabase.UseVisualStyleBackColor = True
        '
        'groupBoxDebug
        '
        Me.groupBoxDebug.Controls.Add(Me.chkEnableLogs)
        Me.groupBoxDebug.Location = New System.Drawing.Point(12, 612)
        Me.groupBoxDebug.Name = "groupBoxDebug"
        Me.groupBoxDebug.Size = New System.Drawing.Size(376, 60)
        Me.groupBoxDebug.TabIndex = 2
        Me.groupBoxDebug.TabStop = False
        Me.groupBoxDebug.Text = "Debug e Log"
        '
        'chkEnableLogs
        '
        Me.chkEnableLogs.AutoSize = True
        Me.chkEnableLogs.Location = New System.Drawing.Point(6, 28)
        Me.chkEnableLogs.Name = "chkEnableLogs"
        Me.chkEnableLogs.Size = New System.Drawing.Size(200, 19)
        Me.chkEnableLogs.TabIndex = 0
        Me.chkEnableLogs.Text = "Abilita log di debug (debug.log)"
        Me.chkEnableLogs.UseVisualStyleBackColor = True
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(232, 678)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 3
        Me.btnApply.Text = "Applica"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(313, 678)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Annulla"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ExtraFunctionsForm
        '
        Me.AcceptButton = Me.btnApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(400, 713)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.groupBoxDebug)
        Me.Controls.Add(Me.groupBoxArchiveLabels)
        Me.Controls.Add(Me.groupBoxPrint)
        Me.Controls.Add(Me.groupBoxLiveFolder)
        Me.Controls.Add(Me.groupBoxDatabase)
        Me.Controls.Add(Me.groupBoxEncoding)
        Me.Controls.Add(Me.groupBoxLanguage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExtraFunctionsForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Impostazioni"
        Me.groupBoxLanguage.ResumeLayout(False)
        Me.groupBoxEncoding.ResumeLayout(False)
        Me.groupBoxLiveFolder.ResumeLayout(False)
        Me.groupBoxLiveFolder.PerformLayout()
        Me.groupBoxPrint.ResumeLayout(False)
        Me.groupBoxPrint.PerformLayout()
        Me.groupBoxArchiveLabels.ResumeLayout(False)
        Me.groupBoxArchiveLabels.PerformLayout()
        Me.groupBoxDatabase.ResumeLayout(False)
        Me.groupBoxDebug.ResumeLayout(False)
        Me.groupBoxDebug.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents groupBoxLanguage As GroupBox
    Friend WithEvents comboLanguage As ComboBox
    Friend WithEvents groupBoxEncoding As GroupBox
    Friend WithEvents comboEncoding As ComboBox
    Friend WithEvents groupBoxLiveFolder As GroupBox
    Friend WithEvents txtLiveFolderPath As TextBox
    Friend WithEvents btnBrowseLiveFolder As Button
    Friend WithEvents groupBoxPrint As GroupBox
    Friend WithEvents radioPrintPdf As RadioButton
    Friend WithEvents radioPrintPrinter As RadioButton
    Friend WithEvents groupBoxArchiveLabels As GroupBox
    Friend WithEvents lblArchiveLabelDatabase As Label
    Friend WithEvents txtArchiveLabelDatabase As TextBox
    Friend WithEvents lblArchiveLabelLive As Label
    Friend WithEvents txtArchiveLabelLive As TextBox
    Friend WithEvents groupBoxDatabase As GroupBox
    Friend WithEvents btnClearDatabase As Button
    Friend WithEvents btnOptimizeDatabase As Button
    Friend WithEvents btnRebuildIndex As Button
    Friend WithEvents groupBoxDebug As GroupBox
    Friend WithEvents chkEnableLogs As CheckBox
    Friend WithEvents btnApply As Button
    Friend WithEvents btnCancel As Button
End Class

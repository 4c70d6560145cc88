<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DataTableForm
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

    ' NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    ' Può essere modificata in Progettazione Windows Form.  
    ' Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataTableForm))
        Me.dataGridView = New DataGridView()
        Me.btnClose = New Button()
        CType(Me.dataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' dataGridView
        ' 
        Me.dataGridView.AllowUserToAddRows = False
        Me.dataGridView.AllowUserToDeleteRows = False
        Me.dataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridView.Dock = DockStyle.Fill
        Me.dataGridView.Location = New Point(0, 0)
        Me.dataGridView.Name = "dataGridView"
        Me.dataGridView.ReadOnly = True
        Me.dataGridView.Size = New Size(1100, 465)
        Me.dataGridView.TabIndex = 0
        ' 
        ' btnClose
        ' 
        Me.btnClose.DialogResult = DialogResult.Cancel
        Me.btnClose.Dock = DockStyle.Bottom
        Me.btnClose.Location = New Point(0, 465)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New Size(1100, 35)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Chiudi"
        Me.btnClose.UseVisualStyleBackColor = True
        ' 
        ' DataTableForm
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = Me.btnClose
        ClientSize = New Size(1100, 500)
        Controls.Add(Me.dataGridView)
        Controls.Add(Me.btnClose)
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        Name = "DataTableForm"
        StartPosition = FormStartPosition.CenterParent
        Text = "Dati Database"
        CType(Me.dataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents dataGridView As DataGridView
    Friend WithEvents btnClose As Button
End Class

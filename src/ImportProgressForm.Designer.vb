Partial Class ImportProgressForm
    Inherits Form

    ''' <summary>
    ''' Rilascia le risorse gestite ed eventualmente gestite.
    ''' </summary>
    ''' <param name="disposing">True per rilasciare risorse gestite ed eventualmente gestite, False solo per rilasciare risorse non gestite.</param>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Rilascia le risorse gestite qui (oggetti che implementano IDisposable)
                If btnCancel IsNot Nothing Then
                    RemoveHandler btnCancel.Click, AddressOf BtnCancel_Click
                End If
            End If
            Me.disposedValue = True
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Inizializza i componenti grafici della form.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.progressBar = New ProgressBar()
        Me.lblStatus = New Label()
        Me.lblPercent = New Label()
        Me.btnCancel = New Button()
        Me.SuspendLayout()
        ' 
        ' progressBar
        ' 
        Me.progressBar.Location = New Point(12, 50)
        Me.progressBar.Name = "progressBar"
        Me.progressBar.Size = New Size(460, 23)
        Me.progressBar.Style = ProgressBarStyle.Continuous
        Me.progressBar.TabIndex = 0
        ' 
        ' lblStatus
        ' 
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New Point(12, 12)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New Size(50, 15)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "In attesa..."
        ' 
        ' lblPercent
        ' 
        Me.lblPercent.AutoSize = True
        Me.lblPercent.Location = New Point(422, 54)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New Size(25, 15)
        Me.lblPercent.TabIndex = 2
        Me.lblPercent.Text = "0%"
        Me.lblPercent.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' btnCancel
        ' 
        Me.btnCancel.Location = New Point(397, 85)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Annulla"
        Me.btnCancel.UseVisualStyleBackColor = True
        AddHandler btnCancel.Click, AddressOf BtnCancel_Click
        ' 
        ' ImportProgressForm
        ' 
        Me.ClientSize = New Size(484, 120)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblPercent)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.progressBar)
        Me.Name = "ImportProgressForm"
        Me.Text = "Importazione Dati"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Private progressBar As ProgressBar
    Private lblStatus As Label
    Private lblPercent As Label
    Private btnCancel As Button
End Class

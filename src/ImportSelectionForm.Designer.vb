Partial Class ImportSelectionForm
    Inherits Form

    ''' <summary>
    ''' Rilascia le risorse gestite ed eventualmente gestite.
    ''' </summary>
    ''' <param name="disposing">True per rilasciare risorse gestite ed eventualmente gestite, False solo per rilasciare risorse non gestite.</param>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Rilascia le risorse gestite qui (oggetti che implementano IDisposable)
                If btnFile IsNot Nothing Then
                    RemoveHandler Me.btnFile.Click, AddressOf BtnFile_Click
                End If

                If btnFolder IsNot Nothing Then
                    RemoveHandler Me.btnFolder.Click, AddressOf BtnFolder_Click
                End If

                If fileIconBitmap IsNot Nothing Then
                    fileIconBitmap.Dispose()
                    fileIconBitmap = Nothing
                End If

                If folderIconBitmap IsNot Nothing Then
                    folderIconBitmap.Dispose()
                    folderIconBitmap = Nothing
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
        Me.btnFile = New System.Windows.Forms.Button()
        Me.btnFolder = New System.Windows.Forms.Button()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        ' 
        ' lblTitle
        ' 
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New Drawing.Font("Segoe UI", 10.0!, FontStyle.Bold)
        Me.lblTitle.Location = New Drawing.Point(12, 15)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New Drawing.Size(280, 19)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Seleziona il tipo di importazione:"
        Me.lblTitle.TextAlign = Drawing.ContentAlignment.MiddleCenter
        '
        'btnFile
        '
        Me.btnFile.Font = New Drawing.Font("Segoe UI", 10.0!, FontStyle.Bold)
        Me.btnFile.Location = New Drawing.Point(20, 50)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.Size = New Drawing.Size(120, 90)
        Me.btnFile.TabIndex = 1
        Me.btnFile.Text = "File"
        Me.btnFile.UseVisualStyleBackColor = True
        Me.btnFile.ImageAlign = Drawing.ContentAlignment.TopCenter
        Me.btnFile.TextAlign = Drawing.ContentAlignment.BottomCenter
        Me.btnFile.Padding = New Padding(5, 10, 5, 5)

        ' Icona file
        fileIconBitmap = CreateFileIcon()
        Me.btnFile.Image = fileIconBitmap
        AddHandler Me.btnFile.Click, AddressOf BtnFile_Click
        ' 
        ' btnFolder
        ' 
        Me.btnFolder.Font = New Drawing.Font("Segoe UI", 10.0!, FontStyle.Bold)
        Me.btnFolder.Location = New Drawing.Point(164, 50)
        Me.btnFolder.Name = "btnFolder"
        Me.btnFolder.Size = New Drawing.Size(120, 90)
        Me.btnFolder.TabIndex = 2
        Me.btnFolder.Text = "Cartella"
        Me.btnFolder.UseVisualStyleBackColor = True
        Me.btnFolder.ImageAlign = Drawing.ContentAlignment.TopCenter
        Me.btnFolder.TextAlign = Drawing.ContentAlignment.BottomCenter
        Me.btnFolder.Padding = New Padding(5, 10, 5, 5)

        ' Icona cartella
        folderIconBitmap = CreateFolderIcon()
        Me.btnFolder.Image = folderIconBitmap

        AddHandler Me.btnFolder.Click, AddressOf BtnFolder_Click
        ' 
        ' ImportSelectionForm
        ' 
        Me.ClientSize = New Drawing.Size(304, 160)
        Me.Controls.Add(Me.btnFolder)
        Me.Controls.Add(Me.btnFile)
        Me.Controls.Add(Me.lblTitle)
        Me.Name = "ImportSelectionForm"
        Me.Text = "Tipo di Importazione"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private btnFile As Button
    Private btnFolder As Button
    Private lblTitle As Label
End Class

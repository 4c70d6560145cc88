''' <summary>
''' Shows an about dialog with localized title, version, author and license status, an embedded
''' logo, and a clickable title, author and logo that open web pages in the default browser. The
''' caller sets LicenseValid before showing the form, because the Load handler reads it once to
''' choose the status text and colour. The update button checks for updates through UpdateChecker
''' and asks the user whether to install. If the user agrees, it passes the download URL to
''' DownloadAndInstallUpdateAsync, which downloads through UpdateInstaller, starts the installer and
''' exits the application. Each step disables the button while it works and restores it afterwards.
''' </summary>
Public Class InfoForm
    Private Const SCADAVIEWER_URL As String = "https://www.solrenia.com/software/applicazioni/scadaviewer-professional-visualizzatore-dati-scada-avanzato"
    Private Const SOLRENIA_URL As String = "https://www.solrenia.com"

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' This is read only in the Load handler, so it must be set before the form is shown, and
    ''' changing it later does not update the label. The default False shows the invalid-license
    ''' text in red.
    ''' </summary>
    Public Property LicenseValid As Boolean = False

    ''' <summary>
    ''' The labels are filled from LanguageManager keys, so the text follows the current language.
    ''' The version label passes VersionInfo.FullVersionDisplay as an argument to the
    ''' InfoForm.lblVersion string.
    ''' </summary>
    Private Sub InfoForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Classes.LanguageManager.GetString("InfoForm.Title")
        lblTitle.Text = Classes.LanguageManager.GetString("InfoForm.lblTitle")
        lblVersion.Text = Classes.LanguageManager.GetString("InfoForm.lblVersion", VersionInfo.FullVersionDisplay)
        lblAuthor.Text = Classes.LanguageManager.GetString("InfoForm.lblAuthor")

        If LicenseValid Then
            lblLicenseStatus.Text = Classes.LanguageManager.GetString("InfoForm.lblLicenseValid")
            lblLicenseStatus.ForeColor = Color.Green
        Else
            lblLicenseStatus.Text = Classes.LanguageManager.GetString("InfoForm.lblLicenseInvalid")
            lblLicenseStatus.ForeColor = Color.Red
        End If

        ' Carica logo dalle risorse incorporate
        Try
            Dim assembly = System.Reflection.Assembly.GetExecutingAssembly()
            ' The manifest name is the root namespace plus the folder and file name. If it does
            ' not match, GetManifestResourceStream returns Nothing and the picture stays empty
            ' with no error.
            Dim resourceName = "ScadaViewer.Resources.Logo_SOLRENIA_Trasparente_V4_low.png"
            Using s = assembly.GetManifestResourceStream(resourceName)
                If s IsNot Nothing Then
                    ' A copy, so the image does not depend on the stream that Using closes.
                    Using logo = Image.FromStream(s)
                        pictureBoxLogo.Image = New Bitmap(logo)
                    End Using
                End If
            End Using
        Catch ex As Exception
            ' Se il logo non è disponibile, l'immagine sarà vuota
        End Try
        ' The hand cursor and click handler are set even when no logo was loaded, so clicking the
        ' empty box still opens the site.
        pictureBoxLogo.Cursor = Cursors.Hand
        AddHandler pictureBoxLogo.Click, AddressOf PictureBoxLogo_Click

        ' Rendi cliccabili i link (titolo ScadaViewer e autore SOLRENIA)
        lblTitle.Cursor = Cursors.Hand
        ' Blue text with a hand cursor makes the labels look like links. The handlers are added
        ' here, once each time the form loads.
        lblTitle.ForeColor = Color.Blue
        AddHandler lblTitle.Click, AddressOf LblTitle_Click

        lblAuthor.Cursor = Cursors.Hand
        lblAuthor.ForeColor = Color.Blue
        AddHandler lblAuthor.Click, AddressOf LblAuthor_Click

        btnCheckUpdates.Text = Classes.LanguageManager.GetString("InfoForm.btnCheckUpdates")
        AddHandler btnCheckUpdates.Click, AddressOf BtnCheckUpdates_Click


    End Sub

    ''' <summary>
    ''' Gestisce il click sul logo - apre www.solrenia.com
    ''' </summary>
    Private Sub PictureBoxLogo_Click(sender As Object, e As EventArgs)
        ' UseShellExecute = True makes the shell open the URL in the default browser; without it,
        ' Process.Start would treat the URL as a program to run. Any failure is reported with
        ' Msg.BrowserError, which carries the exception message.
        Try
            Diagnostics.Process.Start(New ProcessStartInfo With {
                .FileName = SOLRENIA_URL,
                .UseShellExecute = True
            })
        Catch ex As Exception
            MessageBox.Show(Classes.LanguageManager.GetString("Msg.BrowserError", ex.Message), Classes.LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Gestisce il click sul titolo "ScadaViewer" - apre pagina di download
    ''' </summary>
    Private Sub LblTitle_Click(sender As Object, e As EventArgs)
        Try
            ' This follows the same pattern as the logo handler but opens the product page
            ' constant.
            Diagnostics.Process.Start(New ProcessStartInfo With {
                .FileName = SCADAVIEWER_URL,
                .UseShellExecute = True
            })
        Catch ex As Exception
            MessageBox.Show(Classes.LanguageManager.GetString("Msg.BrowserError", ex.Message), Classes.LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Gestisce il click su "Sviluppato da SOLRENIA - www.solrenia.com" - apre www.solrenia.com
    ''' </summary>
    Private Sub LblAuthor_Click(sender As Object, e As EventArgs)
        Try
            ' This opens the same site as the logo click.
            Diagnostics.Process.Start(New ProcessStartInfo With {
                .FileName = SOLRENIA_URL,
                .UseShellExecute = True
            })
        Catch ex As Exception
            MessageBox.Show(Classes.LanguageManager.GetString("Msg.BrowserError", ex.Message), Classes.LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Controlla manualmente se sono disponibili nuovi aggiornamenti
    ''' </summary>
    Private Async Sub BtnCheckUpdates_Click(sender As Object, e As EventArgs)
        ' Disabling and relabelling the button before the await stops the user from starting a
        ' second check while one is running. An exception thrown during the check lands in the
        ' Catch, which restores the button.
        Try
            btnCheckUpdates.Enabled = False
            btnCheckUpdates.Text = Classes.LanguageManager.GetString("InfoForm.btnCheckUpdatesChecking")

            Dim result = Await Classes.UpdateChecker.CheckForUpdatesAsync()

            ' The button is restored before any dialog appears, so it is usable again while the
            ' user reads the result. A later download disables it again.
            btnCheckUpdates.Enabled = True
            btnCheckUpdates.Text = Classes.LanguageManager.GetString("InfoForm.btnCheckUpdates")

            ' When Success is False, nothing is shown to the user; only a successful check reports
            ' either an available update or none.
            If result.Success Then
                If result.UpdateAvailable Then
                    Dim answer As DialogResult = MessageBox.Show(
                        Classes.LanguageManager.GetString("InfoForm.MsgUpdateAvailable", result.RemoteVersion),
                        Classes.LanguageManager.GetString("InfoForm.Title"),
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Information)

                    ' Aggiorna solo se l'utente ha cliccato Si
                    If answer = DialogResult.Yes AndAlso Not String.IsNullOrEmpty(result.DownloadUrl) Then
                        ' A Yes answer with an empty DownloadUrl does nothing. The download method
                        ' handles its own errors and restores the button, so this await normally
                        ' returns without throwing.
                        Await DownloadAndInstallUpdateAsync(result.DownloadUrl)
                    End If
                Else
                    MessageBox.Show(
                        Classes.LanguageManager.GetString("InfoForm.MsgNoUpdate"),
                        Classes.LanguageManager.GetString("InfoForm.Title"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            btnCheckUpdates.Enabled = True
            btnCheckUpdates.Text = Classes.LanguageManager.GetString("InfoForm.btnCheckUpdates")
            ' The failure is written only when DebugLogger is enabled, and the user sees no
            ' message box for it.
            If Classes.DebugLogger.Enabled Then
                Classes.DebugLogger.WriteLog(
                    "InfoForm.BtnCheckUpdates_Click",
                    "Errore verifica aggiornamenti",
                    New Dictionary(Of String, Object) From {
                        {"error", ex.Message},
                        {"stack", ex.StackTrace}
                    },
                    "debug-session",
                    "run1",
                    "")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Scarica e installa l'aggiornamento disponibile
    ''' </summary>
    Private Async Function DownloadAndInstallUpdateAsync(downloadUrl As String) As Task
        ' This is called only from the update check, after the user accepted, with a non-empty
        ' URL.
        btnCheckUpdates.Enabled = False
        btnCheckUpdates.Text = Classes.LanguageManager.GetString("InfoForm.btnCheckUpdatesDownloading")

        Try
            ' UpdateInstaller derives the local installer path from the URL, and the download is
            ' written to that path.
            Dim tempPath As String = Classes.UpdateInstaller.GetInstallerTempPath(downloadUrl)

            Dim downloadResult = Await Classes.UpdateInstaller.DownloadUpdateAsync(downloadUrl, tempPath)

            If downloadResult.Success Then
                ' Application.Exit closes the application only after LaunchInstaller reports that
                ' the installer started. The Finally block still runs while the call unwinds.
                If Classes.UpdateInstaller.LaunchInstaller(downloadResult.LocalFilePath) Then
                    Application.Exit()
                Else
                    MessageBox.Show(
                        Classes.LanguageManager.GetString("InfoForm.MsgUpdateLaunchError"),
                        Classes.LanguageManager.GetString("Msg.Error"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error)
                End If
            Else
                ' If(ErrorMessage, "") passes an empty string when no message was returned, so the
                ' format string still gets its argument.
                MessageBox.Show(
                    Classes.LanguageManager.GetString("InfoForm.MsgUpdateDownloadError", If(downloadResult.ErrorMessage, "")),
                    Classes.LanguageManager.GetString("Msg.Error"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            ' Unlike the check handler, unexpected exceptions here are both logged, when logging
            ' is enabled, and shown to the user.
            If Classes.DebugLogger.Enabled Then
                Classes.DebugLogger.WriteLog(
                    "InfoForm.DownloadAndInstallUpdateAsync",
                    "Errore installazione aggiornamento",
                    New Dictionary(Of String, Object) From {{"error", ex.Message}},
                    "debug-session",
                    "run1",
                    "")
            End If
            MessageBox.Show(
                Classes.LanguageManager.GetString("InfoForm.MsgUpdateDownloadError", ex.Message),
                Classes.LanguageManager.GetString("Msg.Error"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)
        Finally
            ' Finally restores the button on every path, including success, failed download,
            ' failed launch and exceptions.
            btnCheckUpdates.Enabled = True
            btnCheckUpdates.Text = Classes.LanguageManager.GetString("InfoForm.btnCheckUpdates")
        End Try
    End Function

End Class

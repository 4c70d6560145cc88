' Runs a settings dialog. Load copies saved configuration into the public properties and controls,
' and Apply writes the controls back through one LoadConfig/SaveConfig round trip, then mirrors
' the results into those properties for the caller to read after an OK result. The caller must set
' ConfigManager, IsLiveMode and CurrentEncoding before showing the form, because Load reads them.
' The logger checkbox and the three database buttons act immediately, not through Apply, and
' Cancel reverts only the logger.
Imports ScadaViewer.Classes

Public Class ExtraFunctionsForm
    ''' <summary>
    ''' Created in the constructor and used directly by the maintenance buttons, so clearing,
    ''' optimizing or reindexing happens at once and is not undone by Cancel.
    ''' </summary>
    Private dbManager As DatabaseManager

    ' Proprietà per comunicare lo stato al MainForm
    Public Property CurrentEncoding As String = "cp1252"
    ''' <summary>
    ''' Read only in Load, to enable or disable the database buttons, so setting it after the form
    ''' is shown has no effect.
    ''' </summary>
    Public Property IsLiveMode As Boolean = False
    ''' <summary>
    ''' May be Nothing. Load then keeps the property defaults, and Apply updates only the encoding
    ''' and the logger, without saving or reloading the language.
    ''' </summary>
    Public Property ConfigManager As ConfigManager
    Public Property LiveFolderPath As String = ""
    ''' <summary>
    ''' Load treats "Printer" case-insensitively and any other value as PDF, while Apply always
    ''' rewrites it as exactly "Printer" or "PDF".
    ''' </summary>
    Public Property PrintOutputMode As String = "PDF"
    Public Property ArchiveLabelDatabase As String = ScadaViewerConfig.DefaultArchiveLabelDatabase
    Public Property ArchiveLabelLive As String = ScadaViewerConfig.DefaultArchiveLabelLive
    ' The logger state when the dialog opened, restored by Cancel.
    Private ReadOnly logsEnabledAtOpen As Boolean = DebugLogger.Enabled

    Public Sub New()
        InitializeComponent()
        dbManager = New DatabaseManager()

        ' VB runs the property initializers before this body, so the combo always starts at
        ' "cp1252". A caller that sets CurrentEncoding after construction moves it in Load.
        comboEncoding.SelectedItem = CurrentEncoding
        If comboEncoding.SelectedIndex = -1 Then
            comboEncoding.SelectedIndex = 0
        End If

        ' If this raises CheckedChanged, the handler writes the same value back to DebugLogger, so
        ' the logger state does not change here.
        chkEnableLogs.Checked = DebugLogger.Enabled

        ' The language combo's SelectedIndex may still be -1 here, which ApplyLocalization turns
        ' into 0 (Italian). Load later selects the configured language.
        ApplyLocalization()
    End Sub

    ''' <summary>
    ''' The indices must match the order ApplyLocalization adds the items: 0 Italian, 1 English, 2
    ''' French. A Nothing or unknown code falls back to 0, so "FR" gives 2 and "de" gives 0.
    ''' </summary>
    Private Function LanguageCodeToIndex(code As String) As Integer
        Select Case code?.ToLowerInvariant()
            Case "en" : Return 1
            Case "fr" : Return 2
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' This is the inverse of LanguageCodeToIndex, so any other index, including -1, yields "it". A
    ''' round trip normalizes case: "FR" becomes 2, then "fr".
    ''' </summary>
    Private Function LanguageIndexToCode(index As Integer) As String
        Select Case index
            Case 1 : Return "en"
            Case 2 : Return "fr"
            Case Else : Return "it"
        End Select
    End Function

    Private Sub ApplyLocalization()
        ' Salva l'indice attualmente selezionato per ripristinarlo dopo aver
        ' ricaricato le voci del combo nella lingua corrente.
        Dim savedIndex = comboLanguage.SelectedIndex
        If savedIndex < 0 Then savedIndex = 0

        ' Every caption comes from LanguageManager when the form is constructed. A later
        ' LoadLanguage call does not relabel this form, since this method runs only from the
        ' constructor.
        Me.Text = LanguageManager.GetString("ExtraFunctionsForm.Title")

        groupBoxLanguage.Text = LanguageManager.GetString("ExtraFunctionsForm.groupBoxLanguage")
        comboLanguage.Items.Clear()
        comboLanguage.Items.Add(LanguageManager.GetString("Lang.Italian"))
        comboLanguage.Items.Add(LanguageManager.GetString("Lang.English"))
        comboLanguage.Items.Add(LanguageManager.GetString("Lang.French"))
        ' Math.Min keeps the restored index within the three items just added.
        comboLanguage.SelectedIndex = Math.Min(savedIndex, comboLanguage.Items.Count - 1)

        groupBoxEncoding.Text = LanguageManager.GetString("ExtraFunctionsForm.groupBoxEncoding")

        groupBoxLiveFolder.Text = LanguageManager.GetString("ExtraFunctionsForm.groupBoxLiveFolder")
        btnBrowseLiveFolder.Text = LanguageManager.GetString("ExtraFunctionsForm.btnBrowseLiveFolder")

        groupBoxPrint.Text = LanguageManager.GetString("ExtraFunctionsForm.groupBoxPrint")
        radioPrintPdf.Text = LanguageManager.GetString("ExtraFunctionsForm.radioPrintPdf")
        radioPrintPrinter.Text = LanguageManager.GetString("ExtraFunctionsForm.radioPrintPrinter")

        groupBoxArchiveLabels.Text = LanguageManager.GetString("ExtraFunctionsForm.groupBoxArchiveLabels")
        lblArchiveLabelDatabase.Text = LanguageManager.GetString("ExtraFunctionsForm.lblArchiveLabelDatabase")
        lblArchiveLabelLive.Text = LanguageManager.GetString("ExtraFunctionsForm.lblArchiveLabelLive")

        groupBoxDatabase.Text = LanguageManager.GetString("ExtraFunctionsForm.groupBoxDatabase")
        groupBoxDebug.Text = LanguageManager.GetString("ExtraFunctionsForm.groupBoxDebug")
        btnRebuildIndex.Text = LanguageManager.GetString("ExtraFunctionsForm.btnRebuildIndex")
        btnOptimizeDatabase.Text = LanguageManager.GetString("ExtraFunctionsForm.btnOptimizeDatabase")
        btnClearDatabase.Text = LanguageManager.GetString("ExtraFunctionsForm.btnClearDatabase")
        chkEnableLogs.Text = LanguageManager.GetString("ExtraFunctionsForm.chkEnableLogs")
        btnApply.Text = LanguageManager.GetString("ExtraFunctionsForm.btnApply")
        btnCancel.Text = LanguageManager.GetString("ExtraFunctionsForm.btnCancel")
    End Sub


    Private Sub ExtraFunctionsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Carica la lingua dalla config
        Dim lang = "it"
        If ConfigManager IsNot Nothing Then
            Dim cfg = ConfigManager.LoadConfig()
            If Not String.IsNullOrEmpty(cfg.Language) Then lang = cfg.Language
        End If
        ' The selection reflects the saved config, not necessarily the language LanguageManager
        ' currently has loaded.
        comboLanguage.SelectedIndex = LanguageCodeToIndex(lang)
        ' Unlike the constructor, this line has no fallback to index 0.
        comboEncoding.SelectedItem = CurrentEncoding

        ' Carica le impostazioni specifiche dal config file
        If ConfigManager IsNot Nothing Then
            Dim config = ConfigManager.LoadConfig()
            ' A missing or empty stored path leaves LiveFolderPath as the caller set it.
            If config.LiveModeSettings IsNot Nothing AndAlso Not String.IsNullOrEmpty(config.LiveModeSettings.LiveFolderPath) Then
                LiveFolderPath = config.LiveModeSettings.LiveFolderPath
            End If
            ' An empty print mode becomes "PDF". The labels below use IsNullOrWhiteSpace, so a
            ' label of only spaces also falls back to its default.
            PrintOutputMode = If(String.IsNullOrEmpty(config.PrintOutputMode), "PDF", config.PrintOutputMode)
            ArchiveLabelDatabase = If(String.IsNullOrWhiteSpace(config.ArchiveLabelDatabase), ScadaViewerConfig.DefaultArchiveLabelDatabase, config.ArchiveLabelDatabase)
            ArchiveLabelLive = If(String.IsNullOrWhiteSpace(config.ArchiveLabelLive), ScadaViewerConfig.DefaultArchiveLabelLive, config.ArchiveLabelLive)
        End If

        ' Imposta le impostazioni sui controlli
        txtLiveFolderPath.Text = LiveFolderPath
        txtArchiveLabelDatabase.Text = ArchiveLabelDatabase
        txtArchiveLabelLive.Text = ArchiveLabelLive
        ' The two radios always receive opposite values, so exactly one is checked; for example,
        ' "printer" selects the printer radio.
        radioPrintPdf.Checked = Not String.Equals(PrintOutputMode, "Printer", StringComparison.OrdinalIgnoreCase)
        radioPrintPrinter.Checked = String.Equals(PrintOutputMode, "Printer", StringComparison.OrdinalIgnoreCase)

        ' La gestione DB non è disponibile in modalità Live
        If IsLiveMode Then
            btnClearDatabase.Enabled = False
            btnOptimizeDatabase.Enabled = False
            btnRebuildIndex.Enabled = False
        Else
            btnClearDatabase.Enabled = True
            btnOptimizeDatabase.Enabled = True
            btnRebuildIndex.Enabled = True
        End If
    End Sub

    Private Sub BtnClearDatabase_Click(sender As Object, e As EventArgs) Handles btnClearDatabase.Click
        ' Button2 makes No the default, so pressing Enter does not clear the database.
        Dim result = MessageBox.Show(
            LanguageManager.GetString("Msg.ConfirmClearDb"),
            LanguageManager.GetString("Msg.ConfirmClearDbTitle"),
            MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)

        If result = DialogResult.Yes Then
            Try
                ' Runs immediately against the database, independent of Apply and Cancel.
                dbManager.ClearDatabase()
                MessageBox.Show(LanguageManager.GetString("Msg.DatabaseCleared"), LanguageManager.GetString("Msg.DatabaseClearedTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(LanguageManager.GetString("Msg.ClearDbError", ex.Message), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub BtnOptimizeDatabase_Click(sender As Object, e As EventArgs) Handles btnOptimizeDatabase.Click
        Try
            ' Sizes are read before and after optimizing and divided by 1024² to get megabytes.
            ' For example, 10,485,760 and 5,242,880 give 10, 5 and 5 saved. The difference is not
            ' clamped, so growth would show a negative saving.
            Dim sizeBefore = dbManager.GetDatabaseSize()
            dbManager.OptimizeDatabase()
            Dim sizeAfter = dbManager.GetDatabaseSize()
            Dim spaceSavedMb = (sizeBefore - sizeAfter) / (1024.0 * 1024.0)
            Dim sizeBeforeMb = sizeBefore / (1024.0 * 1024.0)
            Dim sizeAfterMb = sizeAfter / (1024.0 * 1024.0)

            MessageBox.Show(
                LanguageManager.GetString("Msg.OptimizeSuccess", sizeBeforeMb, sizeAfterMb, spaceSavedMb),
                LanguageManager.GetString("Msg.OptimizeTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(LanguageManager.GetString("Msg.OptimizeError", ex.Message), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnRebuildIndex_Click(sender As Object, e As EventArgs) Handles btnRebuildIndex.Click
        Dim result = MessageBox.Show(
            LanguageManager.GetString("Msg.ConfirmRebuildIndex"),
            LanguageManager.GetString("Msg.ConfirmRebuildIndexTitle"),
            MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

        If result = DialogResult.Yes Then
            Try
                ' The rebuild runs synchronously on the UI thread. Finally restores the cursor and
                ' button whether it succeeds or throws.
                Cursor = Cursors.WaitCursor
                btnRebuildIndex.Enabled = False
                dbManager.RebuildIndexTable()
                MessageBox.Show(LanguageManager.GetString("Msg.IndexRebuilt"), LanguageManager.GetString("Msg.IndexRebuiltTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(LanguageManager.GetString("Msg.RebuildIndexError", ex.Message), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Cursor = Cursors.Default
                btnRebuildIndex.Enabled = True
            End Try
        End If
    End Sub

    Private Sub ChkEnableLogs_CheckedChanged(sender As Object, e As EventArgs) Handles chkEnableLogs.CheckedChanged
        ' Each toggle takes effect at once, before Apply, which is why Cancel needs
        ' logsEnabledAtOpen to revert it.
        DebugLogger.Enabled = chkEnableLogs.Checked
    End Sub

    Private Sub BtnBrowseLiveFolder_Click(sender As Object, e As EventArgs) Handles btnBrowseLiveFolder.Click
        Using dialog As New FolderBrowserDialog()
            dialog.Description = LanguageManager.GetString("Msg.LiveFolderSelect")
            ' Preselects the current text only when it names an existing folder.
            If Not String.IsNullOrEmpty(txtLiveFolderPath.Text) AndAlso System.IO.Directory.Exists(txtLiveFolderPath.Text) Then
                dialog.SelectedPath = txtLiveFolderPath.Text
            End If
            If dialog.ShowDialog() = DialogResult.OK Then
                ' The new path reaches the config file only when Apply saves it.
                LiveFolderPath = dialog.SelectedPath
                txtLiveFolderPath.Text = LiveFolderPath
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The config is freshly loaded, so settings this dialog does not touch keep their stored
    ''' values when it is saved.
    ''' </summary>
    Private Sub BtnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        ' Encoding: aggiorna la proprietà
        If comboEncoding.SelectedItem IsNot Nothing Then
            ' The encoding is not written to the config. The caller receives it only through
            ' CurrentEncoding.
            CurrentEncoding = comboEncoding.SelectedItem.ToString()
        End If

        Dim selectedLang = LanguageIndexToCode(comboLanguage.SelectedIndex)

        ' Salva tutte le impostazioni in una sola scrittura
        If ConfigManager IsNot Nothing Then
            Dim config = ConfigManager.LoadConfig()

            ' Lingua
            config.Language = selectedLang

            ' Cartella Live
            If config.LiveModeSettings Is Nothing Then
                config.LiveModeSettings = New LiveModeSettings()
            End If
            ' Written even when empty, so Apply can store an empty live folder path.
            config.LiveModeSettings.LiveFolderPath = LiveFolderPath

            config.PrintOutputMode = If(radioPrintPrinter.Checked, "Printer", "PDF")
            PrintOutputMode = config.PrintOutputMode

            ' Text is trimmed, and whitespace-only input falls back to the default, so "  Archive
            ' " is stored as "Archive".
            config.ArchiveLabelDatabase = If(String.IsNullOrWhiteSpace(txtArchiveLabelDatabase.Text), ScadaViewerConfig.DefaultArchiveLabelDatabase, txtArchiveLabelDatabase.Text.Trim())
            config.ArchiveLabelLive = If(String.IsNullOrWhiteSpace(txtArchiveLabelLive.Text), ScadaViewerConfig.DefaultArchiveLabelLive, txtArchiveLabelLive.Text.Trim())
            ArchiveLabelDatabase = config.ArchiveLabelDatabase
            ArchiveLabelLive = config.ArchiveLabelLive

            ' The config is saved before LoadLanguage switches the language. The captions on this
            ' open form stay as they were.
            ConfigManager.SaveConfig(config)
            LanguageManager.LoadLanguage(selectedLang)
        End If

        ' I log sono salvati su file dedicato, non toccano il config principale
        DebugLogger.Enabled = chkEnableLogs.Checked

        ' Callers read the updated public properties after this OK result.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Riporta checkbox e logger allo stato di apertura (CheckedChanged li ha già cambiati)
        chkEnableLogs.Checked = logsEnabledAtOpen
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class

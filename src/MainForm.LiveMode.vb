' Persists the form's view settings when it closes, marshals status, progress and control-enable
' updates onto the UI thread, and runs Live Mode, where CSV files from a configured folder are
' grouped by cabina and loaded one at a time. Live Mode is entered through TryStartLiveMode or
' ProcessStartupCabinaParameter: TryLoadLiveFilesFromFolder fills liveFiles, then
' EnterLiveModeAfterFilesLoaded clears the view, builds LiveFileInfo metadata and fills the cabina
' selector. Choosing a cabina either fills the date selector from files with standard-format names
' or falls back to a filtered file list with prev/next navigation. suppressLiveSelectorEvents and
' temporary RemoveHandler/AddHandler pairs keep selections made by the code from causing a second
' load. ExitLiveMode clears all live state and returns to the database selectors.
Imports System.IO
Imports Microsoft.Data.Sqlite
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf
Imports ScadaViewer.Classes

Partial Public Class MainForm

    ''' <summary>
    ''' Salva le impostazioni di visualizzazione correnti nella configurazione
    ''' </summary>
    Private Sub SaveSettings()
        ' Get the existing config from the manager to avoid losing other settings
        Dim config As ScadaViewerConfig = configManager.LoadConfig()

        ' Save window geometry
        config.WindowGeometry = New WindowGeometry()
        ' Location and Size are read as they are now, so a maximized window stores its maximized
        ' bounds; the maximized flag is saved separately below.
        config.WindowGeometry.X = Me.Location.X
        config.WindowGeometry.Y = Me.Location.Y
        config.WindowGeometry.Width = Me.Size.Width
        config.WindowGeometry.Height = Me.Size.Height

        ' Save window state
        config.WindowState = New WindowState()
        config.WindowState.IsMaximized = (Me.WindowState = FormWindowState.Maximized)

        ' Save last selected cabina
        config.LastSelectedCabina = selectedCabina

        ' Save XTicks
        config.XTicks = Convert.ToInt32(spinXTicks.Value)

        ' Save LineWidth
        config.LineWidth = spinLineWidth.Value

        ' Save last view parameters
        config.LastView = New LastView()
        ' Index 0 maps to "Ore"; every other index, including -1 when nothing is selected, maps to
        ' "Giorni".
        config.LastView.TimeUnit = If(comboTimeUnit.SelectedIndex = 0, "Ore", "Giorni")
        ' The spinner holds a Decimal, and Convert.ToInt32 rounds half to even, so 2.5 becomes 2
        ' and 3.5 becomes 4.
        config.LastView.TimeValue = Convert.ToInt32(spinTimeValue.Value)

        ' LastView was just replaced by a new instance, so without a reference date TimeRef keeps
        ' the default of a fresh LastView, not the value saved earlier.
        If timeWindow.ReferenceDate.HasValue Then
            ' Stored as local time in the fixed pattern yyyy-MM-ddTHH:mm:ss, with no time zone
            ' part.
            config.LastView.TimeRef = timeWindow.ReferenceDate.Value.ToString("yyyy-MM-ddTHH:mm:ss")
        End If

        ' Save dark mode preference
        config.DarkMode = isDarkMode

        ' A loaded config may have no live section yet, so one is created before any field is
        ' written.
        If config.LiveModeSettings Is Nothing Then
            config.LiveModeSettings = New LiveModeSettings()
        End If
        config.LiveModeSettings.IsLiveMode = isLiveMode
        ' An empty path (live mode left or never entered) keeps the configured folder.
        If Not String.IsNullOrEmpty(liveFolderPath) Then config.LiveModeSettings.LiveFolderPath = liveFolderPath
        ' Saved in both modes; after ExitLiveMode it is -1.
        config.LiveModeSettings.LastLiveFileIndex = currentLiveFileIndex
        ' Only the bare file name is stored, because the restore code matches files by
        ' Path.GetFileName within the live folder.
        If isLiveMode AndAlso Not String.IsNullOrEmpty(currentLiveFilePath) Then
            config.LiveModeSettings.LastLiveFileName = Path.GetFileName(currentLiveFilePath)
        Else
            config.LiveModeSettings.LastLiveFileName = ""
        End If

        ' Save merged config
        Try
            ' A failed save only raises a warning; the form still closes.
            configManager.SaveConfig(config)
        Catch ex As Exception
            MessageBox.Show(LanguageManager.GetString("Msg.SaveSettingsError", ex.Message), LanguageManager.GetString("Msg.SaveSettingsErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Gestisce la chiusura della finestra e salva le impostazioni
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Close progress form if open
        If importProgressForm IsNot Nothing AndAlso Not importProgressForm.IsDisposed Then
            importProgressForm.Hide()
            importProgressForm.Dispose()
        End If

        ' Stop demo license timer if active
        StopDemoLicenseTimer()

        ' Records whether the preload worker exists and is running before it is torn down.
        Dim logEntry As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
        logEntry("cachePreloadWorkerIsNothing") = (cachePreloadWorker Is Nothing)
        logEntry("isBusy") = (cachePreloadWorker IsNot Nothing AndAlso cachePreloadWorker.IsBusy)
        DebugLogger.WriteLog("MainForm.vb:2551", "FormClosing: disposing cachePreloadWorker", logEntry, "debug-session", "run1", "C")

        ' IMPORTANTE: Rimuoviamo anche qualsiasi riferimento alla cachePreloadWorker
        If cachePreloadWorker IsNot Nothing Then
            ' CancelAsync only asks the worker to stop; the code does not wait for it to finish
            ' before disposing it.
            If cachePreloadWorker.IsBusy Then
                cachePreloadWorker.CancelAsync()
            End If

            DebugLogger.WriteLog("MainForm.vb:2568", "FormClosing: disposing cachePreloadWorker (after cancel)", Nothing, "debug-session", "run1", "C")

            cachePreloadWorker.Dispose()
            ' Cleared so any later check for Nothing treats the worker as gone.
            cachePreloadWorker = Nothing
        End If

        ' Save settings before closing
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Aggiorna lo stato nella barra di stato
    ''' </summary>
    ''' <param name="message">Messaggio di stato</param>
    Private Sub UpdateStatus(message As String)
        ' Use Invoke instead of BeginInvoke to avoid race conditions
        If Me.InvokeRequired Then
            ' Invoke blocks the calling thread until the UI thread has run the nested call, which
            ' then finds InvokeRequired false and sets the label.
            Me.Invoke(Sub() UpdateStatus(message))
            Return
        End If

        statusLabel.Text = message
    End Sub

    ''' <summary>
    ''' Mostra o nasconde la barra di progresso
    ''' </summary>
    ''' <param name="show">Se True, mostra la barra di progresso</param>
    Private Sub ShowProgress(show As Boolean)
        ' Use Invoke instead of BeginInvoke to ensure proper execution order
        ' This prevents the progress bar from being hidden after loading completes
        If Me.InvokeRequired Then
            ' Because the call is synchronous, a hide requested after a show from a background
            ' thread is applied after it, never before.
            Me.Invoke(Sub() ShowProgress(show))
            Return
        End If

        If show Then
            statusProgressBar.Visible = True
            ' Marquee style shows indeterminate progress; the hide branch puts Blocks back.
            statusProgressBar.Style = ProgressBarStyle.Marquee
            statusProgressBar.MarqueeAnimationSpeed = 30
        Else
            statusProgressBar.Visible = False
            statusProgressBar.Style = ProgressBarStyle.Blocks
        End If
    End Sub

    ''' <summary>
    ''' Abilita o disabilita tutti i controlli dell'interfaccia utente durante l'importazione
    ''' </summary>
    ''' <param name="enabled">Se True, abilita i controlli, se False li disabilita</param>
    Private Sub SetControlsEnabled(enabled As Boolean)
        ' Use Invoke to ensure thread safety when called from background operations
        If Me.InvokeRequired Then
            ' Same re-entry pattern as UpdateStatus: the call repeats itself on the UI thread and
            ' then returns.
            Me.Invoke(Sub() SetControlsEnabled(enabled))
            Return
        End If

        ' In Live Mode, restrict combo boxes to only enable when live mode is active
        ' In Database Mode, enable only when not in live mode
        Dim databaseModeEnabled = enabled AndAlso Not isLiveMode
        ' In Live Mode, only enable combo boxes if live mode is active and controls are enabled
        Dim liveModeEnabled = enabled AndAlso isLiveMode
        ' In Live Mode, respect the date filter availability
        Dim liveDateFilterEnabled = enabled AndAlso isLiveMode AndAlso liveDateFilterAvailable

        ' Cabina selector: enabled in database mode OR live mode (with live mode controls)
        comboCabinaSelector.Enabled = If(databaseModeEnabled, True, liveModeEnabled)
        ' Date selector: enabled in database mode OR live mode (with date filter available)
        comboDateSelector.Enabled = If(databaseModeEnabled, True, liveDateFilterEnabled)
        ' In Live Mode, Data groupbox delegates interactivity to comboDateSelector
        ' GroupBox Data: enabled in Live modes (delegate to date selector), enabled in Archive (normal controls)
        If groupBoxData IsNot Nothing Then
            ' In live mode the group follows the date filter; for example enabled=True with a
            ' cabina whose files have no standard-format names disables the group while the cabina
            ' selector stays enabled.
            groupBoxData.Enabled = If(isLiveMode, liveDateFilterEnabled, enabled)
        End If
        ' File selector: enabled only in database mode (complex logic for files)
        comboFileSelector.Enabled = databaseModeEnabled AndAlso (comboFileSelector Is Nothing OrElse comboFileSelector.Items.Count > 1)

        ' Enable or disable all checkboxes
        chkTempRil.Enabled = enabled
        ' Series and guide checkboxes follow the enabled flag in both modes.
        chkUmidRil.Enabled = enabled
        chkTempSet.Enabled = enabled
        chkUmidSet.Enabled = enabled
        chkArresto.Enabled = enabled
        chkMarcia.Enabled = enabled
        chkGuideGiorni.Enabled = enabled
        chkGuideOre.Enabled = enabled

        ' Disable navigation and time controls
        comboTimeUnit.Enabled = databaseModeEnabled
        ' Time window controls work only in database mode; live navigation uses its own prev/next
        ' buttons.
        spinTimeValue.Enabled = databaseModeEnabled
        btnTimeApply.Enabled = databaseModeEnabled
        btnTimePrev.Enabled = databaseModeEnabled
        btnTimeNext.Enabled = databaseModeEnabled
        btnShowAll.Enabled = databaseModeEnabled

        ' Disable other buttons
        btnResetView.Enabled = enabled
        ' These controls depend only on the enabled flag, not on the mode.
        btnPrint.Enabled = enabled
        spinXTicks.Enabled = enabled
        radioDarkMode.Enabled = enabled
        radioLightMode.Enabled = enabled

        ' Disable menu buttons
        btnExtraFunctions.Enabled = enabled
        ' The import and live-mode buttons further down are also switched off while live mode is
        ' active.
        btnShowData.Enabled = enabled

        ' Disable database functionality if not licensed
        btnImportFileDb.Enabled = enabled AndAlso isLicenseValid AndAlso Not isLiveMode
        btnInfo.Enabled = enabled

        ' Disable Live Mode button during database import
        btnLiveMode.Enabled = enabled AndAlso Not isLiveMode
    End Sub

#Region "Live Mode File Management"

    ''' <summary>
    ''' Cached tables keyed by string; cacheAccessOrder holds a list of keys alongside it.
    ''' </summary>
    Private dataCache As New Dictionary(Of String, DataTable)
    Private cacheAccessOrder As New List(Of String)
    Private initialXAxisMin As Double = 0
    Private initialXAxisMax As Double = 0
    ''' <summary>
    ''' Default vertical range of -10 to 110.
    ''' </summary>
    Private initialYAxisMin As Double = -10
    Private initialYAxisMax As Double = 110
    Private isUpdatingXTicks As Boolean = False
    ''' <summary>
    ''' Encoding name used by default when importing files.
    ''' </summary>
    Private currentImportEncoding As String = "cp1252"
    Private importFilePath As String = ""
    Private isLicenseValid As Boolean = False
    Private isDemoMode As Boolean = False
    Private isDarkMode As Boolean = False

    ''' <summary>
    ''' Main mode flag read by SetControlsEnabled, SaveSettings and every live navigation handler.
    ''' </summary>
    Private isLiveMode As Boolean = False
    Private liveFolderPath As String = ""
    ''' <summary>
    ''' Full paths of the CSV files directly in the live folder, sorted, and cut to five in demo
    ''' mode.
    ''' </summary>
    Private liveFiles As New List(Of String)
    ''' <summary>
    ''' Index into liveFilteredFiles, not liveFiles; -1 when no file is current.
    ''' </summary>
    Private currentLiveFileIndex As Integer = -1
    ''' <summary>
    ''' One entry per file in liveFiles, rebuilt by RefreshLiveFileMetadata.
    ''' </summary>
    Private liveFileInfos As New List(Of LiveFileInfo)
    ''' <summary>
    ''' Files of the selected cabina used by the file selector and prev/next when no date filter is
    ''' available.
    ''' </summary>
    Private liveFilteredFiles As New List(Of String)
    ''' <summary>
    ''' Maps a date key in the dd/MM/yyyy HH:mm:ss form to a file path; filled together with the
    ''' date selector.
    ''' </summary>
    Private liveDateToFilePath As New Dictionary(Of String, String)
    ''' <summary>
    ''' True when the selected cabina has at least one file with a standard-format name, which
    ''' switches navigation to the date selector.
    ''' </summary>
    Private liveDateFilterAvailable As Boolean = False

    ''' <summary>
    ''' Raised while the code itself changes the cabina and date selectors.
    ''' </summary>
    Private suppressLiveSelectorEvents As Boolean = False
    ''' <summary>
    ''' Path of the file last loaded in live mode; its name is saved by SaveSettings.
    ''' </summary>
    Private currentLiveFilePath As String = ""
    ' Dynamic labels for data source groups
    Private archiveLabelDatabase As String = ScadaViewerConfig.DefaultArchiveLabelDatabase
    Private archiveLabelLive As String = ScadaViewerConfig.DefaultArchiveLabelLive

    ' Supporto pan
    Private isPanning As Boolean = False
    Private panStartPoint As Point = Point.Empty

    ''' <summary>
    ''' The time window and an empty table are created right after the designer setup so later code
    ''' does not meet them as Nothing; the startup cabina is kept for ProcessStartupCabinaParameter.
    ''' </summary>
    Public Sub New(Optional startupCabinaParameter As String = Nothing)
        InitializeComponent()
        timeWindow = New TimeWindow()
        currentViewData = New DataTable()
        startupCabina = startupCabinaParameter
    End Sub

    ''' <summary>
    ''' Loads the config on each call and returns an empty string when the live section or its
    ''' folder is missing.
    ''' </summary>
    Private Function GetConfiguredLiveFolderPath() As String
        Dim config As ScadaViewerConfig = configManager.LoadConfig()
        If config.LiveModeSettings IsNot Nothing AndAlso
           Not String.IsNullOrEmpty(config.LiveModeSettings.LiveFolderPath) Then
            Return config.LiveModeSettings.LiveFolderPath
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Checks the folder, loads its CSV list, saves the folder to the config and only then switches
    ''' the form into live mode; any exception becomes an error dialog.
    ''' </summary>
    Private Sub TryStartLiveMode(folderPath As String)
        If String.IsNullOrEmpty(folderPath) OrElse Not Directory.Exists(folderPath) Then
            MessageBox.Show(LanguageManager.GetString("Msg.LiveFolderNotConfigured"), LanguageManager.GetString("Msg.Information"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Try
            If Not TryLoadLiveFilesFromFolder(folderPath) Then
                MessageBox.Show(LanguageManager.GetString("Msg.NoCsvFound"), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' Informs a demo user that more than five files are in the list.
            If isDemoMode AndAlso liveFiles.Count > 5 Then
                MessageBox.Show(LanguageManager.GetString("Msg.DemoMoreThan5"), LanguageManager.GetString("Msg.DemoModeTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            Dim config = configManager.LoadConfig()
            If config.LiveModeSettings Is Nothing Then config.LiveModeSettings = New LiveModeSettings()
            ' TryLoadLiveFilesFromFolder has already set liveFolderPath to folderPath, so this
            ' stores the folder that was just loaded.
            config.LiveModeSettings.LiveFolderPath = liveFolderPath
            configManager.SaveConfig(config)

            EnterLiveModeAfterFilesLoaded()
        Catch ex As Exception
            MessageBox.Show(LanguageManager.GetString("Msg.FolderLoadError", ex.Message), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Demo users are stopped here; otherwise only the configured folder is used and no folder is
    ''' chosen at this point.
    ''' </summary>
    Private Sub BtnLiveMode_Click(sender As Object, e As EventArgs)
        If isDemoMode Then
            MessageBox.Show(LanguageManager.GetString("Msg.DemoNoFolderChange"), LanguageManager.GetString("Msg.DemoModeTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim configuredPath = GetConfiguredLiveFolderPath()
        TryStartLiveMode(configuredPath)
    End Sub

    Private Sub BtnLivePrev_Click(sender As Object, e As EventArgs)
        If Not isLiveMode Then Return

        ' With a date filter, stepping back moves the date selector one entry earlier, since its
        ' dates are sorted ascending; the flag stops the change event from loading, and
        ' ApplyLiveDateSelection loads the file once.
        If liveDateFilterAvailable AndAlso comboDateSelector.Items.Count > 0 Then
            If comboDateSelector.SelectedIndex > 0 Then
                suppressLiveSelectorEvents = True
                comboDateSelector.SelectedIndex -= 1
                suppressLiveSelectorEvents = False
                ApplyLiveDateSelection()
            End If
            Return
        End If

        ' Already at the first file, or no files: nothing happens.
        If liveFilteredFiles.Count = 0 OrElse currentLiveFileIndex <= 0 Then Return

        ' Detaching the handler while setting SelectedIndex avoids a second load; the file is then
        ' loaded once, explicitly.
        currentLiveFileIndex -= 1
        ' Evita doppio caricamento: sgancia temporaneamente l'evento
        RemoveHandler comboLiveFileSelector.SelectedIndexChanged, AddressOf ComboLiveFileSelector_SelectedIndexChanged
        comboLiveFileSelector.SelectedIndex = currentLiveFileIndex
        AddHandler comboLiveFileSelector.SelectedIndexChanged, AddressOf ComboLiveFileSelector_SelectedIndexChanged
        LoadLiveFileByPath(liveFilteredFiles(currentLiveFileIndex))
        UpdateLiveNavigationButtons()
    End Sub

    Private Sub BtnLiveNext_Click(sender As Object, e As EventArgs)
        If Not isLiveMode Then Return

        ' Mirror of the previous button: with a date filter it moves to the next later date, if
        ' there is one.
        If liveDateFilterAvailable AndAlso comboDateSelector.Items.Count > 0 Then
            If comboDateSelector.SelectedIndex < comboDateSelector.Items.Count - 1 Then
                suppressLiveSelectorEvents = True
                comboDateSelector.SelectedIndex += 1
                suppressLiveSelectorEvents = False
                ApplyLiveDateSelection()
            End If
            Return
        End If

        ' With three files and index 2 the handler returns, because 2 equals Count - 1.
        If liveFilteredFiles.Count = 0 OrElse currentLiveFileIndex >= liveFilteredFiles.Count - 1 Then Return

        currentLiveFileIndex += 1
        ' Evita doppio caricamento: sgancia temporaneamente l'evento
        RemoveHandler comboLiveFileSelector.SelectedIndexChanged, AddressOf ComboLiveFileSelector_SelectedIndexChanged
        comboLiveFileSelector.SelectedIndex = currentLiveFileIndex
        AddHandler comboLiveFileSelector.SelectedIndexChanged, AddressOf ComboLiveFileSelector_SelectedIndexChanged
        LoadLiveFileByPath(liveFilteredFiles(currentLiveFileIndex))
        UpdateLiveNavigationButtons()
    End Sub

    Private Sub BtnLiveExit_Click(sender As Object, e As EventArgs)
        ExitLiveMode()
    End Sub

    ''' <summary>
    ''' Resets the view data, graph and stored initial X range to 0..0, then refreshes the period
    ''' info, labels and file name.
    ''' </summary>
    Private Sub ClearViewDataAndGraph()
        originalViewData = Nothing
        currentViewData = New DataTable()
        If customGraph IsNot Nothing Then
            customGraph.ClearCurves()
            customGraph.ClearGuides()
            customGraph.ClearCustomXTicks()
            customGraph.Title = ""
            initialXAxisMin = 0
            initialXAxisMax = 0
            customGraph.XAxisMin = 0
            customGraph.XAxisMax = 0
            customGraph.Invalidate()
        End If
        UpdatePeriodInfo()
        ClearLabels()
        If statusFileNameLabel IsNot Nothing Then statusFileNameLabel.Text = ""
    End Sub

    ''' <summary>
    ''' The handler is detached so clearing the items does not fire a file load, then reattached
    ''' with the selector empty and disabled.
    ''' </summary>
    Private Sub ResetDatabaseFileSelector()
        If comboFileSelector Is Nothing Then Return
        RemoveHandler comboFileSelector.SelectedIndexChanged, AddressOf ComboFileSelector_SelectedIndexChanged
        comboFileSelector.Items.Clear()
        comboFileSelector.SelectedIndex = -1
        comboFileSelector.Enabled = False
        AddHandler comboFileSelector.SelectedIndexChanged, AddressOf ComboFileSelector_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Clears every piece of live state; liveFolderPath becomes empty, which SaveSettings treats as
    ''' keeping the configured folder.
    ''' </summary>
    Private Sub ExitLiveMode()
        isLiveMode = False
        liveFolderPath = ""
        liveFiles.Clear()
        liveFileInfos.Clear()
        liveFilteredFiles.Clear()
        liveDateToFilePath.Clear()
        liveDateFilterAvailable = False
        currentLiveFileIndex = -1
        currentLiveFilePath = ""
        comboLiveFileSelector.Items.Clear()

        ClearViewDataAndGraph()
        UpdateLiveModeUI()

        ' selectedCabina may still hold the cabina chosen in live mode; when set, only the date
        ' selector is refilled.
        If Not String.IsNullOrEmpty(selectedCabina) Then
            PopulateDateSelector()
        Else
            PopulateCabinaSelector()
        End If
    End Sub

    ''' <summary>
    ''' The view and database file selector are cleared first, and metadata is built before the
    ''' cabina selector, because that selector is built from liveFileInfos.
    ''' </summary>
    Private Sub EnterLiveModeAfterFilesLoaded(Optional ByVal restoreFileName As String = Nothing, Optional ByVal preferredCabina As String = Nothing)
        ClearViewDataAndGraph()
        ResetDatabaseFileSelector()

        isLiveMode = True
        RefreshLiveFileMetadata()
        UpdateLiveModeUI()
        PopulateLiveCabinaSelector(restoreFileName, preferredCabina)
    End Sub

    ''' <summary>
    ''' Normalizza il parametro di avvio per confrontarlo con le cabine CSV della Live Mode.
    ''' </summary>
    Private Function NormalizeStartupCabina(cabina As String) As String
        ' Returns an empty string for a blank parameter or when no importer exists; otherwise the
        ' trimmed text goes through the same mapping used for live file names.
        If String.IsNullOrWhiteSpace(cabina) OrElse csvImporter Is Nothing Then Return ""
        Return csvImporter.GetCabinaFromLiveFilename(cabina.Trim())
    End Function

    ''' <summary>
    ''' Ritorna il primo file CSV Live disponibile per una cabina, in ordine alfabetico.
    ''' </summary>
    Private Function FindFirstLiveFileForCabina(cabina As String) As String
        ' Raw parameters and names already normalized by callers both pass through this mapping.
        Dim normalizedCabina = NormalizeStartupCabina(cabina)
        If String.IsNullOrEmpty(normalizedCabina) Then Return Nothing

        ' Cabina names are compared exactly, and ordering by full path makes the alphabetically
        ' first file win.
        Dim firstFile = liveFileInfos _
            .Where(Function(f) f.Cabina = normalizedCabina) _
            .OrderBy(Function(f) f.FilePath) _
            .FirstOrDefault()

        Return If(firstFile Is Nothing, Nothing, Path.GetFileName(firstFile.FilePath))
    End Function

    ''' <summary>
    ''' liveFolderPath is set before listing, so it holds the folder even when no CSV is found; any
    ''' exception makes the result False.
    ''' </summary>
    Private Function TryLoadLiveFilesFromFolder(folderPath As String) As Boolean
        If String.IsNullOrEmpty(folderPath) OrElse Not Directory.Exists(folderPath) Then Return False
        Try
            liveFolderPath = folderPath
            Dim csvFiles = Directory.GetFiles(liveFolderPath, "*.csv", SearchOption.TopDirectoryOnly)

            ' Store all CSV files found
            liveFiles = New List(Of String)(csvFiles)
            ' List.Sort uses the default string comparer, so the order follows the current
            ' culture.
            liveFiles.Sort()

            ' Apply demo mode limitation: only keep first 5 files
            If isDemoMode AndAlso liveFiles.Count > 5 Then
                ' Demo mode keeps the first five paths after sorting.
                liveFiles = liveFiles.Take(5).ToList()
            End If

            Return liveFiles.Count > 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' When already live, only the cabina is selected; otherwise the configured folder is loaded
    ''' without dialogs and without saving the config, unlike TryStartLiveMode.
    ''' </summary>
    Private Sub ProcessStartupCabinaParameter()
        If String.IsNullOrWhiteSpace(startupCabina) Then Return

        If isLiveMode Then
            ApplyStartupCabinaInLiveMode()
            Return
        End If

        ' Il parametro è pensato per la Live Mode: se passato all'avvio, carica la cartella live
        ' configurata e seleziona subito il primo file della cabina richiesta.
        Dim configuredPath = GetConfiguredLiveFolderPath()
        If Not String.IsNullOrEmpty(configuredPath) AndAlso
           Directory.Exists(configuredPath) AndAlso
           TryLoadLiveFilesFromFolder(configuredPath) Then
            EnterLiveModeAfterFilesLoaded(Nothing, startupCabina)
        End If
    End Sub

    ''' <summary>
    ''' For a parameter that normalizes to a cabina with files, its first file by path is selected;
    ''' otherwise only the status bar reports the missing cabina.
    ''' </summary>
    Private Sub ApplyStartupCabinaInLiveMode()
        Dim normalizedCabina = NormalizeStartupCabina(startupCabina)
        Dim firstCabinaFile = FindFirstLiveFileForCabina(normalizedCabina)
        If String.IsNullOrEmpty(firstCabinaFile) Then
            UpdateStatus(LanguageManager.GetString("Msg.StartupCabNotFound", normalizedCabina))
            Return
        End If

        PopulateLiveCabinaSelector(firstCabinaFile, normalizedCabina)
    End Sub

    ''' <summary>
    ''' Each file gets a cabina from its name; a timestamp is stored only when the name has the
    ''' standard format, otherwise FileDateTime stays unset.
    ''' </summary>
    Private Sub RefreshLiveFileMetadata()
        liveFileInfos.Clear()
        For Each filePath In liveFiles
            Dim fileName = Path.GetFileName(filePath)
            Dim info As New LiveFileInfo()
            info.FilePath = filePath
            info.Cabina = csvImporter.GetCabinaFromLiveFilename(fileName)

            Dim fileDateTime As DateTime
            info.HasStandardFormat = csvImporter.TryParseStandardLiveFilename(fileName, fileDateTime)
            If info.HasStandardFormat Then
                info.FileDateTime = fileDateTime
            End If

            liveFileInfos.Add(info)
        Next
    End Sub


    ''' <summary>
    ''' Rebuilds the cabina list with events muted, then applies the selection once, explicitly,
    ''' after the handler is back.
    ''' </summary>
    Private Sub PopulateLiveCabinaSelector(Optional ByVal restoreFileName As String = Nothing, Optional ByVal preferredCabina As String = Nothing)
        Dim keepFileName = restoreFileName
        suppressLiveSelectorEvents = True
        Try
            RemoveHandler comboCabinaSelector.SelectedIndexChanged, AddressOf ComboCabinaSelector_SelectedIndexChanged
            comboCabinaSelector.Items.Clear()

            Dim uniqueCabinas = liveFileInfos _
                .Select(Function(f) f.Cabina) _
                .Distinct() _
                .OrderBy(Function(c) c)

            For Each cabina In uniqueCabinas
                comboCabinaSelector.Items.Add(cabina)
            Next

            Dim cabinaToSelect As String = Nothing
            ' A preferred cabina, matched without regard to case, wins over the file name; its
            ' first file is used only when no file name was given.
            If Not String.IsNullOrEmpty(preferredCabina) Then
                Dim normalizedPreferredCabina = NormalizeStartupCabina(preferredCabina)
                cabinaToSelect = uniqueCabinas.FirstOrDefault(
                    Function(cabina) String.Equals(cabina, normalizedPreferredCabina, StringComparison.OrdinalIgnoreCase))
                If cabinaToSelect IsNot Nothing AndAlso String.IsNullOrEmpty(keepFileName) Then
                    keepFileName = FindFirstLiveFileForCabina(cabinaToSelect)
                End If
            ElseIf Not String.IsNullOrEmpty(restoreFileName) Then
                ' Try to determine cabina from restoreFileName
                Dim fileInfo = liveFileInfos.FirstOrDefault(Function(f) Path.GetFileName(f.FilePath) = restoreFileName)
                ' Without a preferred cabina, the cabina of the file to restore is selected; an
                ' unknown name falls through to the first entry.
                If fileInfo IsNot Nothing Then
                    cabinaToSelect = fileInfo.Cabina
                End If
            End If

            If Not String.IsNullOrEmpty(cabinaToSelect) Then
                For i = 0 To comboCabinaSelector.Items.Count - 1
                    If comboCabinaSelector.Items(i).ToString() = cabinaToSelect Then
                        comboCabinaSelector.SelectedIndex = i
                        Exit For
                    End If
                Next
            Else
                ' Also reached when the preferred cabina is not in the list; keepFileName then
                ' still holds restoreFileName.
                If comboCabinaSelector.Items.Count > 0 Then comboCabinaSelector.SelectedIndex = 0
            End If
            AddHandler comboCabinaSelector.SelectedIndexChanged, AddressOf ComboCabinaSelector_SelectedIndexChanged
        Finally
            suppressLiveSelectorEvents = False
        End Try
        ApplyLiveCabinaSelection(keepFileName)
    End Sub

    ''' <summary>
    ''' Chooses date navigation when the cabina has standard-named files, else the filtered file
    ''' list, then refreshes buttons and controls.
    ''' </summary>
    Private Sub ApplyLiveCabinaSelection(Optional ByVal restoreFileName As String = Nothing)
        If Not isLiveMode OrElse comboCabinaSelector.SelectedItem Is Nothing Then Return

        selectedCabina = comboCabinaSelector.SelectedItem.ToString()

        PopulateLiveDateSelector()
        ' For example, a cabina whose files all have non-standard names gives an empty date list,
        ' so this is False and the file-list branch runs.
        liveDateFilterAvailable = comboDateSelector.Items.Count > 0
        groupBoxData.Enabled = liveDateFilterAvailable
        comboDateSelector.Enabled = liveDateFilterAvailable
        comboLiveFileSelector.Visible = False

        If liveDateFilterAvailable Then
            suppressLiveSelectorEvents = True
            Try
                Dim dateKeyToSelect As String = Nothing
                If Not String.IsNullOrEmpty(restoreFileName) Then
                    Dim fileInfo = liveFileInfos.FirstOrDefault(Function(f) Path.GetFileName(f.FilePath) = restoreFileName)
                    If fileInfo IsNot Nothing AndAlso fileInfo.HasStandardFormat AndAlso fileInfo.FileDateTime.HasValue Then
                        ' The key must use the same pattern as PopulateLiveDateSelector, or
                        ' Contains below would not find it.
                        dateKeyToSelect = fileInfo.FileDateTime.Value.ToString("dd/MM/yyyy HH:mm:ss")
                    End If
                End If

                If Not String.IsNullOrEmpty(dateKeyToSelect) AndAlso comboDateSelector.Items.Contains(dateKeyToSelect) Then
                    comboDateSelector.SelectedItem = dateKeyToSelect
                Else
                    ' Without a usable file to restore, the earliest date is selected.
                    If comboDateSelector.Items.Count > 0 Then comboDateSelector.SelectedIndex = 0
                End If
            Finally
                suppressLiveSelectorEvents = False
            End Try
            ApplyLiveDateSelection()
        Else
            comboDateSelector.Items.Clear()
            liveDateToFilePath.Clear()

            ' Fills liveFilteredFiles, which the lines below and the prev/next buttons use.
            BuildLiveFilteredFilesForCabina()

            If liveFilteredFiles.Count > 0 Then
                Dim selectedIndex = 0
                If Not String.IsNullOrEmpty(restoreFileName) Then
                    ' The file to restore is found by bare name; if missing, the first file is
                    ' used.
                    Dim idx = liveFilteredFiles.FindIndex(Function(f) Path.GetFileName(f) = restoreFileName)
                    If idx >= 0 Then selectedIndex = idx
                End If

                currentLiveFileIndex = selectedIndex
                ' The file selector is shown only when there is more than one file to choose from.
                comboLiveFileSelector.Visible = liveFilteredFiles.Count > 1
                PopulateLiveFileSelectorFromFiltered()
                LoadLiveFileByPath(liveFilteredFiles(currentLiveFileIndex))
            Else
                currentViewData = New DataTable()
                UpdatePlot()
                UpdateStatus("Nessun file disponibile per la cabina selezionata")
            End If
        End If

        UpdateLiveNavigationButtons()
        ' Re-runs the enable rules now that liveDateFilterAvailable has its new value.
        SetControlsEnabled(True)
    End Sub

    Private Sub PopulateLiveDateSelector()
        comboDateSelector.Items.Clear()
        liveDateToFilePath.Clear()

        ' Only the selected cabina's files with a parsed timestamp are listed, oldest first, so
        ' selector index 0 is the earliest file.
        Dim matching = liveFileInfos _
            .Where(Function(f) f.Cabina = selectedCabina AndAlso f.HasStandardFormat AndAlso f.FileDateTime.HasValue) _
            .OrderBy(Function(f) f.FileDateTime.Value)

        For Each info In matching
            Dim dateKey = info.FileDateTime.Value.ToString("dd/MM/yyyy HH:mm:ss")
            comboDateSelector.Items.Add(dateKey)
            ' If two files share a timestamp, both keys are added to the list but the dictionary
            ' keeps only the later file's path.
            liveDateToFilePath(dateKey) = info.FilePath
        Next
    End Sub

    ''' <summary>
    ''' Does nothing outside live mode, without a date filter or without a selection; a key not in
    ''' the map loads nothing.
    ''' </summary>
    Private Sub ApplyLiveDateSelection()
        If Not isLiveMode OrElse Not liveDateFilterAvailable OrElse comboDateSelector.SelectedItem Is Nothing Then Return

        Dim selectedDate = comboDateSelector.SelectedItem.ToString()
        If liveDateToFilePath.ContainsKey(selectedDate) Then
            LoadLiveFileByPath(liveDateToFilePath(selectedDate))
        End If
    End Sub

#End Region

End Class

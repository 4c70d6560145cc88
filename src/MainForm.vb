Imports ScadaViewer.Classes
Imports System.ComponentModel
Imports System.Numerics
Imports System.IO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainForm
    Inherits Form

    Private dbManager As DatabaseManager
    Private configManager As ConfigManager
    Private licenseManager As Classes.LicenseManager
    Private csvImporter As CsvImporter
    Private currentViewData As DataTable
    Private originalViewData As DataTable
    Private selectedCabina As String

    Private timeWindow As TimeWindow

    ' Cache per ottimizzare le performance
    ''' <summary>
    ''' The cap counts keys, not rows or memory. A key can hold a table of any size.
    ''' </summary>
    Private Const MAX_CACHE_SIZE As Integer = 50 ' Massimo 50 chiavi in cache

    ' Worker per pre-caricamento cache in background
    Private cachePreloadWorker As BackgroundWorker

    ' Gestione memoria - limite giorni in cache
    Private Const MAX_CACHE_DAYS As Integer = 10 ' Massimo 10 giorni in cache

    Private importProgressForm As ImportProgressForm

    ' Variabili per la gestione della licenza
    Private demoLicenseTimer As Timer


    ' Variabili per la modalità live
    Private startupCabina As String
    ''' <summary>
    ''' Drives the tip shown beside the file selector. It works together with the DropDown and
    ''' DropDownClosed handlers wired in SetupEvents.
    ''' </summary>
    Private fileSelectorDropDownTipTimer As Timer

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label2 As Label
    Friend WithEvents LabelVersioneArchivio As Label

    Private Function GetDebugLogPath() As String
        Return DebugLogger.GetLogPath()
    End Function

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            dbManager = New DatabaseManager()
            configManager = New ConfigManager()
            licenseManager = New Classes.LicenseManager()
            csvImporter = New CsvImporter()
            ' The table is created before any code that reads or imports data runs.
            dbManager.CreateTable()

            ' Carica la lingua salvata (italiano di default)
            Dim config As ScadaViewerConfig = configManager.LoadConfig()
            ' Falls back to Italian when no language has been saved, including on a first run with
            ' an empty config.
            LanguageManager.LoadLanguage(If(String.IsNullOrEmpty(config.Language), "it", config.Language))

            ' The licence check runs before settings, theme, graph and event wiring. The dialogs
            ' it shows therefore appear over an unconfigured form.
            CheckLicenseAtStartup()

            ' Makes the form visible before settings and theme are applied, in case the licence
            ' dialogs left it hidden or minimised.
            Me.Visible = True
            Me.WindowState = FormWindowState.Normal
            Me.Refresh()

            LoadSavedSettings()
            ApplyTheme()
            ApplyLocalization()
            SetupGraph()
            SetupGuidePanels()
            ' Every call adds another set of handlers, so this must run only once per form
            ' instance or each event would fire its handler several times.
            SetupEvents()

            UpdateStatus(LanguageManager.GetString("Msg.LoadingData"))
        Catch ex As Exception
            ' Any initialisation failure is reported and the form is still shown, so the user is
            ' not left with an invisible process.
            MessageBox.Show(LanguageManager.GetString("Msg.InitError", ex.Message),
                          LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Visible = True
            Me.WindowState = FormWindowState.Normal
        End Try
    End Sub

    Private Sub LoadInitialData()
        ' Forza il refresh del grafico per assicurarsi che sia visibile
        If Not customGraph Is Nothing Then
            customGraph.Refresh()
        End If

        If isLiveMode Then
            ' Live mode restores its own view instead of rebuilding the cabin list from the
            ' database.
            RefreshLiveViewAfterStartup()
        Else
            ' Popola il selettore cabine con i dati iniziali
            PopulateCabinaSelector()
        End If

        ' The default status text is shown unless live mode already has rows on screen. In that
        ' case the live view keeps its own status.
        If Not isLiveMode OrElse currentViewData Is Nothing OrElse currentViewData.Rows.Count = 0 Then
            ' Aggiorna stato
            UpdateStatus(LanguageManager.GetString("MainForm.statusLabel"))
        End If
    End Sub

    Private Sub RefreshLiveViewAfterStartup()
        If Not isLiveMode OrElse customGraph Is Nothing Then
            Return
        End If

        ' If live data is already loaded, the view is only redrawn and nothing is read from disk
        ' again.
        If currentViewData IsNot Nothing AndAlso currentViewData.Rows.Count > 0 Then
            UpdatePlot()
            UpdatePeriodInfo()
            UpdateValueLabels(0)
            UpdateLiveNavigationButtons()
            Return
        End If

        ' When date filtering is available, the date selection takes precedence over reloading a
        ' single live file.
        If liveDateFilterAvailable Then
            ApplyLiveDateSelection()
            Return
        End If

        ' Falls back to LoadLiveFile when no file path is remembered or that file no longer
        ' exists.
        If Not String.IsNullOrEmpty(currentLiveFilePath) AndAlso System.IO.File.Exists(currentLiveFilePath) Then
            LoadLiveFileByPath(currentLiveFilePath)
        Else
            LoadLiveFile()
        End If
    End Sub

    ' OPERAZIONI DEL LICENSE MANAGER AL CARICAMENTO DEL PROGRAMMA
    Private Sub CheckLicenseAtStartup()
        ' Carica la configurazione esistente
        Dim config As ScadaViewerConfig = configManager.LoadConfig()

        ' Verifica se esiste una chiave di licenza salvata
        If Not String.IsNullOrEmpty(config.LicenseKey) Then
            Try
                Dim result = licenseManager.VerifyLicense(config.LicenseKey)
                ' Only the first tuple item, the validity flag, is used here.
                isLicenseValid = result.Item1

                ' Se la licenza risulta invalida, mostra un avviso
                If Not isLicenseValid Then
                    MessageBox.Show(LanguageManager.GetString("Msg.LicenseInvalid"),
                                  LanguageManager.GetString("Msg.License"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Catch ex As ArgumentException
                MessageBox.Show(LanguageManager.GetString("Msg.LicenseKeyError", ex.Message),
                              LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' The rejected key is cleared and saved, so the next start skips verification and
                ' goes straight to the licence dialog.
                config.LicenseKey = ""
                configManager.SaveConfig(config)
                isLicenseValid = False
            Catch ex As Exception
                MessageBox.Show(LanguageManager.GetString("Msg.LicenseVerifyError", ex.Message),
                              LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Any other verification failure also discards the stored key, the same as a
                ' malformed one.
                config.LicenseKey = ""
                configManager.SaveConfig(config)
                isLicenseValid = False
            End Try
        Else
            ' Nessuna licenza salvata, avvia in modalità demo
            isLicenseValid = False
        End If

        ' Se non c'è una licenza valida, mostra la finestra di dialogo
        Do While Not isLicenseValid AndAlso Not isDemoMode
            ' Repeats until a licence is valid or demo mode is chosen. Answering No to the warning
            ' reopens the licence dialog, so the user cannot get past this point without one of
            ' those outcomes or a request to exit.
            ShowLicenseDialog()

            If Not isLicenseValid AndAlso Not isDemoMode Then
                ' L'utente ha chiuso la finestra senza attivare o scegliere demo
                Dim response = MessageBox.Show(LanguageManager.GetString("Msg.LicenseRequired"),
                                             LanguageManager.GetString("Msg.LicenseRequiredTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning)

                If response = DialogResult.Yes Then
                    ' Return leaves only this method. MainForm_Load goes on with the remaining
                    ' setup steps after it.
                    Application.Exit()
                    Return
                End If
            End If
        Loop

        ' Se siamo in modalità demo, avviala
        If isDemoMode Then
            ' Runs only after the loop has ended with demo mode selected. A valid licence never
            ' reaches this.
            StartDemoMode()
        End If

        ' Assicuriamoci che il form principale sia visibile e responsivo
        Try
            Me.Visible = True
            Me.WindowState = FormWindowState.Normal
            Me.Show()
            ' Pumps pending messages so the form is painted after the modal licence dialogs close.
            ' Errors here are swallowed on purpose, so visibility problems do not abort startup.
            Application.DoEvents()
        Catch ex As Exception
            ' Ignora errori durante l'assicurazione della visibilità
        End Try

        ' Assicuriamoci che il bottone di import sia abilitato
        If Not btnImportFileDb Is Nothing Then
            ' The import button is enabled whatever the licence or demo state turned out to be.
            btnImportFileDb.Enabled = True
        End If

    End Sub


    Private Sub SetupGraph()
        ' Inizializza il grafico solo se non esiste già
        If customGraph Is Nothing Then

            customGraph = New CustomGraphControl()

            ' Imposta posizionamento e dimensioni automatici
            customGraph.Dock = DockStyle.Fill
            customGraph.Location = New Point(12, 56) ' Sotto pannello controlli

            customGraph.Name = "customGraph"
            Me.Controls.Add(customGraph)
            ' WinForms docks controls from the back of the z-order to the front. Keeping the Fill
            ' control front-most lets the side and top panels claim their space first, and the
            ' graph takes what remains.
            customGraph.BringToFront()

            ' Collega gli eventi base
            AddHandler customGraph.CrosshairMoved, AddressOf CustomGraph_CrosshairMoved
            AddHandler customGraph.ViewChanged, AddressOf CustomGraph_ViewChanged
            ' Added with AddHandler even though customGraph is declared WithEvents, so these are
            ' the only subscriptions to these three events.
            AddHandler customGraph.RightMouseClick, AddressOf CustomGraph_RightMouseClick
        End If

        ' Configura callback per aggiornamento valori crosshair
        customGraph.OnCrosshairMovedCallback = AddressOf UpdateValueLabels

        ' Configura range Y visibile (NON zoomabile)
        customGraph.YAxisMin = -10
        customGraph.YAxisMax = 110

        ' Configura tema iniziale
        customGraph.DarkMode = isDarkMode

        ' Abilita guide verticali di default
        customGraph.ShowDayGuides = True
        customGraph.ShowHourGuides = True

        ' Attiva zoom rettangolare con tasto destro
        customGraph.GraphInteractionMode = CustomGraphControl.InteractionMode.Zoom

    End Sub

    Private Sub SetupEvents()
        ' Eventi pannello Database

        AddHandler btnImportFileDb.Click, AddressOf BtnImportFileDb_Click

        ' Configura BackgroundWorker per importazione
        AddHandler importWorker.DoWork, AddressOf ImportWorker_DoWork
        AddHandler importWorker.ProgressChanged, AddressOf ImportWorker_ProgressChanged
        AddHandler importWorker.RunWorkerCompleted, AddressOf ImportWorker_RunWorkerCompleted

        ' Eventi pannello Cabina / Selezione sessioni
        ' Configura cache preload worker
        cachePreloadWorker = New BackgroundWorker()
        ' Cancellation is enabled so a running preload can be stopped, for example when the
        ' selection changes.
        cachePreloadWorker.WorkerSupportsCancellation = True
        AddHandler cachePreloadWorker.DoWork, AddressOf CachePreloadWorker_DoWork
        DebugLogger.WriteLog("MainForm.vb:265", "SetupEvents: cachePreloadWorker initialized", Nothing, "debug-session", "run1", "A")

        AddHandler comboCabinaSelector.SelectedIndexChanged, AddressOf ComboCabinaSelector_SelectedIndexChanged
        AddHandler comboDateSelector.SelectedIndexChanged, AddressOf ComboDateSelector_SelectedIndexChanged
        AddHandler comboFileSelector.SelectedIndexChanged, AddressOf ComboFileSelector_SelectedIndexChanged
        AddHandler comboFileSelector.MouseEnter, AddressOf ComboFileSelector_MouseEnter

        ' Popup SuperTip in basso a destra del selettore file
        AddHandler comboFileSelector.DropDown, AddressOf ComboFileSelector_DropDown
        AddHandler comboFileSelector.DropDownClosed, AddressOf ComboFileSelector_DropDownClosed

        ' Eventi pannello Legenda
        AddHandler chkTempRil.CheckedChanged, AddressOf ChkTempRil_CheckedChanged
        AddHandler chkUmidRil.CheckedChanged, AddressOf ChkUmidRil_CheckedChanged
        AddHandler chkTempSet.CheckedChanged, AddressOf ChkTempSet_CheckedChanged
        AddHandler chkUmidSet.CheckedChanged, AddressOf ChkUmidSet_CheckedChanged
        AddHandler chkArresto.CheckedChanged, AddressOf ChkArresto_CheckedChanged
        AddHandler chkMarcia.CheckedChanged, AddressOf ChkMarcia_CheckedChanged

        ' Eventi pannello Finestra temporale Guide / Gap
        AddHandler chkGuideGiorni.CheckedChanged, AddressOf ChkGuideGiorni_CheckedChanged
        AddHandler chkGuideOre.CheckedChanged, AddressOf ChkGuideOre_CheckedChanged
        AddHandler chkGapTemporali.CheckedChanged, AddressOf ChkGapTemporali_CheckedChanged
        AddHandler spinGapThreshold.ValueChanged, AddressOf SpinGapThreshold_ValueChanged

        AddHandler chkGuideFile.CheckedChanged, AddressOf ChkGuideFile_CheckedChanged

        Me.toolTip.SetToolTip(spinGapThreshold, "Soglia minima in minuti per considerare un gap temporale significativo")
        Me.toolTip.SetToolTip(chkGapTemporali, "Mostra/nascondi le zone ombreggiate che indicano i periodi senza registrazioni")
        Me.toolTip.SetToolTip(chkGuideFile, "Mostra/nascondi le guide verticali che indicano i cambi di file nei dati")

        ' Eventi pannello Finestra Temporale
        AddHandler btnTimeApply.Click, AddressOf BtnTimeApply_Click
        AddHandler btnTimePrev.Click, AddressOf BtnTimePrev_Click
        AddHandler btnTimeNext.Click, AddressOf BtnTimeNext_Click
        AddHandler btnShowAll.Click, AddressOf BtnShowAll_Click

        ' Eventi pannello Controlli Grafico
        AddHandler btnResetView.Click, AddressOf BtnResetView_Click
        AddHandler btnPrint.Click, AddressOf BtnPrint_Click
        AddHandler spinXTicks.ValueChanged, AddressOf SpinXTicks_ValueChanged
        AddHandler spinLineWidth.ValueChanged, AddressOf SpinLineWidth_ValueChanged


        ' Eventi pannello Funzioni Aggiuntive
        AddHandler btnExtraFunctions.Click, AddressOf BtnExtraFunctions_Click
        AddHandler btnShowData.Click, AddressOf BtnShowData_Click
        AddHandler btnInfo.Click, AddressOf BtnInfo_Click

        ' Eventi pannello Live
        AddHandler btnLiveMode.Click, AddressOf BtnLiveMode_Click
        AddHandler btnLivePrev.Click, AddressOf BtnLivePrev_Click
        AddHandler btnLiveNext.Click, AddressOf BtnLiveNext_Click
        AddHandler btnLiveExit.Click, AddressOf BtnLiveExit_Click
        AddHandler comboLiveFileSelector.SelectedIndexChanged, AddressOf ComboLiveFileSelector_SelectedIndexChanged

        ' Eventi temi
        AddHandler radioDarkMode.CheckedChanged, AddressOf RadioDarkMode_CheckedChanged
        AddHandler radioLightMode.CheckedChanged, AddressOf RadioLightMode_CheckedChanged
    End Sub


End Class

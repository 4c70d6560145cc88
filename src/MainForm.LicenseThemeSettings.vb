' Handles the main form's license flow, the light or dark theme and the restoring of saved
' settings. ShowLicenseDialog decides between demo and licensed state. In demo state a 30-second
' timer calls it again until a valid key is saved, and a valid key stops and disposes that timer.
' ApplyTheme always restyles the controls with system colours and switches only the graph between
' dark and light. LoadSavedSettings reads the configuration once, pushes each saved value into its
' control and ends by calling RestoreLiveMode when the saved live flag is set; each step has its
' own Try so one bad value does not stop the others.
Imports ScadaViewer.Classes
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Threading
Imports System.IO
Imports System.Text

Partial Public Class MainForm

    ''' <summary>
    ''' CheckedChanged also fires when the button is unchecked, so the Checked test keeps only the
    ''' switch to light. The customGraph test skips the work while the graph does not exist yet.
    ''' isDarkMode is set before ApplyTheme because ApplyTheme reads it, and SaveSettings runs last
    ''' so the saved file holds the new theme.
    ''' </summary>
    Private Sub RadioLightMode_CheckedChanged(sender As Object, e As EventArgs)
        If radioLightMode.Checked AndAlso customGraph IsNot Nothing Then
            isDarkMode = False
            ApplyTheme()
            UpdateGuidePanels()
            SaveSettings() ' Salva dopo il cambio di tema
        End If
    End Sub

    ''' <summary>
    ''' Passes the current configuration manager, import encoding and live flag into the dialog.
    ''' Values are copied back only when the dialog closes with OK, so Cancel leaves encoding, live
    ''' folder and archive labels unchanged.
    ''' </summary>
    Private Sub BtnExtraFunctions_Click(sender As Object, e As EventArgs)
        Using extraFunctionsForm As New ExtraFunctionsForm()
            extraFunctionsForm.ConfigManager = configManager
            extraFunctionsForm.CurrentEncoding = currentImportEncoding
            extraFunctionsForm.IsLiveMode = isLiveMode

            If extraFunctionsForm.ShowDialog() = DialogResult.OK Then
                currentImportEncoding = extraFunctionsForm.CurrentEncoding
                liveFolderPath = extraFunctionsForm.LiveFolderPath
                archiveLabelDatabase = extraFunctionsForm.ArchiveLabelDatabase
                ' The archive labels are copied back before UpdateArchiveVersionLabel runs, so the
                ' label shows the values just chosen.
                archiveLabelLive = extraFunctionsForm.ArchiveLabelLive

                ' Aggiorna interfaccia se necessario
                ApplyLocalization() ' In alcuni casi serve per aggiornare testi/UI
                UpdateArchiveVersionLabel()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Opens a modal grid of the data currently on screen. The live flag is set before LoadData, so
    ''' the form already has it when it receives the data.
    ''' </summary>
    Private Sub BtnShowData_Click(sender As Object, e As EventArgs)
        Using dataForm As New DataTableForm()
            dataForm.IsLiveMode = isLiveMode
            dataForm.LoadData(currentViewData)
            dataForm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The info dialog only receives the current license flag; closing it changes no state here.
    ''' </summary>
    Private Sub BtnInfo_Click(sender As Object, e As EventArgs)
        Using infoForm As New InfoForm()
            infoForm.LicenseValid = isLicenseValid
            infoForm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Shows the modal license dialog and turns its answer into state. Demo choice sets demo and
    ''' starts the reminder timer. A non-empty key is saved to the configuration, then verified.
    ''' Valid means the timer is stopped and the form is shown. Invalid asks Retry or Cancel, and
    ''' Cancel exits the application. Cancelling the license dialog or leaving the key empty only
    ''' clears isLicenseValid.
    ''' </summary>
    Private Sub ShowLicenseDialog()
        ' Mostra il dialog di licenza
        Using licenseForm As New LicenseForm()
            licenseForm.LicenseManager = licenseManager
            licenseForm.ConfigManager = configManager

            Dim result = licenseForm.ShowDialog()

            If result = DialogResult.OK Then
                ' The demo branch returns before any key handling, so a key typed in the dialog is
                ' ignored when demo is chosen.
                If licenseForm.IsDemoMode Then
                    ' Stato demo esplicito
                    isDemoMode = True
                    isLicenseValid = False
                    StartDemoLicenseTimer()
                    Return
                End If

                ' The key is written to the configuration before it is verified, so an invalid key
                ' is also kept in the saved file.
                If Not String.IsNullOrEmpty(licenseForm.LicenseKey) Then
                    ' Salva la nuova licenza
                    Dim savedConfig = configManager.LoadConfig()
                    savedConfig.LicenseKey = licenseForm.LicenseKey
                    configManager.SaveConfig(savedConfig)

                    ' Verifica nuovamente
                    Dim verifyResult = licenseManager.VerifyLicense(licenseForm.LicenseKey)
                    ' Only the first element of the verification tuple, the valid flag, is used
                    ' here.
                    isLicenseValid = verifyResult.Item1

                    If isLicenseValid Then
                        ' Licenza valida, ripristina il form principale
                        StopDemoLicenseTimer()
                        ' Clearing isDemoMode matters for DemoLicenseTimer_Tick, which restarts
                        ' the timer only while demo is still set.
                        isDemoMode = False
                        Try
                            Me.Visible = True
                            Me.WindowState = FormWindowState.Normal
                            Me.Show()
                            ' DoEvents pumps pending window messages so the form is actually
                            ' redrawn before the code goes on. Errors while restoring visibility
                            ' are swallowed on purpose and do not undo the valid license.
                            Application.DoEvents()
                        Catch ex As Exception
                            ' Gestisce eventuali errori di visibilità
                        End Try

                        ' The import button is re-enabled only when it exists, because this method
                        ' can run before the form's controls are built.
                        If btnImportFileDb IsNot Nothing Then
                            btnImportFileDb.Enabled = True
                        End If
                    Else
                        ' Licenza ancora non valida
                        Dim retryResult = MessageBox.Show(
                        LanguageManager.GetString("Msg.InvalidLicenseRetry"),
                        LanguageManager.GetString("Msg.LicenseInvalidTitle"),
                        MessageBoxButtons.RetryCancel,
                        MessageBoxIcon.Error
                    )

                        ' Retry only keeps the license invalid. In demo state the timer tick then
                        ' restarts the timer, and the dialog comes back on the next tick.
                        If retryResult = DialogResult.Retry Then
                            isLicenseValid = False
                        Else
                            ' Esci dall'applicazione
                            Application.Exit()
                        End If
                    End If
                Else
                    ' Chiave vuota, bisogna mostrare nuovamente il dialog
                    isLicenseValid = False
                End If
            Else
                ' L'utente ha annullato il dialog
                isLicenseValid = False
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Does nothing unless isDemoMode is already set. In demo the user picks a folder, and only its
    ''' top-level .csv files are listed, sorted with the default string comparer and capped at five.
    ''' For example, eight files keep the first five after sorting and show the cap message. Any
    ''' exception from listing or loading is reported with its message instead of being thrown.
    ''' </summary>
    Private Sub StartDemoMode()
        If isDemoMode Then
            MessageBox.Show(LanguageManager.GetString("Msg.DemoModeActivated"),
                            LanguageManager.GetString("Msg.DemoModeTitle"),
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' In modalità dimostrativa, apri un dialog per la selezione della cartella
            Using folderBrowser = New FolderBrowserDialog()
                folderBrowser.Description = LanguageManager.GetString("Msg.DemoFolderSelect")
                If folderBrowser.ShowDialog() = DialogResult.OK Then
                    liveFolderPath = folderBrowser.SelectedPath
                    Try
                        Dim allFiles = Directory.GetFiles(liveFolderPath, "*.csv", SearchOption.TopDirectoryOnly)
                        liveFiles = New List(Of String)(allFiles)
                        liveFiles.Sort()
                        ' The cap is checked before the empty check, so both messages cannot
                        ' appear together.
                        If liveFiles.Count > 5 Then
                            liveFiles = liveFiles.Take(5).ToList()
                            MessageBox.Show(LanguageManager.GetString("Msg.DemoMoreThan5"),
                                            LanguageManager.GetString("Msg.DemoModeTitle"),
                                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        ' With no .csv files the method returns before live mode is entered, but
                        ' liveFolderPath already holds the chosen folder.
                        If liveFiles.Count = 0 Then
                            MessageBox.Show(LanguageManager.GetString("Msg.NoCsvFound"),
                                            LanguageManager.GetString("Msg.Error"),
                                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return
                        End If
                        EnterLiveModeAfterFilesLoaded(Nothing, Nothing)
                    Catch ex As Exception
                        MessageBox.Show(LanguageManager.GetString("Msg.FolderLoadError", ex.Message),
                                        LanguageManager.GetString("Msg.Error"),
                                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Creates the timer only when none exists. A timer that exists but is stopped is not restarted
    ''' by this call; DemoLicenseTimer_Tick restarts that case itself.
    ''' </summary>
    Private Sub StartDemoLicenseTimer()
        If demoLicenseTimer Is Nothing Then
            demoLicenseTimer = New System.Windows.Forms.Timer()
            ' Interval is in milliseconds, so 30000 gives one tick every thirty seconds.
            demoLicenseTimer.Interval = 30000  ' 30 secondi
            AddHandler demoLicenseTimer.Tick, AddressOf DemoLicenseTimer_Tick
            demoLicenseTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Stops the timer, detaches the handler and disposes it, then clears the field. Setting it to
    ''' Nothing lets StartDemoLicenseTimer create a new timer later and tells the tick handler not
    ''' to restart.
    ''' </summary>
    Private Sub StopDemoLicenseTimer()
        If demoLicenseTimer IsNot Nothing Then
            demoLicenseTimer.Stop()
            RemoveHandler demoLicenseTimer.Tick, AddressOf DemoLicenseTimer_Tick
            demoLicenseTimer.Dispose()
            demoLicenseTimer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A Windows Forms timer keeps ticking while a modal dialog runs its own message loop. The
    ''' timer is therefore stopped before ShowLicenseDialog, so a second dialog cannot open on top
    ''' of the first.
    ''' </summary>
    Private Sub DemoLicenseTimer_Tick(sender As Object, e As EventArgs)
        ' Mostra la richiesta licenza solo se siamo in modalità demo e la licenza non è valida
        If isDemoMode AndAlso Not isLicenseValid Then
            ' Ferma temporaneamente il timer
            If demoLicenseTimer IsNot Nothing Then
                demoLicenseTimer.Stop()
            End If

            ' Mostra il dialog della licenza
            ShowLicenseDialog()

            ' Riavvio del timer solo se l'utente torna in modalità demo
            If isDemoMode AndAlso Not isLicenseValid AndAlso demoLicenseTimer IsNot Nothing Then
                ' If a valid key was entered, StopDemoLicenseTimer has already set the field to
                ' Nothing and this restart is skipped. If demo was chosen again,
                ' StartDemoLicenseTimer found the existing timer and did nothing, so this Start is
                ' what resumes the reminders.
                demoLicenseTimer.Start()
            End If
        End If
    End Sub

    ' ===== GESTIONE TEMA =====

    Private Sub ApplyTheme()
        ' The controls always get the system colours, whatever isDarkMode holds. Only the graph
        ' depends on the flag, so dark mode affects the plot area alone.
        ApplyLightThemeToInterface()

        ' Applica il tema grafico
        If isDarkMode Then
            ApplyDarkThemeToGraph()
        Else
            ApplyLightThemeToGraph()
        End If
    End Sub

    ''' <summary>
    ''' Same result as ApplyTheme with isDarkMode set to True, but it does not read or change the
    ''' flag.
    ''' </summary>
    Private Sub ApplyDarkTheme()
        ApplyLightThemeToInterface()
        ApplyDarkThemeToGraph()
    End Sub

    ''' <summary>
    ''' Sets every listed panel, group box, label, checkbox and status strip to SystemColors.Control
    ''' and ControlText. Input combos get the Window colours. Buttons get Standard style with
    ''' UseVisualStyleBackColor, except btnInfo, which stays Flat with a ControlDark border.
    ''' </summary>
    Private Sub ApplyLightThemeToInterface()
        ' Applica il tema chiaro all'interfaccia utente
        Me.BackColor = SystemColors.Control
        Me.ForeColor = SystemColors.ControlText

        ' Applica a tutti i controlli principali
        panelRight.BackColor = SystemColors.Control
        panelRight.ForeColor = SystemColors.ControlText
        groupBoxCabina.BackColor = SystemColors.Control
        groupBoxCabina.ForeColor = SystemColors.ControlText
        groupBoxData.BackColor = SystemColors.Control
        groupBoxData.ForeColor = SystemColors.ControlText
        groupBoxFileSelector.BackColor = SystemColors.Control
        groupBoxFileSelector.ForeColor = SystemColors.ControlText
        groupBoxMouseTime.BackColor = SystemColors.Control
        groupBoxMouseTime.ForeColor = SystemColors.ControlText
        groupBoxPeriodInfo.BackColor = SystemColors.Control
        groupBoxPeriodInfo.ForeColor = SystemColors.ControlText
        groupBoxLegenda.BackColor = SystemColors.Control
        groupBoxLegenda.ForeColor = SystemColors.ControlText
        groupBoxTimeWindow.BackColor = SystemColors.Control
        groupBoxTimeWindow.ForeColor = SystemColors.ControlText
        groupBoxGraphControls.BackColor = SystemColors.Control
        groupBoxGraphControls.ForeColor = SystemColors.ControlText

        ' Combo box
        comboCabinaSelector.BackColor = SystemColors.Window
        comboCabinaSelector.ForeColor = SystemColors.WindowText
        comboDateSelector.BackColor = SystemColors.Window
        comboDateSelector.ForeColor = SystemColors.WindowText
        comboFileSelector.BackColor = SystemColors.Window
        comboFileSelector.ForeColor = SystemColors.WindowText
        comboTimeUnit.BackColor = SystemColors.Window
        comboTimeUnit.ForeColor = SystemColors.WindowText

        ' Label
        lblMouseTime.ForeColor = SystemColors.ControlText
        lblPeriodInfo.ForeColor = SystemColors.ControlText
        lblTempRilValue.ForeColor = SystemColors.ControlText
        lblUmidRilValue.ForeColor = SystemColors.ControlText
        lblTempSetValue.ForeColor = SystemColors.ControlText
        lblUmidSetValue.ForeColor = SystemColors.ControlText
        lblArrestoValue.ForeColor = SystemColors.ControlText
        lblMarciaValue.ForeColor = SystemColors.ControlText
        ' Checkbox
        chkTempRil.ForeColor = SystemColors.ControlText
        chkUmidRil.ForeColor = SystemColors.ControlText
        chkTempSet.ForeColor = SystemColors.ControlText
        chkUmidSet.ForeColor = SystemColors.ControlText
        chkArresto.ForeColor = SystemColors.ControlText
        chkMarcia.ForeColor = SystemColors.ControlText
        chkGuideGiorni.ForeColor = SystemColors.ControlText
        chkGuideOre.ForeColor = SystemColors.ControlText

        ' StatusStrip
        statusStrip.BackColor = SystemColors.Control
        statusStrip.ForeColor = SystemColors.ControlText
        statusLabel.ForeColor = SystemColors.ControlText

        ' Pulsanti
        panelTop.BackColor = SystemColors.Control
        btnInfo.BackColor = SystemColors.Control
        btnInfo.ForeColor = SystemColors.ControlText
        btnInfo.FlatStyle = FlatStyle.Flat
        btnInfo.FlatAppearance.BorderColor = SystemColors.ControlDark

        btnImportFileDb.BackColor = SystemColors.Control
        btnImportFileDb.ForeColor = SystemColors.ControlText
        btnImportFileDb.FlatStyle = FlatStyle.Standard
        btnImportFileDb.UseVisualStyleBackColor = True

        btnLiveMode.BackColor = SystemColors.Control
        btnLiveMode.ForeColor = SystemColors.ControlText
        btnLiveMode.FlatStyle = FlatStyle.Standard
        btnLiveMode.UseVisualStyleBackColor = True

        btnLivePrev.BackColor = SystemColors.Control
        btnLivePrev.ForeColor = SystemColors.ControlText
        btnLivePrev.FlatStyle = FlatStyle.Standard
        btnLivePrev.UseVisualStyleBackColor = True

        btnLiveNext.BackColor = SystemColors.Control
        btnLiveNext.ForeColor = SystemColors.ControlText
        btnLiveNext.FlatStyle = FlatStyle.Standard
        btnLiveNext.UseVisualStyleBackColor = True

        btnLiveExit.BackColor = SystemColors.Control
        btnLiveExit.ForeColor = SystemColors.ControlText
        btnLiveExit.FlatStyle = FlatStyle.Standard
        btnLiveExit.UseVisualStyleBackColor = True

        comboLiveFileSelector.BackColor = SystemColors.Window
        comboLiveFileSelector.ForeColor = SystemColors.WindowText

        btnTimeApply.BackColor = SystemColors.Control
        btnTimeApply.ForeColor = SystemColors.ControlText
        btnTimeApply.FlatStyle = FlatStyle.Standard
        btnTimeApply.UseVisualStyleBackColor = True

        btnTimePrev.BackColor = SystemColors.Control
        btnTimePrev.ForeColor = SystemColors.ControlText
        btnTimePrev.FlatStyle = FlatStyle.Standard
        btnTimePrev.UseVisualStyleBackColor = True

        btnTimeNext.BackColor = SystemColors.Control
        btnTimeNext.ForeColor = SystemColors.ControlText
        btnTimeNext.FlatStyle = FlatStyle.Standard
        btnTimeNext.UseVisualStyleBackColor = True

        btnShowAll.BackColor = SystemColors.Control
        btnShowAll.ForeColor = SystemColors.ControlText
        btnShowAll.FlatStyle = FlatStyle.Standard
        btnShowAll.UseVisualStyleBackColor = True

        btnResetView.BackColor = SystemColors.Control
        btnResetView.ForeColor = SystemColors.ControlText
        btnResetView.FlatStyle = FlatStyle.Standard
        btnResetView.UseVisualStyleBackColor = True

        btnPrint.BackColor = SystemColors.Control
        btnPrint.ForeColor = SystemColors.ControlText
        btnPrint.FlatStyle = FlatStyle.Standard
        btnPrint.UseVisualStyleBackColor = True

        btnExtraFunctions.BackColor = SystemColors.Control
        btnExtraFunctions.ForeColor = SystemColors.ControlText
        btnExtraFunctions.FlatStyle = FlatStyle.Standard
        btnExtraFunctions.UseVisualStyleBackColor = True

        btnShowData.BackColor = SystemColors.Control
        btnShowData.ForeColor = SystemColors.ControlText
        btnShowData.FlatStyle = FlatStyle.Standard
        btnShowData.UseVisualStyleBackColor = True

        ' Restyles the first button in panelTop whose TabIndex is 3, then stops looking. If no
        ' such button exists, nothing changes.
        For Each ctrl As Control In panelTop.Controls
            If TypeOf ctrl Is Button AndAlso ctrl.TabIndex = 3 Then
                ctrl.BackColor = SystemColors.Control
                ctrl.ForeColor = SystemColors.ControlText
                DirectCast(ctrl, Button).FlatStyle = FlatStyle.Standard
                DirectCast(ctrl, Button).UseVisualStyleBackColor = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same result as ApplyTheme with isDarkMode set to False, without reading the flag.
    ''' </summary>
    Private Sub ApplyLightTheme()
        ' Applica il tema chiaro
        ApplyLightThemeToInterface()
        ApplyLightThemeToGraph()
    End Sub

    ''' <summary>
    ''' DarkMode is set before the redraw so the redraw uses it. With at least one data row the plot
    ''' is rebuilt through UpdatePlot. With no data, or a view with zero rows, Invalidate only
    ''' repaints the empty graph. If the graph does not exist yet, the call has no effect.
    ''' </summary>
    Private Sub ApplyDarkThemeToGraph()
        If customGraph IsNot Nothing Then
            customGraph.DarkMode = True

            If currentViewData IsNot Nothing AndAlso currentViewData.Rows.Count > 0 Then
                UpdatePlot() ' Aggiorna il grafico con il tema scuro.
            Else
                customGraph.Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of ApplyDarkThemeToGraph with DarkMode False; the same data-or-invalidate rule
    ''' applies.
    ''' </summary>
    Private Sub ApplyLightThemeToGraph()
        If customGraph IsNot Nothing Then
            customGraph.DarkMode = False

            If currentViewData IsNot Nothing AndAlso currentViewData.Rows.Count > 0 Then
                UpdatePlot() ' Aggiorna il grafico con il tema chiaro.
            Else
                customGraph.Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the saved configuration to the form in a fixed order: theme flag, geometry,
    ''' maximized state, cabin, axis ticks, line width, theme radios, time view, live folder,
    ''' archive labels, and last the live mode. Every block has its own Try and the whole method has
    ''' an outer one, so a bad or missing value is skipped and loading never throws to the caller.
    ''' </summary>
    Private Sub LoadSavedSettings()
        Try
            ' Carica le impostazioni di configurazione dal file
            Dim config = configManager.LoadConfig()

            ' Applica il tema
            isDarkMode = config.DarkMode

            ' Applica le impostazioni di geometria della finestra
            If config.WindowGeometry IsNot Nothing AndAlso
           config.WindowGeometry.Width > 0 AndAlso
           config.WindowGeometry.Height > 0 Then

                ' Geometry is applied only when width and height are both positive, so a missing
                ' or zeroed saved size leaves the default window size.
                Try
                    Me.Location = New Point(config.WindowGeometry.X, config.WindowGeometry.Y)
                    Me.Size = New Size(config.WindowGeometry.Width, config.WindowGeometry.Height)
                Catch ex As Exception
                    ' Gestisce eventuali errori di parametri non validi
                End Try
            End If

            ' Massimizza la finestra se richiesto
            If config.WindowState IsNot Nothing AndAlso config.WindowState.IsMaximized Then
                Try
                    ' Maximizing after Location and Size keeps those values as the restore size
                    ' when the window is un-maximized.
                    Me.WindowState = FormWindowState.Maximized
                Catch ex As Exception
                    ' Gestisce eventuali errori
                End Try
            End If

            ' Ripristina l'ultima cabina selezionata
            If Not String.IsNullOrEmpty(config.LastSelectedCabina) AndAlso
           comboCabinaSelector IsNot Nothing Then
                Try
                    ' selectedCabina takes the saved name even when no combo item matches it. The
                    ' match is an exact string compare on each item's ToString, and the first
                    ' match wins.
                    selectedCabina = config.LastSelectedCabina
                    If comboCabinaSelector.Items IsNot Nothing AndAlso comboCabinaSelector.Items.Count > 0 Then
                        ' Ricerca dell'indice corrispondente nella ComboBox
                        For i As Integer = 0 To comboCabinaSelector.Items.Count - 1
                            If comboCabinaSelector.Items(i).ToString() = selectedCabina Then
                                comboCabinaSelector.SelectedIndex = i
                                Exit For
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ' Gestisce eventuali errori
                End Try
            End If

            ' Ripristina la configurazione degli assi X
            If spinXTicks IsNot Nothing AndAlso config.XTicks > 0 Then
                ' Zero or negative saved tick counts are ignored. A value outside the spinner's
                ' range throws when assigned, and the local Catch swallows it.
                Try
                    spinXTicks.Value = config.XTicks
                Catch ex As Exception
                    ' Gestisce eventuali errori
                End Try
            End If

            ' Mantieni le impostazioni della larghezza delle linee
            If spinLineWidth IsNot Nothing Then
                Try
                    ' Line width has a floor of 1.5: a saved 1.0 becomes 1.5, while 2.0 is kept.
                    If config.LineWidth >= 1.5D Then
                        spinLineWidth.Value = config.LineWidth
                    Else
                        spinLineWidth.Value = 1.5D
                    End If
                Catch ex As Exception
                    ' Gestisce eventuali errori
                End Try
            End If


            ' Ripristina il tema preferito
            If radioDarkMode IsNot Nothing AndAlso radioLightMode IsNot Nothing Then
                Try
                    ' Runs after isDarkMode has been read from the configuration, so the checked
                    ' radio matches the stored theme.
                    If isDarkMode Then
                        radioDarkMode.Checked = True
                    Else
                        radioLightMode.Checked = True
                    End If
                Catch ex As Exception
                    ' Gestisce eventuali errori
                End Try
            End If

            ' Ripristina l'ultima configurazione di visualizzazione temporale
            If config.LastView IsNot Nothing AndAlso
           comboTimeUnit IsNot Nothing AndAlso spinTimeValue IsNot Nothing Then
                Try
                    ' Only the exact text "Ore" maps to index 0; any other unit, including an
                    ' empty one, maps to 1. The Min and Max clamp keeps the index within 0 to 1.
                    Dim unitIndex = If(config.LastView.TimeUnit = "Ore", 0, 1)
                    comboTimeUnit.SelectedIndex = Math.Max(0, Math.Min(1, unitIndex))
                    ' Set after the unit, so the value is assigned while the unit reflects the
                    ' saved view. A value outside the spinner's range throws, and the local Catch
                    ' swallows it.
                    spinTimeValue.Value = config.LastView.TimeValue
                    If Not String.IsNullOrEmpty(config.LastView.TimeRef) Then
                        Dim refDate As DateTime = DateTime.MinValue
                        ' TryParse is used so that a malformed date is skipped instead of
                        ' throwing.
                        If DateTime.TryParse(config.LastView.TimeRef, refDate) Then
                            ' Data valida
                            If timeWindow IsNot Nothing Then
                                ' The reference date is stored only when the time window object
                                ' exists; otherwise the parsed date is dropped.
                                timeWindow.ReferenceDate = refDate
                            End If
                        End If

                    End If
                Catch ex As Exception
                    ' Gestisce eventuali errori
                End Try
            End If

            ' *** CARICA CONFIGURAZIONE LIVE ***
            If config.LiveModeSettings IsNot Nothing Then
                ' Assegna percorso cartella live
                If Not String.IsNullOrEmpty(config.LiveModeSettings.LiveFolderPath) Then
                    ' An empty saved path does not overwrite a folder that is already set.
                    liveFolderPath = config.LiveModeSettings.LiveFolderPath
                End If
            End If

            ' Labels are loaded from the configuration before the version label is refreshed, so
            ' the label shows the saved values.
            LoadArchiveLabelsFromConfig(config)
            UpdateArchiveVersionLabel()
            ' *** FINE CARICAMENTO LIVE ***

            ' Ripristina la modalità live se era attiva
            If config.LiveModeSettings IsNot Nothing AndAlso config.LiveModeSettings.IsLiveMode Then
                Try
                    ' Live mode is restored last, after folder path and labels, because
                    ' RestoreLiveMode depends on them being set.
                    RestoreLiveMode(config.LiveModeSettings)
                Catch ex As Exception
                    ' In caso di errore, non forzare la modalità live
                    isLiveMode = False
                End Try
            End If

        Catch ex As Exception
            ' Gestione errore caricamento impostazioni
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds live mode from saved settings. The folder must exist and contain at least one
    ''' top-level .csv file; otherwise it returns without changing state. The start file is chosen
    ''' by name first, then by the saved index if it is in range, else the first file. For files
    ''' a.csv, b.csv, c.csv with a missing name: saved index 1 picks b.csv, and saved index 5 falls
    ''' back to a.csv.
    ''' </summary>
    Private Sub RestoreLiveMode(settings As LiveModeSettings)
        ' Ripristina la modalità live dall'ultima sessione
        If String.IsNullOrEmpty(settings.LiveFolderPath) OrElse Not Directory.Exists(settings.LiveFolderPath) Then
            Return
        End If

        Try
            ' Ricarica la lista dei file live
            liveFiles = New List(Of String)(Directory.GetFiles(settings.LiveFolderPath, "*.csv", SearchOption.TopDirectoryOnly))
            ' Sorting gives the same order as when the index was saved, so the saved index points
            ' to the same file.
            liveFiles.Sort()

            If liveFiles.Count = 0 Then
                Return
            End If

            ' Ripristina la modalità live
            isLiveMode = True
            liveFolderPath = settings.LiveFolderPath

            ' Trova il file corrispondente all'ultimo selezionato
            Dim index As Integer = -1
            If Not String.IsNullOrEmpty(settings.LastLiveFileName) Then
                For i As Integer = 0 To liveFiles.Count - 1
                    ' Compares only the file name with its extension, so a moved folder with the
                    ' same files still finds the saved file.
                    If Path.GetFileName(liveFiles(i)) = settings.LastLiveFileName Then
                        index = i
                        Exit For
                    End If
                Next
            End If

            ' Fallback all'indice salvato o al primo file
            If index < 0 AndAlso settings.LastLiveFileIndex >= 0 AndAlso settings.LastLiveFileIndex < liveFiles.Count Then
                index = settings.LastLiveFileIndex
            End If
            If index < 0 Then index = 0

            ' currentLiveFileIndex is assigned before EnterLiveModeAfterFilesLoaded runs, and that
            ' call also receives the saved file name.
            currentLiveFileIndex = index

            ' Entra in modalità live usando la funzione esistente
            EnterLiveModeAfterFilesLoaded(settings.LastLiveFileName, Nothing)

        Catch ex As Exception
            ' In caso di errore, non forzare la modalità live
            isLiveMode = False
            ' On any failure the live state is fully reset: empty path, cleared lists and index
            ' -1, so later code does not see a partial live session.
            liveFolderPath = ""
            liveFiles.Clear()
            currentLiveFileIndex = -1
            liveFileInfos.Clear()
        End Try
    End Sub


End Class

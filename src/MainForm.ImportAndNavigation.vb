Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.IO
Imports System.Globalization
Imports ScadaViewer.Classes

Partial Public Class MainForm

    Private Sub ApplyLocalization()
        ' Titolo form
        Me.Text = LanguageManager.GetString("MainForm.Title") & " " & VersionInfo.FullVersionDisplay
        
        ' GroupBox
        groupBoxCabina.Text = LanguageManager.GetString("MainForm.groupBoxCabina")
        groupBoxData.Text = LanguageManager.GetString("MainForm.groupBoxData")
        groupBoxFileSelector.Text = LanguageManager.GetString("MainForm.groupBoxFileSelector")
        groupBoxMouseTime.Text = LanguageManager.GetString("MainForm.groupBoxMouseTime")
        groupBoxPeriodInfo.Text = LanguageManager.GetString("MainForm.groupBoxPeriodInfo")
        groupBoxLegenda.Text = LanguageManager.GetString("MainForm.groupBoxLegenda")
        groupBoxTimeWindow.Text = LanguageManager.GetString("MainForm.groupBoxTimeWindow")
        groupBoxGraphControls.Text = LanguageManager.GetString("MainForm.groupBoxGraphControls")
        
        ' CheckBox
        chkGuideOre.Text = LanguageManager.GetString("MainForm.chkGuideOre")
        chkGuideGiorni.Text = LanguageManager.GetString("MainForm.chkGuideGiorni")
        chkGapTemporali.Text = LanguageManager.GetString("MainForm.chkGapTemporali")
        lblGapThreshold.Text = LanguageManager.GetString("MainForm.lblGapThreshold")
        chkGuideFile.Text = LanguageManager.GetString("MainForm.chkGuideFile")
        chkUmidRil.Text = LanguageManager.GetString("MainForm.chkUmidRil")
        chkMarcia.Text = LanguageManager.GetString("MainForm.chkMarcia")
        chkArresto.Text = LanguageManager.GetString("MainForm.chkArresto")
        chkUmidSet.Text = LanguageManager.GetString("MainForm.chkUmidSet")
        chkTempSet.Text = LanguageManager.GetString("MainForm.chkTempSet")
        chkTempRil.Text = LanguageManager.GetString("MainForm.chkTempRil")
        
        ' Button
        btnShowAll.Text = LanguageManager.GetString("MainForm.btnShowAll")
        btnTimeNext.Text = LanguageManager.GetString("MainForm.btnTimeNext")
        btnTimePrev.Text = LanguageManager.GetString("MainForm.btnTimePrev")
        btnTimeApply.Text = LanguageManager.GetString("MainForm.btnTimeApply")
        btnPrint.Text = LanguageManager.GetString("MainForm.btnPrint")
        btnResetView.Text = LanguageManager.GetString("MainForm.btnResetView")
        lblLineWidth.Text = LanguageManager.GetString("MainForm.lblLineWidth")
        btnExtraFunctions.Text = LanguageManager.GetString("MainForm.btnExtraFunctions")
        btnInfo.Text = LanguageManager.GetString("MainForm.btnInfo")
        btnImportFileDb.Text = LanguageManager.GetString("MainForm.btnImportFileDb")
        btnLiveMode.Text = LanguageManager.GetString("MainForm.btnLiveMode")
        btnLivePrev.Text = LanguageManager.GetString("MainForm.btnLivePrev")
        btnLiveNext.Text = LanguageManager.GetString("MainForm.btnLiveNext")
        btnLiveExit.Text = LanguageManager.GetString("MainForm.btnLiveExit")
        ' btnShowData viene gestito separatamente in base a isLiveMode
        
        ' Label
        Label1.Text = LanguageManager.GetString("MainForm.Label1")
        
        ' RadioButton
        radioDarkMode.Text = LanguageManager.GetString("MainForm.radioDarkMode")
        radioLightMode.Text = LanguageManager.GetString("MainForm.radioLightMode")
        
        ' ToolStripStatusLabel
        statusLabel.Text = LanguageManager.GetString("MainForm.statusLabel")
        
        ' ComboBox TimeUnit
        Dim previousIndex As Integer = comboTimeUnit.SelectedIndex
        ' Items are rebuilt in the language just loaded. Hours must stay at index 0 and Days at
        ' index 1, because ApplyTimeWindow and the prev/next handlers map the index to a unit. The
        ' previous index is restored so a language change keeps the chosen unit.
        comboTimeUnit.Items.Clear()
        comboTimeUnit.Items.Add(LanguageManager.GetString("TimeUnit.Hours"))
        comboTimeUnit.Items.Add(LanguageManager.GetString("TimeUnit.Days"))
        ' Ripristina selezione
        If previousIndex >= 0 AndAlso previousIndex < comboTimeUnit.Items.Count Then
            comboTimeUnit.SelectedIndex = previousIndex
        Else
            comboTimeUnit.SelectedIndex = 0 ' Default: Ore
        End If
        
        ' Testo di btnShowData in base alla modalità live
        If Not isLiveMode Then
            btnShowData.Text = LanguageManager.GetString("MainForm.btnShowData")
        Else
            btnShowData.Text = LanguageManager.GetString("MainForm.btnShowDataLive")
        End If
        
    End Sub

    ' --- GESTIONE IMPORTAZIONE FILE CSV ---

    Private Sub BtnImportFileDb_Click(sender As Object, e As EventArgs)
        ' Verifica licenza prima di aprire la dialog
        If Not isLicenseValid Then
            MessageBox.Show(LanguageManager.GetString("Msg.LicenseImportError"), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ' Esci subito, non aprire la dialog
        End If
        
        Using dialog As New ImportSelectionForm()
            Dim result As DialogResult = dialog.ShowDialog(Me)
            
            If result = DialogResult.Yes Then
                ' Seleziona file
                Using openFileDialog As New OpenFileDialog()
                    openFileDialog.Filter = "File CSV (*.csv)|*.csv|Tutti i file (*.*)|*.*"
                    openFileDialog.Multiselect = False
                    openFileDialog.Title = "Seleziona file CSV da importare"
                    If openFileDialog.ShowDialog() = DialogResult.OK Then
                        importFilePath = openFileDialog.FileName
                        currentImportEncoding = "cp1252" ' Encoding fisso ANSI
                        StartImportUnified()
                    End If
                End Using
            ElseIf result = DialogResult.No Then
                ' Seleziona cartella
                Using folderBrowserDialog As New FolderBrowserDialog()
                    folderBrowserDialog.Description = LanguageManager.GetString("Msg.ImportFolderSelect")
                    If folderBrowserDialog.ShowDialog() = DialogResult.OK Then
                        importFilePath = folderBrowserDialog.SelectedPath
                        currentImportEncoding = "cp1252" ' Encoding fisso ANSI
                        StartImportUnified()
                    End If
                End Using
            End If
        End Using
    End Sub

    Private Sub StartImportUnified()
        ' Rileva se è un file o cartella
        Dim isFolder As Boolean = False
        ' A directory is checked first. A path that is neither a directory nor a file stops here
        ' before any UI is disabled.
        If Directory.Exists(importFilePath) Then
            isFolder = True
        ElseIf File.Exists(importFilePath) Then
            isFolder = False
        Else
            MessageBox.Show(LanguageManager.GetString("Msg.PathNotExists"), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        
        ' Avvia importazione con parametri unificati
        StartImport(isFolder)
    End Sub

    Private Sub StartImport(isFolder As Boolean)
        ' The button stays disabled until RunWorkerCompleted, which keeps RunWorkerAsync from
        ' being called while importWorker is busy. BackgroundWorker throws in that case.
        btnImportFileDb.Enabled = False
        
        ' Crea/resetta ImportProgressForm
        If importProgressForm Is Nothing OrElse importProgressForm.IsDisposed Then
            importProgressForm = New ImportProgressForm()
        End If
        
        importProgressForm.Reset()
        importProgressForm.StatusText = If(isFolder, "Preparazione importazione cartella...", "Preparazione importazione file...")
        
        ' Centra il dialog rispetto alla MainForm
        importProgressForm.CenterOnParent(Me)
        
        ' Mostra il dialog (non-modale per permettere al worker di lavorare)
        importProgressForm.Show(Me)
        ' Lets the progress form paint before the worker starts posting reports.
        Application.DoEvents()
        
        ' Avvia worker con parametri unificati
        Dim args As New ImportWorkerArgs()
        args.IsFolder = isFolder
        args.Path = importFilePath
        args.Encoding = currentImportEncoding
        importWorker.RunWorkerAsync(args)
    End Sub

    Private Sub CancelImport()
        If importWorker.IsBusy Then
            ' Richiedi cancellazione nell'importer (termina le transazioni)
            csvImporter.RequestCancellation()
            
            ' Richiedi cancellazione del worker
            importWorker.CancelAsync()
            
            ' Aggiorna immediatamente il form per mostrare "Annullamento..."
            If importProgressForm IsNot Nothing AndAlso Not importProgressForm.IsDisposed Then
                importProgressForm.StatusText = "Annullamento importazione in corso..."
            End If
            
            UpdateStatus("Annullamento importazione in corso...")
        End If
    End Sub

    Private Sub ImportWorker_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim args As ImportWorkerArgs = CType(e.Argument, ImportWorkerArgs)
        
        Try
            ' Callback per report progresso
            Dim progressCallback As Action(Of Integer, String) = Sub(percent, status)
                                                                    worker.ReportProgress(percent, status)
                                                                End Sub
            
            Dim fileResult As ImportFileResult = Nothing
            
            If args.IsFolder Then
                ' Importa cartella
                fileResult = csvImporter.ImportFolder(args.Path, args.Encoding, progressCallback)
            Else
                ' Importa file singolo
                fileResult = csvImporter.ImportFile(args.Path, args.Encoding, progressCallback, Nothing)
            End If
            
            ' Verifica cancellazione
            If worker.CancellationPending OrElse (importProgressForm IsNot Nothing AndAlso Not importProgressForm.IsDisposed AndAlso importProgressForm.IsCancelled) Then
                e.Cancel = True
                e.Result = New ImportResult(False, "Importazione annullata dall'utente")
            Else
                Dim resultMessage As String = LanguageManager.GetString("Msg.ImportCompletedWithCounts", fileResult.Inserted.ToString(), fileResult.Ignored.ToString())
                e.Result = New ImportResult(True, resultMessage)
            End If
            
        Catch ex As OperationCanceledException
            e.Cancel = True
            e.Result = New ImportResult(False, "Importazione annullata dall'utente")
        Catch ex As Exception
            ' Errors become a failed ImportResult rather than e.Error, so the completed handler
            ' shows result.Message.
            e.Result = New ImportResult(False, "Errore: " & ex.Message)
        End Try
    End Sub

    Private Sub ImportWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        Dim status As String = If(e.UserState IsNot Nothing, e.UserState.ToString(), "")
        
        ' Aggiorna la status strip della MainForm
        UpdateStatus(status)
        
        ' Aggiorna anche il dialog di progresso
        If importProgressForm IsNot Nothing AndAlso Not importProgressForm.IsDisposed Then
            importProgressForm.ProgressValue = e.ProgressPercentage
            importProgressForm.StatusText = status
            
            ' Verifica se l'utente ha richiesto l'annullamento
            If importProgressForm.IsCancelled Then
                CancelImport()
            End If
        End If
    End Sub

    Private Sub ImportWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        ' Chiudi il dialog di progresso
        If importProgressForm IsNot Nothing AndAlso Not importProgressForm.IsDisposed Then
            ' AllowClose is called before Close, on the same form instance that the cancel path
            ' and the worker read.
            importProgressForm.AllowClose()
            importProgressForm.Hide()
            importProgressForm.Close()
        End If
        
        btnImportFileDb.Enabled = True

        ' Cancelled is checked before Result, because reading e.Result of a cancelled
        ' BackgroundWorker throws.
        If e.Cancelled Then
            UpdateStatus("Importazione annullata")
            MessageBox.Show(LanguageManager.GetString("Msg.ImportCancelled"), LanguageManager.GetString("Msg.ImportCancelledTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)

        ElseIf e.Error IsNot Nothing Then
            UpdateStatus(LanguageManager.GetString("Msg.ImportError", e.Error.Message))
            MessageBox.Show(LanguageManager.GetString("Msg.ImportError", e.Error.Message), LanguageManager.GetString("Msg.ImportErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else
            Dim result As ImportResult = CType(e.Result, ImportResult)
            
            If result.Success Then
                ' Pulizia cache obsoleta dopo import riuscito
                ClearCache()
                UpdateStatus(result.Message)
                MessageBox.Show(result.Message, LanguageManager.GetString("Msg.ImportTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                
                ' Popola il selettore cabine e il selettore date
                PopulateCabinaSelector()
                PopulateDateSelector()

            Else
                UpdateStatus("Errore durante l'importazione")
                MessageBox.Show(result.Message, LanguageManager.GetString("Msg.ImportErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub

    ' --- LOGICA SELETTORI E NAVIGAZIONE ---
    Private Sub PopulateCabinaSelector()
        comboCabinaSelector.Items.Clear()

        ' Disabilita gli altri controlli e mostra il progresso
        SetControlsEnabled(False)
        ShowProgress(True)

        UpdateStatus("Caricamento cabine...")
        Application.DoEvents()
        
        Try
            Dim cabine As List(Of String) = dbManager.GetDistinctCabine()
            For Each cabina As String In cabine
                comboCabinaSelector.Items.Add(cabina)
            Next
            If comboCabinaSelector.Items.Count > 0 Then
                ' Selecting the first cabin raises SelectedIndexChanged, which sets selectedCabina
                ' and fills the date selector.
                comboCabinaSelector.SelectedIndex = 0
            End If
        Finally
            ShowProgress(False)
            SetControlsEnabled(True)
        End Try
        
    End Sub

    Private Sub PopulateDateSelector()
        comboDateSelector.Items.Clear()

        ' Disabilita gli altri controlli e mostra il progresso
        SetControlsEnabled(False)
        ShowProgress(True)

        UpdateStatus("Caricamento date...")
        Application.DoEvents()
        
        Try
            Dim dates As List(Of Date) = dbManager.GetDistinctDates(selectedCabina)
            ' Debug log: quante date sono state ricevute
            Dim debugData As New Dictionary(Of String, Object)()
            debugData.Add("datesCount", dates.Count)
            debugData.Add("selectedCabina", If(String.IsNullOrEmpty(selectedCabina), "NULL", selectedCabina))
            DebugLogger.WriteLog("MainForm.vb:438", "PopulateDateSelector: dates received", debugData, "debug-session", "run1", "C")
            ' Popola il combobox con le date disponibili
            For Each d As DateTime In dates
                ' The format must stay in step with the ParseExact in
                ' ComboDateSelector_SelectedIndexChanged and the lookup in
                ' UpdateDateSelectorFromCurrentData.
                comboDateSelector.Items.Add(d.ToString("dd/MM/yyyy"))
            Next

            ' Se ci sono date, seleziona la prima
            If comboDateSelector.Items.Count > 0 Then
                ' After Items.Clear the index is -1, so setting 0 raises SelectedIndexChanged. The
                ' first date's data loads here, while the controls are still disabled.
                comboDateSelector.SelectedIndex = 0
            Else
                ' Nessuna data disponibile - mostra messaggio e non permettere caricamento dati
                UpdateStatus("Nessuna data disponibile con dati sufficienti (minimo 2 record richiesti)")
                ' With no dates nothing is selected, so the date handler never fires and no data
                ' is loaded.
                comboDateSelector.Text = ""
            End If
        Finally
            ShowProgress(False)
            SetControlsEnabled(True)
        End Try
        
    End Sub

    Private Sub UpdateDateSelectorFromCurrentData()
        ' Aggiorna il date selector in base alla data dei dati correnti
        If currentViewData IsNot Nothing AndAlso currentViewData.Rows.Count > 0 Then
            Try
                ' Only the first row is used, so a window spanning several days selects the day it
                ' starts on. The string must match the "dd/MM/yyyy" text written by
                ' PopulateDateSelector.
                Dim firstTimestamp As String = currentViewData.Rows(0)("timestamp").ToString()
                If DateTime.TryParse(firstTimestamp, Nothing, DateTimeStyles.None, Nothing) Then
                    Dim currentDate As DateTime = DateTime.Parse(firstTimestamp)
                    Dim dateStr As String = currentDate.ToString("dd/MM/yyyy")
                    
                    ' Seleziona senza generare evento SelectedIndexChanged
                    RemoveHandler comboDateSelector.SelectedIndexChanged, AddressOf ComboDateSelector_SelectedIndexChanged
                    
                    ' Cerca la data nel combobox
                    Dim foundIndex As Integer = -1
                    For i As Integer = 0 To comboDateSelector.Items.Count - 1
                        If comboDateSelector.Items(i).ToString() = dateStr Then
                            foundIndex = i
                            Exit For
                        End If
                    Next
                    
                    ' Se trovata, seleziona
                    If foundIndex >= 0 Then
                        comboDateSelector.SelectedIndex = foundIndex
                    End If
                    
                    AddHandler comboDateSelector.SelectedIndexChanged, AddressOf ComboDateSelector_SelectedIndexChanged
                End If
            Catch
                ' Ignora errori nel parsing
            End Try
        End If
    End Sub

    Private Sub ComboCabinaSelector_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' The guard runs before the live-mode branch so that code filling the selectors can change
        ' them without triggering either path.
        If suppressLiveSelectorEvents Then Return

        If isLiveMode Then
            ApplyLiveCabinaSelection(Nothing)
            Return
        End If

        If comboCabinaSelector.SelectedItem IsNot Nothing Then
            Dim newCabina As String = comboCabinaSelector.SelectedItem.ToString()
            
            ' Se è cambiata la cabina, invalida solo le entry della vecchia cabina e cancella il vecchio worker se in esecuzione
            If Not String.IsNullOrEmpty(selectedCabina) AndAlso selectedCabina <> newCabina Then
                ' Invalida solo le entry della vecchia cabina
                ClearCacheForCabina(selectedCabina)
                
                ' Debug log: controlla cachePreloadWorker prima del CancelAsync
                Dim debugData As New Dictionary(Of String, Object)()
                debugData.Add("selectedCabina", If(String.IsNullOrEmpty(selectedCabina), "NULL", selectedCabina))
                debugData.Add("newCabina", If(String.IsNullOrEmpty(newCabina), "NULL", newCabina))
                debugData.Add("cachePreloadWorkerIsNothing", cachePreloadWorker Is Nothing)
                DebugLogger.WriteLog("MainForm.vb:513", "ComboCabinaSelector_SelectedIndexChanged: checking cachePreloadWorker", debugData, "debug-session", "run1", "A")
                
                ' Cancella il vecchio worker se in esecuzione
                If cachePreloadWorker IsNot Nothing AndAlso cachePreloadWorker.IsBusy Then
                    cachePreloadWorker.CancelAsync()
                End If
            End If
            
            ' This must be assigned before PopulateDateSelector, because GetDistinctDates reads
            ' selectedCabina.
            selectedCabina = newCabina
            PopulateDateSelector()
        End If
    End Sub

    Private Sub ComboDateSelector_SelectedIndexChanged(sender As Object, e As EventArgs)
        If suppressLiveSelectorEvents Then Return

        If isLiveMode Then
            ApplyLiveDateSelection()
            Return
        End If

        If comboDateSelector.SelectedItem IsNot Nothing Then
            Dim selectedDateStr As String = comboDateSelector.SelectedItem.ToString()
            ' Usa formato italiano DD/MM/YYYY
            If DateTime.TryParseExact(selectedDateStr, "dd/MM/yyyy", Nothing, Nothing, Nothing) Then
                Dim selectedDate As DateTime = DateTime.ParseExact(selectedDateStr, "dd/MM/yyyy", Nothing)
                ' Imposta la data di riferimento nella finestra temporale
                timeWindow.ReferenceDate = selectedDate.Date
                
                ' Applica la finestra temporale
                ApplyTimeWindow()
            End If
        End If
    End Sub

    Private Sub ApplyTimeWindow()
        ' Applica la finestra temporale basata su unità e valore
        If isLiveMode OrElse String.IsNullOrEmpty(selectedCabina) Then Return

        ' Index 0 is hours and every other index, including -1, is days. This relies on the
        ' Hours-then-Days order in which ApplyLocalization fills comboTimeUnit.
        Dim unit As String = If(comboTimeUnit.SelectedIndex = 0, "Ore", "Giorni")
        Dim value As Integer = Convert.ToInt32(spinTimeValue.Value)
        
        ' Se timeWindow.ReferenceDate è nullo, usa la data corrente
        If Not timeWindow.ReferenceDate.HasValue Then
            ' DateTime.Now almost always has a time part, so the hours branch below leaves it as
            ' is.
            timeWindow.ReferenceDate = DateTime.Now
        End If
        
        If unit = "Ore" Then
            ' Se timeWindow.ReferenceDate contiene solo una data (senza ora specifica)
            ' usa l'ultimo timestamp del file della data selezionata
            If timeWindow.ReferenceDate.Value.TimeOfDay.TotalSeconds = 0 Then
                Dim refDate As DateTime = timeWindow.ReferenceDate.Value.Date
                Dim lastTs As DateTime? = dbManager.GetLastTimestampForDate(selectedCabina, refDate)
                If Not lastTs.HasValue Then
                    ' Fallback: usa l'ultimo timestamp generale
                    lastTs = dbManager.GetLastTimestamp(selectedCabina)
                End If
                If lastTs.HasValue Then
                    timeWindow.ReferenceDate = lastTs.Value
                End If
            End If
        End If

        ' Aggiorna timeWindow con i nuovi valori selezionati, mantenendo ReferenceDate
        timeWindow.Unit = unit
        timeWindow.Value = value

        Dim startDate As DateTime? = timeWindow.GetStartDate()
        Dim endDate As DateTime? = timeWindow.GetEndDate()

        ' Carica i dati per il periodo selezionato
        LoadDataForView(startDate, endDate)

        ' Aggiorna il plot con i nuovi dati
        UpdatePlot()
    End Sub

    Private Sub BtnTimeApply_Click(sender As Object, e As EventArgs)
        ' Applica la finestra temporale basata su unità e valore
        ApplyTimeWindow()
    End Sub

    Private Sub BtnTimePrev_Click(sender As Object, e As EventArgs)
        ' Sposta indietro la finestra temporale al file di dati precedente
        If isLiveMode Then Return
        If Not timeWindow.ReferenceDate.HasValue OrElse String.IsNullOrEmpty(selectedCabina) Then Return

        Dim unit As String = If(comboTimeUnit.SelectedIndex = 0, "Ore", "Giorni")
        Dim value As Integer = Convert.ToInt32(spinTimeValue.Value)

        ' Ottieni tutte le date disponibili per questa cabina
        Dim dates As List(Of Date) = dbManager.GetDistinctDates(selectedCabina)
        If dates.Count = 0 Then Return

        ' Ordina le date in ordine crescente
        dates.Sort()

        ' Data di riferimento corrente (solo giorno)
        Dim currentDate As DateTime = timeWindow.ReferenceDate.Value.Date

        ' Calcola la nuova data di riferimento spostando indietro
        ' La nuova data sarà a value intervalli indietro rispetto alla data di riferimento corrente
        ' Cerca l'ultimo file disponibile non successivo a tale data
        ' Se non esiste, prende il primo file disponibile
        Dim newReferenceDate As DateTime? = Nothing

        If unit = "Giorni" Then
            ' Calcola la target date: value giorni indietro
            Dim targetDate As Date = currentDate.AddDays(-value)
            ' Cerca, dalla fine, il primo file disponibile che è <= targetDate
            For i As Integer = dates.Count - 1 To 0 Step -1
                Dim checkDate As Date = dates(i).Date
                If checkDate <= targetDate Then
                    newReferenceDate = checkDate
                    Exit For
                End If
            Next
            ' Se non trovato, usa il primo file disponibile
            If Not newReferenceDate.HasValue AndAlso dates.Count > 0 Then
                newReferenceDate = dates(0).Date
            End If
        Else ' "Ore"
            ' Calcola la target date: value ore indietro
            Dim targetDateTime As DateTime = currentDate.AddHours(-value)
            ' Cerca, dalla fine, il primo file disponibile che è <= targetDateTime
            For i As Integer = dates.Count - 1 To 0 Step -1
                Dim checkDate As Date = dates(i)
                If checkDate <= targetDateTime Then
                    newReferenceDate = checkDate
                    Exit For
                End If
            Next
            ' Se non trovato, usa il primo file disponibile
            If Not newReferenceDate.HasValue AndAlso dates.Count > 0 Then
                newReferenceDate = dates(0)
            End If
        End If

        ' Se è stata trovata una data, applica la finestra temporale e aggiorna il selettore
        If newReferenceDate.HasValue Then
            ' ApplyTimeWindow must run before UpdateDateSelectorFromCurrentData, because the
            ' selector is synced from the first row of the data it loads.
            timeWindow.ReferenceDate = newReferenceDate
            ApplyTimeWindow()
            UpdateDateSelectorFromCurrentData()
        End If
    End Sub

    Private Sub BtnTimeNext_Click(sender As Object, e As EventArgs)
        ' Sposta avanti la finestra temporale al file di dati successivo
        If isLiveMode Then Return
        If Not timeWindow.ReferenceDate.HasValue OrElse String.IsNullOrEmpty(selectedCabina) Then Return

        Dim unit As String = If(comboTimeUnit.SelectedIndex = 0, "Ore", "Giorni")
        Dim value As Integer = Convert.ToInt32(spinTimeValue.Value)

        ' Ottieni tutte le date disponibili per questa cabina
        Dim dates As List(Of Date) = dbManager.GetDistinctDates(selectedCabina)
        If dates.Count = 0 Then Return

        ' Ordina le date in ordine crescente
        dates.Sort()

        ' Data di riferimento corrente (solo giorno)
        Dim currentDate As DateTime = timeWindow.ReferenceDate.Value.Date

        ' Calcola la nuova data di riferimento spostando avanti
        ' La nuova data sarà a value intervalli avanti rispetto alla data di riferimento corrente
        ' Cerca il primo file disponibile non precedente a tale data
        ' Se non esiste, prende l'ultimo file disponibile
        Dim newReferenceDate As DateTime? = Nothing

        If unit = "Giorni" Then
            ' Calcola la target date: value giorni avanti
            Dim targetDate As Date = currentDate.AddDays(value)
            ' Cerca il primo file disponibile che è >= targetDate (ordinamento crescente)
            For i As Integer = 0 To dates.Count - 1
                Dim checkDate As Date = dates(i).Date
                If checkDate >= targetDate Then
                    newReferenceDate = checkDate
                    Exit For
                End If
            Next
            ' Se non trovato, usa l'ultimo file disponibile
            If Not newReferenceDate.HasValue AndAlso dates.Count > 0 Then
                newReferenceDate = dates(dates.Count - 1).Date
            End If
        Else ' "Ore"
            ' Calcola la target date: value ore avanti
            Dim targetDateTime As DateTime = currentDate.AddHours(value)
            ' Cerca il primo file disponibile che è >= targetDateTime (ordinamento crescente)
            For i As Integer = 0 To dates.Count - 1
                Dim checkDate As Date = dates(i)
                If checkDate >= targetDateTime Then
                    newReferenceDate = checkDate
                    Exit For
                End If
            Next
            ' Se non trovato, usa l'ultimo file disponibile
            If Not newReferenceDate.HasValue AndAlso dates.Count > 0 Then
                newReferenceDate = dates(dates.Count - 1)
            End If
        End If

        ' Se è stata trovata una data, applica la finestra temporale e aggiorna il selettore
        If newReferenceDate.HasValue Then
            timeWindow.ReferenceDate = newReferenceDate
            ApplyTimeWindow()
            UpdateDateSelectorFromCurrentData()
        End If
    End Sub

    Private Sub BtnShowAll_Click(sender As Object, e As EventArgs)
        ' Mostra tutti i dati (senza limiti di periodo)
        If isLiveMode Then Return

        ' Both bounds are Nothing, so the whole cabin history loads and no preload starts.
        LoadDataForView(Nothing, Nothing)

        ' Aggiorna il plot
        UpdatePlot()
    End Sub

    Private Sub LoadDataForView(startDate As DateTime?, endDate As DateTime?)
        If isLiveMode Then
            LoadLiveFile()
            Return
        End If

        ' Crea la chiave cache
        Dim startDateStr As String = If(startDate.HasValue, startDate.Value.ToString("yyyy-MM-dd HH:mm:ss"), "null")
        Dim endDateStr As String = If(endDate.HasValue, endDate.Value.ToString("yyyy-MM-dd HH:mm:ss"), "null")
        ' The key is the cabin plus both bounds to the second, with "null" for an open bound.
        ' "Show all" therefore gets its own key, cabin_null_null. Bounds that differ only below
        ' one second share a key.
        Dim cacheKey As String = $"{selectedCabina}_{startDateStr}_{endDateStr}"

        ' Resetta originalViewData per essere consistente con il comportamento del plot iniziale
        originalViewData = Nothing

        ' Verifica se i dati sono già in cache
        If dataCache.ContainsKey(cacheKey) Then
            ' Aggiorna la lista degli accessi recenti
            cacheAccessOrder.Remove(cacheKey)
            cacheAccessOrder.Add(cacheKey)
            
            ' Carica dalla cache
            currentViewData = dataCache(cacheKey)
            UpdateStatus($"Pronto (dati da cache: {currentViewData.Rows.Count} record)")
        Else
            ' Carica dal database
            SetControlsEnabled(False)
            ShowProgress(True)

            UpdateStatus("Caricamento dati dal database...")
            ' Lets the status text and progress indicator paint before the database call blocks
            ' the UI thread.
            Application.DoEvents()

            Try
                currentViewData = dbManager.LoadData(selectedCabina, startDate, endDate)
                
                ' Debug log: dopo il caricamento dati
                Dim debugData As New Dictionary(Of String, Object)()
                debugData.Add("rowsCount", currentViewData.Rows.Count)
                debugData.Add("cacheKey", If(String.IsNullOrEmpty(cacheKey), "NULL", cacheKey))
                DebugLogger.WriteLog("MainForm.vb:751", "LoadDataForView: data loaded", debugData, "debug-session", "run1", "D")
                
                AddToCache(cacheKey, currentViewData)
                UpdateStatus($"Caricati {currentViewData.Rows.Count} record dal database")
            Finally
                ShowProgress(False)
                SetControlsEnabled(True)
            End Try
        End If

        ' Aggiorna le info del periodo
        UpdatePeriodInfo()

        ' Popola il selettore di file
        PopulateFileSelector()

        ' Avvia il preload della cache per le finestre temporali limitate
        If startDate.HasValue AndAlso endDate.HasValue Then
            StartCachePreload(startDate, endDate)
        End If
    End Sub

    ''' <summary>
    ''' Returns the window to preload around [startDate, endDate]. If either bound is missing it
    ''' returns (Nothing, Nothing). Any unit other than "Ore" is treated as days. Example in hours:
    ''' a 6 h range extends 18 h back and 18 h forward, 1.5 days in total, so the cap does not
    ''' apply. Example in days: a 7 day range extends 7 + 7 = 14 days, so both sides are scaled by
    ''' 10/14 to 5 days each.
    ''' </summary>
    Private Function CalculateCacheWindow(startDate As DateTime?, endDate As DateTime?, unit As String, value As Integer) As Tuple(Of DateTime?, DateTime?)
        If Not startDate.HasValue OrElse Not endDate.HasValue Then
            Return New Tuple(Of DateTime?, DateTime?)(Nothing, Nothing)
        End If

        ' Calcola il range della finestra temporale selezionata
        Dim rangeDuration As TimeSpan = endDate.Value - startDate.Value
        
        ' Calcola l'estensione della finestra prima e dopo il range selezionato
        Dim windowSizePrev As TimeSpan
        Dim windowSizeNext As TimeSpan
        
        ' Per "Ore": tre volte la durata del range, indietro e avanti
        ' Per "Giorni": la durata del range, indietro e avanti
        If unit = "Ore" Then
            Dim hours As Double = rangeDuration.TotalHours
            windowSizePrev = TimeSpan.FromHours(hours * 3)
            windowSizeNext = TimeSpan.FromHours(hours * 3)
        Else ' "Giorni"
            Dim days As Double = rangeDuration.TotalDays
            windowSizePrev = TimeSpan.FromDays(days)
            ' In days mode the cache extends by one window length on each side, before the 10 day
            ' cap.
            windowSizeNext = TimeSpan.FromDays(days)
        End If
        
        ' Limita l'estensione totale a 10 giorni
        Dim maxIntervals As Double = MAX_CACHE_DAYS
        Dim totalIntervals As Double = windowSizePrev.TotalDays + windowSizeNext.TotalDays
        If totalIntervals > maxIntervals Then
            ' Scala proporzionalmente per rispettare il limite
            Dim scaleFactor As Double = maxIntervals / totalIntervals
            windowSizePrev = TimeSpan.FromDays(windowSizePrev.TotalDays * scaleFactor)
            windowSizeNext = TimeSpan.FromDays(windowSizeNext.TotalDays * scaleFactor)
        End If
        
        ' Calcola la finestra estesa
        Dim extendedStartDate As DateTime? = startDate.Value.Subtract(windowSizePrev)
        Dim extendedEndDate As DateTime? = endDate.Value.Add(windowSizeNext)
        
        Return New Tuple(Of DateTime?, DateTime?)(extendedStartDate, extendedEndDate)
    End Function

End Class

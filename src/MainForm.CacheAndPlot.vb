Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Text
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing
Imports PdfSharp
Imports Newtonsoft.Json
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.IO
Imports System.ComponentModel
Imports ScadaViewer.Classes

Partial Public Class MainForm

#Region "Cache Preload Background Worker"

    ''' <summary>
    ''' Inizia il pre-caricamento dei dati per ottimizzare il zoom/scroll
    ''' </summary>
    Private Sub StartCachePreload(currentStartDate As Date?, currentEndDate As Date?)
        ' No preload without a cabina and both current bounds.
        If String.IsNullOrEmpty(selectedCabina) OrElse Not currentStartDate.HasValue OrElse Not currentEndDate.HasValue Then
            Return
        End If

        Dim logData = New Dictionary(Of String, Object)
        logData("selectedCabina") = If(String.IsNullOrEmpty(selectedCabina), "NULL", selectedCabina)
        logData("cachePreloadWorkerIsNothing") = (cachePreloadWorker Is Nothing)
        DebugLogger.WriteLog("MainForm.vb:835", "StartCachePreload: checking cachePreloadWorker", logData, "debug-session", "run1", "A")

        ' Se il worker è Nothing (inizializzazione fallita), esci immediatamente
        If cachePreloadWorker Is Nothing Then
            DebugLogger.WriteLog("MainForm.vb:846", "StartCachePreload: cachePreloadWorker is Nothing - returning early", Nothing, "debug-session", "run1", "A")
            Return
        End If

        ' Se c'è già un'operazione in corso, non avviarne una nuova
        If cachePreloadWorker.IsBusy Then
            Return
        End If

        ' Calcola la finestra di pre-caricamento
        Dim timeUnit As String = If(comboTimeUnit.SelectedIndex = 0, "Ore", "Giorni")
        Dim timeValue As Integer = Convert.ToInt32(spinTimeValue.Value)

        Dim cacheWindow = CalculateCacheWindow(currentStartDate, currentEndDate, timeUnit, timeValue)
        ' If either bound of the window is Nothing, the whole preload is skipped.
        If Not cacheWindow.Item1.HasValue OrElse Not cacheWindow.Item2.HasValue Then
            Return
        End If

        ' Avvia il worker con i parametri
        Dim args = New CachePreloadArgs() With {
            .Cabina = selectedCabina,
            .CurrentStartDate = currentStartDate,
            .CurrentEndDate = currentEndDate,
            .CacheStartDate = cacheWindow.Item1,
            .CacheEndDate = cacheWindow.Item2
        }

        ' RunWorkerAsync still throws InvalidOperationException if the worker became busy after
        ' the IsBusy check. That case is ignored, so at most one preload runs at a time and a
        ' request that arrives meanwhile is dropped, not queued.
        Try
            cachePreloadWorker.RunWorkerAsync(args)
        Catch ex As InvalidOperationException
            ' Il worker è già in esecuzione
        End Try
    End Sub

    ''' <summary>
    ''' Esegue il pre-caricamento dei dati nel BackgroundWorker
    ''' </summary>
    Private Sub CachePreloadWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim args = CType(e.Argument, CachePreloadArgs)
        Dim worker = CType(sender, System.ComponentModel.BackgroundWorker)

        ' Any exception ends this preload quietly; chunks already added stay in the cache.
        Try
            ' Pre-carica il periodo prima dei dati correnti
            If args.CurrentStartDate.HasValue AndAlso args.CacheStartDate.HasValue Then
                Dim preloadStartDate = args.CacheStartDate
                ' The window before the data ends one second before the current start, and the
                ' window after starts one second after the current end, so the range already on
                ' screen is not loaded again.
                Dim preloadEndDate As Date? = args.CurrentStartDate.Value.AddSeconds(-1)

                ' Verifica che preloadEndDate sia > preloadStartDate per evitare errori in PreloadDataRange
                If preloadStartDate.HasValue AndAlso preloadEndDate.HasValue AndAlso preloadEndDate.Value > preloadStartDate.Value Then
                    ' Cancellation is checked only before each of the two ranges; once
                    ' PreloadDataRange starts, it runs all its chunks.
                    If worker.CancellationPending Then
                        e.Cancel = True
                        Return
                    End If

                    PreloadDataRange(args.Cabina, preloadStartDate, preloadEndDate)
                End If
            End If

            ' Pre-carica il periodo dopo i dati correnti
            If args.CurrentEndDate.HasValue AndAlso args.CacheEndDate.HasValue Then
                Dim preloadStartDate As Date? = args.CurrentEndDate.Value.AddSeconds(1)
                Dim preloadEndDate = args.CacheEndDate

                ' Verifica che preloadEndDate sia > preloadStartDate per evitare errori in PreloadDataRange
                If preloadStartDate.HasValue AndAlso preloadEndDate.HasValue AndAlso preloadEndDate.Value > preloadStartDate.Value Then
                    If worker.CancellationPending Then
                        e.Cancel = True
                        Return
                    End If

                    PreloadDataRange(args.Cabina, preloadStartDate, preloadEndDate)
                End If
            End If
        Catch ex As Exception
            ' Errore nel pre-caricamento non critico
        End Try
    End Sub

    ''' <summary>
    ''' Pre-carica un range di date specifico
    ''' </summary>
    Private Sub PreloadDataRange(cabina As String, startDate As Date?, endDate As Date?)
        If String.IsNullOrEmpty(cabina) OrElse Not startDate.HasValue OrElse Not endDate.HasValue Then
            Return
        End If

        ' Verifica che endDate sia > startDate (richiesto per HoursDiff > 0 nella query)
        If endDate.Value <= startDate.Value Then
            Return ' Non pre-caricare se le date sono uguali o invalide
        End If

        ' Dividi il range in chunk piccoli per performance
        Dim totalSpan = endDate.Value - startDate.Value

        ' chunkSpan è sempre > 0 perché totalSpan > 0
        Dim chunkSpan As TimeSpan
        ' Chunk size depends on the span: over 3 days gives 1-day chunks, over 12 hours gives
        ' 12-hour chunks, otherwise the whole span is one chunk. Example: a 5-day range gives 5
        ' chunks, the last one clamped to endDate.
        If totalSpan.TotalDays > 3 Then
            chunkSpan = TimeSpan.FromDays(1)
        ElseIf totalSpan.TotalHours > 12 Then
            chunkSpan = TimeSpan.FromHours(12)
        Else
            chunkSpan = totalSpan
        End If

        ' Carica i dati in chunk
        Dim currentDate = startDate.Value
        While currentDate < endDate.Value
            ' Limita chunkEnd a endDate per evitare sovrapposizioni che causerebbero HoursDiff = 0
            Dim chunkEnd = If(currentDate.Add(chunkSpan) > endDate.Value, endDate.Value, currentDate.Add(chunkSpan))

            ' The key holds the cabina and the chunk's exact start and end to the second, so an
            ' entry is found again only by a request with the same boundaries.
            Dim cacheKey = $"{cabina}_{currentDate:yyyy-MM-dd HH:mm:ss}_{chunkEnd:yyyy-MM-dd HH:mm:ss}"

            ' Verifica cache thread-safe
            Dim alreadyInCache = False

            Dim logData = New Dictionary(Of String, Object)
            logData("cacheKey") = If(String.IsNullOrEmpty(cacheKey), "NULL", cacheKey)
            logData("invokeRequired") = Me.InvokeRequired
            DebugLogger.WriteLog("MainForm.vb:969", "PreloadDataRange: checking cache", logData, "debug-session", "run1", "B")

            If Me.InvokeRequired Then
                alreadyInCache = CBool(Me.Invoke(CType(Function(key As String) dataCache.ContainsKey(key), Func(Of String, Boolean)), cacheKey))
            Else
                alreadyInCache = dataCache.ContainsKey(cacheKey)
            End If

            If Not alreadyInCache Then
                ' A failed load skips only this chunk; the loop still advances.
                Try
                    Dim data = dbManager.LoadData(cabina, currentDate, chunkEnd)
                    ' Only non-empty results are stored, so a chunk with no rows is queried again
                    ' by every preload that covers it.
                    If data IsNot Nothing AndAlso data.Rows.Count > 0 Then
                        ' Aggiungi alla cache thread-safe
                        If Me.InvokeRequired Then
                            Me.Invoke(New Action(Of String, DataTable)(AddressOf AddToCache), cacheKey, data)
                        Else
                            AddToCache(cacheKey, data)
                        End If
                    End If
                Catch
                    ' Errore nel pre-caricamento, continua con il prossimo chunk
                End Try
            End If

            ' Assicura progresso avanzando di almeno 1 secondo per evitare loop infinito
            currentDate = chunkEnd.AddSeconds(1)
        End While
    End Sub

    ''' <summary>
    ''' Aggiunge un DataTable alla cache con gestione LRU
    ''' </summary>
    Private Sub AddToCache(cacheKey As String, data As DataTable)
        Dim entryLogData = New Dictionary(Of String, Object)
        entryLogData("cacheKey") = If(String.IsNullOrEmpty(cacheKey), "NULL", cacheKey)
        entryLogData("dataRowsCount") = If(data Is Nothing, 0, data.Rows.Count)
        entryLogData("currentCacheSize") = dataCache.Count
        DebugLogger.WriteLog("MainForm.vb:1010", "AddToCache: entry", entryLogData, "debug-session", "run1", "B")

        ' Gestisci limite cache
        If dataCache.Count >= MAX_CACHE_SIZE AndAlso cacheAccessOrder.Count > 0 Then
            ' Rimuovi l'elemento meno recentemente usato
            Dim oldestKey = cacheAccessOrder(0)
            dataCache.Remove(oldestKey)
            cacheAccessOrder.RemoveAt(0)
        End If

        ' Aggiungi alla cache
        dataCache(cacheKey) = data
        cacheAccessOrder.Add(cacheKey)

        Dim exitLogData = New Dictionary(Of String, Object)
        exitLogData("cacheKey") = If(String.IsNullOrEmpty(cacheKey), "NULL", cacheKey)
        exitLogData("newCacheSize") = dataCache.Count
        DebugLogger.WriteLog("MainForm.vb:1032", "AddToCache: exit", exitLogData, "debug-session", "run1", "B")
    End Sub

    ''' <summary>
    ''' Pulisce la cache
    ''' </summary>
    Private Sub ClearCache()
        ' Both collections are cleared together so cacheAccessOrder names no key that is no longer
        ' cached.
        dataCache.Clear()
        cacheAccessOrder.Clear()
    End Sub

    ''' <summary>
    ''' Pulisce la cache per una cabina specifica
    ''' </summary>
    Private Sub ClearCacheForCabina(cabina As String)
        ' Keys are collected first because removing from dataCache while enumerating its Keys
        ' would throw.
        Dim keysToRemove As New List(Of String)

        For Each key In dataCache.Keys
            ' Cache keys begin with the cabina name and an underscore, as built in
            ' PreloadDataRange, which is what this prefix test matches.
            If key.StartsWith(cabina & "_") Then
                keysToRemove.Add(key)
            End If
        Next

        For Each key In keysToRemove
            dataCache.Remove(key)
            cacheAccessOrder.Remove(key)
        Next
    End Sub


#End Region

    ' Aggiornamento informazioni periodo
    Private Sub UpdatePeriodInfo()
        ' Start and end come from the first and last rows, so they are the real extremes only if
        ' rows are in timestamp order.
        If currentViewData IsNot Nothing AndAlso currentViewData.Rows.Count > 0 Then
            ' Trova i timestamp minimo e massimo nei dati visualizzati
            ' I dati sono ordinati per timestamp (ORDER BY file_id, timestamp)
            Dim firstRow As DataRow = currentViewData.Rows(0)
            Dim lastRow As DataRow = currentViewData.Rows(currentViewData.Rows.Count - 1)

            Dim startDate As DateTime
            Dim endDate As DateTime

            If TypeOf firstRow("timestamp") Is DateTime Then
                startDate = CType(firstRow("timestamp"), DateTime)
            Else
                ' If parsing fails, the date stays DateTime.MinValue and the label shows
                ' 01/01/0001 00:00:00.
                DateTime.TryParse(firstRow("timestamp").ToString(), startDate)
            End If

            If TypeOf lastRow("timestamp") Is DateTime Then
                endDate = CType(lastRow("timestamp"), DateTime)
            Else
                DateTime.TryParse(lastRow("timestamp").ToString(), endDate)
            End If

            Dim startDateStr As String = startDate.ToString("dd/MM/yyyy HH:mm:ss")
            Dim endDateStr As String = endDate.ToString("dd/MM/yyyy HH:mm:ss")
            Dim totalRecords As Integer = currentViewData.Rows.Count

            lblPeriodInfo.Text = $"Dal {startDateStr}" & vbCrLf & $"Al {endDateStr}" & vbCrLf & $"Totale {totalRecords} record"
        Else
            lblPeriodInfo.Text = LanguageManager.GetString("MainForm.lblNoData")
        End If
    End Sub


#Region "Plot"

    Private Sub UpdatePlot()
        If customGraph Is Nothing Then

            Return
        End If

        ' 1. Pulisci il grafico
        customGraph.ClearCurves()
        customGraph.ClearGuides()
        customGraph.ClearCustomXTicks()

        If currentViewData Is Nothing OrElse currentViewData.Rows.Count = 0 Then
            customGraph.Invalidate()
            UpdateStatus("Nessun dato disponibile")
            Return
        End If

        ' Verifica che ci siano almeno 2 record per generare la curva
        If currentViewData.Rows.Count < 2 Then
            Dim logData = New Dictionary(Of String, Object)
            logData("rowsCount") = currentViewData.Rows.Count
            logData("selectedCabina") = If(String.IsNullOrEmpty(selectedCabina), "NULL", selectedCabina)
            DebugLogger.WriteLog("MainForm.vb:1099", "UpdatePlot: insufficient data", logData, "debug-session", "run1", "F")

            customGraph.Invalidate()
            UpdateStatus($"Dati insufficienti: solo {currentViewData.Rows.Count} record disponibile. Sono necessari almeno 2 record per generare il grafico.")
            Return
        End If

        ' 2. Prepara i dati per custom plot
        Dim dataPoints As New List(Of Double)
        Dim tempRilValues As New List(Of Double)
        Dim umidRilValues As New List(Of Double)
        Dim tempSetValues As New List(Of Double)
        Dim umidSetValues As New List(Of Double)
        Dim arrestoValues As New List(Of Double)
        Dim marciaValues As New List(Of Double)
        Dim timestamps As New List(Of DateTime)
        Dim filenames As New List(Of String)

        ' Popola le liste dati
        For i As Integer = 0 To currentViewData.Rows.Count - 1
            Dim row As DataRow = currentViewData.Rows(i)

            ' Punto dati
            dataPoints.Add(i)

            ' Timestamp
            timestamps.Add(DateTime.Parse(row("timestamp").ToString()))

            ' Filename per guide file
            Dim filename As String = If(IsDBNull(row("filename")), "", row("filename").ToString())
            filenames.Add(filename)

            ' Dati curve
            tempRilValues.Add(If(IsDBNull(row("temp_ril")), Double.NaN, CDbl(row("temp_ril"))))
            umidRilValues.Add(If(IsDBNull(row("umid_ril")), Double.NaN, CDbl(row("umid_ril"))))
            tempSetValues.Add(If(IsDBNull(row("temp_set")), Double.NaN, CDbl(row("temp_set"))))
            umidSetValues.Add(If(IsDBNull(row("umid_set")), Double.NaN, CDbl(row("umid_set"))))
            arrestoValues.Add(If(IsDBNull(row("arresto")), Double.NaN, CDbl(row("arresto"))))
            marciaValues.Add(If(IsDBNull(row("marcia")), Double.NaN, CDbl(row("marcia"))))
        Next

        ' 3. Configura dimensione linea usando il valore dello spinner
        Dim lineWidth As Single = Convert.ToSingle(spinLineWidth.Value)

        ' 4. Salva assi originali per reset zoom
        If timestamps.Count > 0 Then
            ' The X axis is reset to the full row range on every redraw, so a drill-down or
            ' restore always opens fully zoomed out.
            initialXAxisMin = 0
            initialXAxisMax = timestamps.Count - 1
            customGraph.XAxisMin = 0
            customGraph.XAxisMax = timestamps.Count - 1
        Else
            initialXAxisMin = 0
            initialXAxisMax = 0
        End If

        ' 5. Aggiungi curve - usa i checkbox per le curve visibili (per coerenza con Vista Dati)
        If chkTempRil.Checked Then
            customGraph.AddCurve("Temp. Rilevata", dataPoints.ToArray(), tempRilValues.ToArray(), Color.Red, lineWidth, DashStyle.Solid)
        End If
        If chkUmidRil.Checked Then
            customGraph.AddCurve("Umidità Rilevata", dataPoints.ToArray(), umidRilValues.ToArray(), Color.DarkGoldenrod, lineWidth, DashStyle.Solid)
        End If
        If chkTempSet.Checked Then
            customGraph.AddCurve("Temp. Set", dataPoints.ToArray(), tempSetValues.ToArray(), Color.Blue, lineWidth, DashStyle.Solid)
        End If
        If chkUmidSet.Checked Then
            customGraph.AddCurve("Umidità Set", dataPoints.ToArray(), umidSetValues.ToArray(), Color.Cyan, lineWidth, DashStyle.Solid)
        End If
        If chkArresto.Checked Then
            ' Usa nero in modalità light, grigio chiaro in modalità dark
            Dim arrestoColor As Color = If(isDarkMode, Color.FromArgb(180, 180, 180), Color.Black)
            customGraph.AddCurve("Arresto", dataPoints.ToArray(), arrestoValues.ToArray(), arrestoColor, lineWidth, DashStyle.Solid)
        End If
        If chkMarcia.Checked Then
            customGraph.AddCurve("Marcia", dataPoints.ToArray(), marciaValues.ToArray(), Color.Magenta, lineWidth, DashStyle.Solid)
        End If

        ' 6. Imposta assi
        initialYAxisMin = -10
        initialYAxisMax = 110
        ' This must follow the XAxisMin/XAxisMax assignment above, since tick positions are
        ' computed from the current axis limits.
        UpdateXTicks(timestamps)

        ' 7. Aggiungi guide verticali (giorni e ore)
        customGraph.ShowDayGuides = chkGuideGiorni.Checked
        customGraph.ShowHourGuides = chkGuideOre.Checked
        customGraph.ShowFileGuides = chkGuideFile.Checked
        customGraph.ShowGapRegions = chkGapTemporali.Checked

        ' Crea guide per la timeline
        CreateTimeGuides(timestamps)

        ' Crea guide per i file
        CreateFileGuides(filenames)

        ' Rileva e crea aree evidenziate per i gap temporali
        DetectAndCreateGapRegions(timestamps)

        ' Titolo del grafico
        UpdateGraphTitle(timestamps)

        ' 8. Ridisegna
        customGraph.Invalidate()
    End Sub

    Private Sub SpinLineWidth_ValueChanged(sender As Object, e As EventArgs)
        ' Aggiorna la dimensione delle linee in tempo reale
        Dim newLineWidth As Single = Convert.ToSingle(spinLineWidth.Value)

        If customGraph IsNot Nothing Then
            ' Aggiorna tutte le curve visibili
            For Each curveName As String In customGraph.GetCurveNames()
                Dim curve = customGraph.GetCurve(curveName)
                If curve IsNot Nothing Then
                    curve.Width = newLineWidth
                End If
            Next

            ' Ridisegna il grafico
            customGraph.Invalidate()
        End If

        ' Salva le impostazioni se il valore supera quello predefinito
        If spinLineWidth.Value > 1.0D Then
            SaveSettings()
        End If
    End Sub

    Private Sub UpdateXTicks(timestamps As List(Of DateTime))
        If timestamps.Count = 0 OrElse isUpdatingXTicks Then Return

        ' Override completo delle tacche con etichette formattate
        ' NON chiamare customGraph.AddXTick() qui, solo SetCustomXTicks()

        isUpdatingXTicks = True
        Try
            ' Ottieni l'intervallo X visibile corrente
            Dim xAxisMin As Double = customGraph.XAxisMin
            Dim xAxisMax As Double = customGraph.XAxisMax

            ' Gestisci caso invalidazione
            If xAxisMin = 0 AndAlso xAxisMax = 0 OrElse xAxisMax <= xAxisMin Then
                xAxisMin = 0
                xAxisMax = timestamps.Count - 1

                customGraph.XAxisMin = xAxisMin
                customGraph.XAxisMax = xAxisMax
            End If

            ' Ottieni dimensione area grafico disponibile
            Dim chartWidth As Double = customGraph.Width - 100 ' Sottrai margini
            If chartWidth < 100 Then chartWidth = 500 ' Default se troppo piccolo

            Dim minPixelDistance As Double = 70 ' Minimo 70 pixel tra tacche

            ' Calcola numero massimo di tacche che entrano senza sovrapposizioni
            Dim maxTicksFit As Integer = CInt(Math.Floor(chartWidth / minPixelDistance))
            Dim desiredTicks As Integer = Math.Min(Convert.ToInt32(spinXTicks.Value), Math.Max(3, maxTicksFit))

            ' Calcola larghezza visibile e tick range
            Dim range As Double = xAxisMax - xAxisMin
            Dim maxTicks As Integer = CInt(Math.Ceiling(range))

            ' On a narrow zoom, e.g. range 2, maxTicks is 2 and desiredTicks becomes 3. The
            ' interval is then clamped to 1, so ticks never fall closer than one row apart.
            If desiredTicks > maxTicks Then
                desiredTicks = Math.Max(3, maxTicks)
            End If

            ' Example: range 1000 with 10 ticks gives interval 100.
            Dim interval As Double = Math.Max(1.0, range / desiredTicks)

            ' Crea liste per tacche XTicks pulite
            Dim xPositions As New List(Of Double)

            ' Genera posizioni delle tacche regolari
            Dim start As Double = Math.Ceiling(xAxisMin / interval) * interval
            If start < xAxisMin Then start = xAxisMin

            Dim xPos As Double = start
            While xPos <= xAxisMax
                ' CInt rounds to the nearest integer (half to even), so a fractional position
                ' snaps to the closest row; positions outside the rows are dropped.
                Dim xIndex As Integer = CInt(xPos)
                If xIndex >= 0 AndAlso xIndex < timestamps.Count Then
                    xPositions.Add(xIndex)
                End If
                xPos += interval
            End While

            ' Ordina per posizione
            xPositions.Sort()

            ' Converti in array
            Dim xTickPositionsArray() As Double = xPositions.ToArray()
            Dim xTickLabelsArray() As String = xPositions.Select(AddressOf FormatTickLabel).Where(Function(l) Not String.IsNullOrEmpty(l)).ToArray()

            ' Aggiorna le tacche custom sul grafico
            customGraph.SetCustomXTicks(xTickPositionsArray, xTickLabelsArray)

        Finally
            isUpdatingXTicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Etichetta della tacca alla riga xIndex della vista corrente: data e ora su due righe.
    ''' </summary>
    Private Function FormatTickLabel(xIndex As Double) As String
        Dim index As Integer = CInt(xIndex)
        If currentViewData Is Nothing OrElse index < 0 OrElse index >= currentViewData.Rows.Count Then Return ""
        Dim timestamp As DateTime = DateTime.Parse(currentViewData.Rows(index)("timestamp").ToString())
        Return timestamp.ToString("dd/MM/yyyy") & vbCrLf & timestamp.ToString("HH:mm:ss")
    End Function


    Private Sub UpdateGraphTitle(timestamps As List(Of DateTime))
        If customGraph Is Nothing Then Return

        If timestamps Is Nothing OrElse timestamps.Count = 0 Then
            customGraph.Title = ""
            Return
        End If

        ' Calcola le date minime e massime visibili nel grafico
        ' Usa XAxisMin e XAxisMax che rappresentano l'intervallo visibile corrente
        Dim xAxisMin As Double = customGraph.XAxisMin
        Dim xAxisMax As Double = customGraph.XAxisMax

        ' Assicurati che gli indici siano validi e all'interno del range dei timestamps
        Dim minIndex As Integer = Math.Max(0, CInt(Math.Floor(xAxisMin)))
        Dim maxIndex As Integer = Math.Min(timestamps.Count - 1, CInt(Math.Ceiling(xAxisMax)))

        ' Assicurati che gli indici siano validi
        If minIndex >= timestamps.Count Then minIndex = timestamps.Count - 1
        If maxIndex < 0 Then maxIndex = 0
        If minIndex > maxIndex Then minIndex = maxIndex

        Dim startDate As DateTime = timestamps(minIndex)
        Dim endDate As DateTime = timestamps(maxIndex)

        ' Crea il titolo con le date e la cabina selezionata
        Dim startDateStr As String = startDate.ToString("dd/MM/yyyy HH:mm:ss")
        Dim endDateStr As String = endDate.ToString("dd/MM/yyyy HH:mm:ss")

        Dim cabinaName As String = ""
        If comboCabinaSelector.SelectedItem IsNot Nothing Then
            cabinaName = comboCabinaSelector.SelectedItem.ToString()
        ElseIf Not String.IsNullOrEmpty(selectedCabina) Then
            cabinaName = selectedCabina
        End If

        Dim graphTitle As String = $"Vista Dati SCADA dal {startDateStr} al {endDateStr}"
        If Not String.IsNullOrEmpty(cabinaName) Then
            graphTitle += $" - Cabina: {cabinaName}"
        End If

        customGraph.Title = graphTitle
    End Sub

    ''' <summary>
    ''' Crea le guide temporali per giorni e ore basate sui timestamps
    ''' Deve essere chiamata DOPO aver aggiunto le curve al grafico
    ''' </summary>
    Private Sub CreateTimeGuides(timestamps As List(Of DateTime))
        If timestamps.Count = 0 OrElse customGraph Is Nothing Then Return

        ' Crea guide per i giorni (mezzanotte)
        If chkGuideGiorni.Checked Then
            Dim currentDate As Date = timestamps(0).Date
            Dim lastDate As Date = timestamps.Last().Date

            While currentDate <= lastDate
                ' Trova l'indice del timestamp corrispondente a mezzanotte di questo giorno
                Dim xPos As Double = FindXPositionForDate(timestamps, currentDate)
                If xPos >= 0 Then
                    customGraph.AddDayGuide(xPos)
                End If
                currentDate = currentDate.AddDays(1)
            End While
        End If

        ' Crea guide per le ore (inizio di ogni ora)
        If chkGuideOre.Checked Then
            ' Starts at the top of the first sample's hour and steps hourly up to the last
            ' timestamp. Each step scans the list from the start, so cost grows with hours times
            ' rows.
            Dim currentDateTime As DateTime = New DateTime(timestamps(0).Year, timestamps(0).Month, timestamps(0).Day, timestamps(0).Hour, 0, 0)
            Dim lastDateTime As DateTime = timestamps.Last()

            While currentDateTime <= lastDateTime
                ' Trova l'indice del timestamp più vicino a questa ora
                Dim xPos As Double = FindXPositionForDate(timestamps, currentDateTime)
                If xPos >= 0 Then
                    customGraph.AddHourGuide(xPos)
                End If
                currentDateTime = currentDateTime.AddHours(1)
            End While
        End If
    End Sub

    ''' <summary>
    ''' Trova la posizione X corrispondente a una data specifica (mezzanotte)
    ''' </summary>
    Private Function FindXPositionForDate(timestamps As List(Of DateTime), targetDate As Date) As Double
        ' Returns the first match in list order.
        For i As Integer = 0 To timestamps.Count - 1
            Dim ts As DateTime = timestamps(i)
            ' Cerca il primo timestamp che corrisponde alla data target a mezzanotte
            If targetDate.Hour = 0 AndAlso targetDate.Minute = 0 AndAlso targetDate.Second = 0 Then
                If ts.Date = targetDate.Date Then
                    Return i
                End If
            Else
                ' Per le ore, cerca il timestamp che inizia quell'ora specifica
                If ts.Date = targetDate.Date AndAlso ts.Hour = targetDate.Hour Then
                    Return i
                End If
            End If
        Next
        Return -1 ' Non trovato
    End Function

    ''' <summary>
    ''' Crea le guide per i file basate sui nomi dei file
    ''' Deve essere chiamata DOPO aver aggiunto le curve al grafico
    ''' </summary>
    Private Sub CreateFileGuides(filenames As List(Of String))
        If filenames.Count = 0 OrElse customGraph Is Nothing Then Return

        ' Crea guide per i file quando cambia il nome del file
        Dim previousFilename As String = ""
        For i As Integer = 0 To filenames.Count - 1
            Dim filename As String = If(String.IsNullOrEmpty(filenames(i)), "", filenames(i))

            ' Se il filename è cambiato rispetto al precedente, crea una guida
            If i > 0 AndAlso filename <> previousFilename AndAlso Not String.IsNullOrEmpty(filename) Then
                customGraph.AddFileGuide(i)
            End If

            previousFilename = filename
        Next
    End Sub

    ''' <summary>
    ''' Rileva e crea aree evidenziate per i gap temporali nei dati
    ''' </summary>
    Private Sub DetectAndCreateGapRegions(timestamps As List(Of DateTime))
        If timestamps.Count < 2 OrElse customGraph Is Nothing Then Return

        ' Ottieni la soglia dal controllo dell'utente (in minuti)
        Dim thresholdMinutes As Integer = CInt(spinGapThreshold.Value)
        Dim gapThreshold As TimeSpan = TimeSpan.FromMinutes(thresholdMinutes)

        ' Trova i gap tra timestamp consecutivi
        For i As Integer = 1 To timestamps.Count - 1
            Dim currentTime As DateTime = timestamps(i)
            Dim previousTime As DateTime = timestamps(i - 1)
            Dim timeDifference As TimeSpan = currentTime - previousTime

            ' Se la differenza supera la soglia, crea un'area evidenziata
            If timeDifference > gapThreshold Then
                ' In index space every gap spans one unit whatever its length; its real duration
                ' is passed separately.
                Dim gapStartX As Double = i - 1 ' Indice del punto precedente
                Dim gapEndX As Double = i       ' Indice del punto successivo

                customGraph.AddGapRegion(gapStartX, gapEndX, timeDifference)
            End If
        Next
    End Sub

    Private Sub CustomGraph_CrosshairMoved(sender As Object, e As CustomGraphControl.CrosshairEventArgs)
        ' Da chiamare quando il mouse è sopra il grafico

        If Me.InvokeRequired Then
            ' Re-enters itself on the UI thread when raised from another thread.
            Me.Invoke(New Action(Of Object, CustomGraphControl.CrosshairEventArgs)(AddressOf CustomGraph_CrosshairMoved), sender, e)
            Return
        End If

        ' Aggiorna i label con i valori correnti
        If e.X >= 0 Then
            ' Verifica che il controllo non sia Disposed
            If lblMouseTime IsNot Nothing Then
                UpdateValueLabels(e.X)
            End If
        Else
            ' Se X < 0, significa che il mouse è uscito dal grafico
            If lblMouseTime IsNot Nothing Then
                ' A negative X means the cursor left the graph, so the readouts are cleared.
                lblMouseTime.Text = "-"
                ClearLabels()
            End If
            If statusFileNameLabel IsNot Nothing Then
                statusFileNameLabel.Text = ""
            End If
        End If
    End Sub

    Private Sub CustomGraph_ViewChanged(sender As Object, e As EventArgs)
        ' Resetta zoom verticale mantenendo il filtro utente

        If customGraph IsNot Nothing Then
            ' Resetta zoom verticale mantenendo i valori originali impostati all'avvio
            customGraph.YAxisMin = initialYAxisMin
            customGraph.YAxisMax = initialYAxisMax
        End If

        ' Aggiorna le tacche X quando l'utente fa zoom o pan
        If currentViewData IsNot Nothing AndAlso currentViewData.Rows.Count > 0 Then
            ' Crea la lista dei timestamp dalla visualizzazione corrente
            Dim timestamps As New List(Of DateTime)()
            ' Timestamps are parsed again from every row on each view change.
            For Each row As DataRow In currentViewData.Rows
                timestamps.Add(DateTime.Parse(row("timestamp").ToString()))
            Next

            ' Aggiorna le tacche asse X
            UpdateXTicks(timestamps)

            ' Aggiorna il titolo del grafico con le nuove date visibili
            UpdateGraphTitle(timestamps)
        End If
    End Sub

    ''' <summary>
    ''' Gestisce il click destro sul grafico per visualizzare i dati di un file specifico
    ''' </summary>
    Private Sub CustomGraph_RightMouseClick(sender As Object, e As CustomGraphControl.RightMouseClickEventArgs)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Object, CustomGraphControl.RightMouseClickEventArgs)(AddressOf CustomGraph_RightMouseClick), sender, e)
            Return
        End If

        ' Verifica che ci siano dati visualizzati
        If currentViewData Is Nothing OrElse currentViewData.Rows.Count = 0 Then
            Return
        End If

        ' Trova il punto più vicino alla posizione del mouse
        Dim foundIndex As Integer = CInt(e.X)

        ' Verifica che foundIndex sia all'interno dei limiti dell'array
        If foundIndex < 0 Then foundIndex = 0
        ' e.X is in row-index units; after CInt rounding it is clamped, so a click beyond the data
        ' picks the first or last row.
        If foundIndex >= currentViewData.Rows.Count Then foundIndex = currentViewData.Rows.Count - 1

        If foundIndex >= 0 AndAlso foundIndex < currentViewData.Rows.Count Then
            Dim row As DataRow = currentViewData.Rows(foundIndex)
            Dim filename As String = If(IsDBNull(row("filename")), "", row("filename").ToString())

            ' Crea il menu contestuale
            Dim contextMenu As New ContextMenuStrip()

            If Not String.IsNullOrEmpty(filename) Then
                ' Aggiungi opzione per visualizzare i dati di questo file
                Dim viewFileMenuItem As New ToolStripMenuItem($"Visualizza File {filename}")
                ' The lambda captures this click's filename and index.
                AddHandler viewFileMenuItem.Click, Sub(s, args) ShowFileRecords(filename, foundIndex)
                contextMenu.Items.Add(viewFileMenuItem)
            End If

            ' Aggiungi opzioni generali se si sta visualizzando un sottoinsieme
            If originalViewData IsNot Nothing Then
                ' Offered only while a drill-down is active.
                Dim restoreMenuItem As New ToolStripMenuItem("Torna alla Vista Completa")
                AddHandler restoreMenuItem.Click, Sub(s, args) RestoreFullView()
                contextMenu.Items.Add(restoreMenuItem)
            End If

            ' Mostra il menu solo se ci sono opzioni
            If contextMenu.Items.Count > 0 Then
                ' Mostra il menu nella posizione del mouse
                contextMenu.Show(customGraph, e.ScreenX, e.ScreenY)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mostra solo i record di un file specifico nella tabella dati
    ''' </summary>
    Private Sub ShowFileRecords(filename As String, startIndex As Integer)
        If currentViewData Is Nothing OrElse currentViewData.Rows.Count = 0 Then
            Return
        End If

        ' Salva i dati originali se non sono già stati salvati
        If originalViewData Is Nothing Then
            ' The snapshot is taken only on the first drill-down; later ones filter from it, so
            ' moving from one file to another still searches the full data.
            originalViewData = currentViewData.Copy()
        End If

        ' Trova tutti i record che appartengono al file specificato
        Dim fileRecords As New List(Of DataRow)

        For i As Integer = 0 To originalViewData.Rows.Count - 1
            Dim row As DataRow = originalViewData.Rows(i)
            Dim rowFilename As String = If(IsDBNull(row("filename")), "", row("filename").ToString())

            ' Filenames compare exactly, and DBNull counts as an empty name.
            If rowFilename = filename Then
                fileRecords.Add(row)
            End If
        Next

        If fileRecords.Count = 0 Then
            MessageBox.Show(LanguageManager.GetString("Msg.NoRecordFound", filename),
                          LanguageManager.GetString("Msg.Information"),
                          MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Crea un nuovo DataTable con solo i record del file
        Dim filteredTable As DataTable = originalViewData.Clone()

        For Each fileRow In fileRecords
            ' ImportRow copies each row, so the filtered table shares no rows with
            ' originalViewData.
            filteredTable.ImportRow(fileRow)
        Next

        ' Aggiorna currentViewData con i dati filtrati
        currentViewData = filteredTable

        ' Aggiorna il grafico (senza ricreare originalViewData)
        UpdatePlot()

        ' Mostra informazioni
        UpdateStatus($"Visualizzati {fileRecords.Count} record del file: {filename}")

    End Sub


    ''' <summary>
    ''' Ripristina la vista completa dei dati
    ''' </summary>
    Private Sub RestoreFullView()
        ' A copy is restored and the snapshot cleared, so originalViewData is Nothing again and
        ' the restore menu item is no longer offered.
        If originalViewData Is Nothing Then
            ' Nessun dato salvato da ripristinare
            Return
        End If

        ' Ripristina i dati originali
        currentViewData = originalViewData.Copy()

        ' Pulisce la variabile salvata
        originalViewData = Nothing

        ' Aggiorna il grafico
        UpdatePlot()

        UpdateStatus("Vista completa ripristinata")
    End Sub

#End Region


End Class

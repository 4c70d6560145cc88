' Builds the file-filter dropdown from the query result, filters the graph by the chosen file,
' shows hovered values in the side labels, and exports or prints the graph. PopulateFileSelector
' lists the distinct file names found in originalViewData (or currentViewData). Picking one entry
' copies the matching rows into a new currentViewData and calls UpdatePlot. The first filter saves
' the full table into originalViewData, so every later filter starts from all rows. Both export
' paths go through ExecuteWithGraphExportImage, which draws the graph to a bitmap in light mode
' and then puts the previous graph state back.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Drawing.Drawing2D
Imports ScadaViewer.Classes
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Partial Public Class MainForm

    ' ==============================================
    ' ===== METODI FILE SELECTOR DROPDOWN =====
    ' ==============================================

    ''' <summary>
    ''' Popola il selettore di file con i nomi file univoci dal risultato della query
    ''' </summary>
    Private Sub PopulateFileSelector()
        ' Returns silently when the combo has not been created yet, so this can be called before
        ' the form is fully built.
        If comboFileSelector Is Nothing Then Return

        ' originalViewData is preferred so the list keeps every file name even while
        ' currentViewData holds only one file's rows.
        Dim sourceData As DataTable = If(originalViewData IsNot Nothing, originalViewData, currentViewData)

        ' Empty data gives a single disabled "all files" entry. Unlike the filled path below, the
        ' SelectedIndexChanged handler stays attached while the index is set here.
        If sourceData Is Nothing OrElse sourceData.Rows.Count = 0 Then
            comboFileSelector.Items.Clear()
            comboFileSelector.Items.Add(LanguageManager.GetString("MainForm.FileSelectorAllFiles"))
            comboFileSelector.SelectedIndex = 0
            comboFileSelector.Enabled = False
            groupBoxFileSelector.Visible = True
            UpdateComboFileSelectorToolTip()
            Return
        End If

        ' Names are trimmed, blanks and DBNull are skipped, and case is ignored; when two
        ' spellings occur, the first one met is kept. For example, rows " a.csv", "A.CSV", "b.csv"
        ' and "" give two entries.
        Dim uniqueFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In sourceData.Rows
            Dim filename As String = If(IsDBNull(row("filename")), "", row("filename").ToString().Trim())
            If Not String.IsNullOrEmpty(filename) Then
                uniqueFiles.Add(filename)
            End If
        Next

        ' The handler is detached so that clearing the items and selecting index 0 during the
        ' rebuild cannot trigger a filter or RestoreFullView; it is re-attached once the list is
        ' complete.
        RemoveHandler comboFileSelector.SelectedIndexChanged, AddressOf ComboFileSelector_SelectedIndexChanged
        comboFileSelector.Items.Clear()
        comboFileSelector.Items.Add(LanguageManager.GetString("MainForm.FileSelectorAllFiles"))
        ' Sorted with the default string comparer, after the "all files" entry, which always stays
        ' at index 0.
        For Each filename As String In From f In uniqueFiles Order By f
            comboFileSelector.Items.Add(filename)
        Next
        ' Index 0 is always the localized "all files" text, which
        ' ComboFileSelector_SelectedIndexChanged compares against to restore the full view.
        comboFileSelector.SelectedIndex = 0
        AddHandler comboFileSelector.SelectedIndexChanged, AddressOf ComboFileSelector_SelectedIndexChanged

        ' Abilita il selettore solo se ci sono 2 o più file distinti
        comboFileSelector.Enabled = (uniqueFiles.Count >= 2)
        ' The group box is shown in both branches. With one distinct file, filtering would give
        ' back the same rows, so the list stays visible but disabled.
        groupBoxFileSelector.Visible = True
        ' The width is measured only after the items are added, because it depends on the longest
        ' entry.
        UpdateComboFileSelectorDropDownWidth()
        UpdateComboFileSelectorToolTip()
    End Sub

    ''' <summary>
    ''' The tooltip carries the full selected text, since a long file name may not fit in the closed
    ''' combo.
    ''' </summary>
    Private Sub UpdateComboFileSelectorToolTip()
        If comboFileSelector Is Nothing OrElse toolTip Is Nothing Then
            Return
        End If

        ' An empty tooltip string removes the tooltip when nothing is selected.
        If comboFileSelector.SelectedIndex < 0 OrElse comboFileSelector.SelectedItem Is Nothing Then
            toolTip.SetToolTip(comboFileSelector, "")
        Else
            toolTip.SetToolTip(comboFileSelector, comboFileSelector.SelectedItem.ToString())
        End If
    End Sub

    Private Sub UpdateComboFileSelectorDropDownWidth()
        If comboFileSelector Is Nothing OrElse comboFileSelector.Items.Count = 0 Then
            Return
        End If

        ' Starts from the control's own width, so the dropdown is never narrower than the combo.
        Dim maxWidth As Integer = comboFileSelector.Width
        Using g As Graphics = comboFileSelector.CreateGraphics()
            For Each item As Object In comboFileSelector.Items
                Dim text As String = If(item Is Nothing, "", item.ToString())
                If text.Length > 0 Then
                    ' Each entry's measured text width gets room for a vertical scrollbar plus 16
                    ' px of padding. For example, a 300 px name with a 17 px scrollbar asks for
                    ' 333 px.
                    Dim textWidth As Integer = CInt(Math.Ceiling(g.MeasureString(text, comboFileSelector.Font, Integer.MaxValue, StringFormat.GenericTypographic).Width))
                    maxWidth = Math.Max(maxWidth, textWidth + SystemInformation.VerticalScrollBarWidth + 16)
                End If
            Next
        End Using

        ' The width is capped at 900 px; longer names are cut in the list, and the hover tooltip
        ' driven by the timer below shows them in full.
        comboFileSelector.DropDownWidth = Math.Min(maxWidth, 900)
    End Sub

    Private Sub ComboFileSelector_MouseEnter(sender As Object, e As EventArgs)
        UpdateComboFileSelectorToolTip()
    End Sub

    Private Sub ComboFileSelector_DropDown(sender As Object, e As EventArgs)
        ' The timer is created on first use and reused afterwards; it polls the cursor every 80 ms
        ' while the list is open.
        If fileSelectorDropDownTipTimer Is Nothing Then
            fileSelectorDropDownTipTimer = New System.Windows.Forms.Timer()
            fileSelectorDropDownTipTimer.Interval = 80
            AddHandler fileSelectorDropDownTipTimer.Tick, AddressOf FileSelectorDropDownTipTimer_Tick
        End If

        fileSelectorDropDownTipTimer.Start()
    End Sub

    Private Sub ComboFileSelector_DropDownClosed(sender As Object, e As EventArgs)
        ' Stops polling and hides any item tooltip, then puts back the tooltip for the selected
        ' entry.
        If fileSelectorDropDownTipTimer IsNot Nothing Then
            fileSelectorDropDownTipTimer.Stop()
        End If

        toolTip.Hide(comboFileSelector)
        UpdateComboFileSelectorToolTip()
    End Sub

    Private Sub FileSelectorDropDownTipTimer_Tick(sender As Object, e As EventArgs)
        ' The timer stops itself once the list is no longer dropped down, so polling never
        ' outlives an open list.
        If comboFileSelector Is Nothing OrElse Not comboFileSelector.DroppedDown Then
            If fileSelectorDropDownTipTimer IsNot Nothing Then
                fileSelectorDropDownTipTimer.Stop()
            End If
            Return
        End If

        Dim screenPoint As Point = Cursor.Position
        ' The hit test treats the list as opening directly below the combo, with every item
        ' stacked at ItemHeight in order and no scroll offset.
        Dim comboRect As Rectangle = comboFileSelector.RectangleToScreen(New Rectangle(0, 0, comboFileSelector.Width, comboFileSelector.Height))
        Dim itemHeight As Integer = comboFileSelector.ItemHeight
        Dim dropdownTop As Integer = comboRect.Bottom
        Dim dropdownBottom As Integer = dropdownTop + (comboFileSelector.Items.Count * itemHeight)
        Dim dropdownRight As Integer = comboRect.Left + comboFileSelector.DropDownWidth

        If screenPoint.Y >= dropdownTop AndAlso screenPoint.Y < dropdownBottom AndAlso screenPoint.X >= comboRect.Left AndAlso screenPoint.X <= dropdownRight Then
            ' Example: combo bottom at screen Y 500, ItemHeight 15 and cursor at Y 537 give index
            ' (37 \ 15) = 2, the third entry.
            Dim itemIndex As Integer = (screenPoint.Y - dropdownTop) \ itemHeight
            If itemIndex >= 0 AndAlso itemIndex < comboFileSelector.Items.Count Then
                Dim itemText As String = comboFileSelector.Items(itemIndex).ToString()
                ' The tooltip is anchored at the vertical centre of the hovered item, converted to
                ' combo client coordinates. It is shown for 20 s and shown again on every tick
                ' while the cursor stays there.
                Dim localPoint As Point = comboFileSelector.PointToClient(New Point(screenPoint.X, dropdownTop + (itemIndex * itemHeight) + (itemHeight \ 2)))
                toolTip.Show(itemText, comboFileSelector, localPoint, 20000)
                Return
            End If
        End If

        ' A cursor outside the computed list area hides the item tooltip.
        toolTip.Hide(comboFileSelector)
    End Sub

    ''' <summary>
    ''' Applica il filtro al grafico in base al file selezionato nel dropdown
    ''' </summary>
    Private Sub ComboFileSelector_SelectedIndexChanged(sender As Object, e As EventArgs)
        If comboFileSelector.SelectedIndex < 0 Then Return
        UpdateComboFileSelectorToolTip()

        ' Proteggi contro riferimenti null
        If currentViewData Is Nothing OrElse currentViewData.Rows.Count = 0 Then Return

        Dim selectedFile As String = comboFileSelector.SelectedItem?.ToString()
        If String.IsNullOrEmpty(selectedFile) Then Return

        Dim allFilesText As String = LanguageManager.GetString("MainForm.FileSelectorAllFiles")
        ' The "all files" entry is recognised by its localized text rather than its index.
        If selectedFile = allFilesText Then
            ' Selezionato "Tutti i file": mostra l'intero dataset dalla query
            RestoreFullView()
            Return
        End If

        ' Sorgente dati: preferisci originalViewData se disponibile
        Dim sourceData As DataTable = If(originalViewData, currentViewData)
        If sourceData Is Nothing Then Return

        ' Conserva dataset completo prima di filtrare
        If originalViewData Is Nothing Then
            ' Only the first filter takes this snapshot. Copy gives a separate table, so replacing
            ' currentViewData below keeps the full rows. Switching from file A to file B therefore
            ' filters the full set, not A's subset.
            originalViewData = currentViewData.Copy()
        End If

        ' Filtra per filename
        Dim filteredRows As New List(Of DataRow)()
        For i As Integer = 0 To originalViewData.Rows.Count - 1
            Dim row As DataRow = originalViewData.Rows(i)
            Dim filenameValue As String = If(IsDBNull(row("filename")), "", row("filename").ToString())
            ' Compared as the list shows the names: trimmed and ignoring case.
            If String.Equals(filenameValue.Trim(), selectedFile, StringComparison.OrdinalIgnoreCase) Then
                filteredRows.Add(row)
            End If
        Next

        ' When no row matches, a message is shown and currentViewData and the plot stay as they
        ' were, though the combo keeps the new selection.
        If filteredRows.Count = 0 Then
            MessageBox.Show(LanguageManager.GetString("Msg.NoRecordFound", selectedFile), LanguageManager.GetString("Msg.Information"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Clona la struttura e importa solo le righe corrispondenti
        Dim newDataTable As DataTable = originalViewData.Clone()
        For Each row As DataRow In filteredRows
            newDataTable.ImportRow(row)
        Next

        ' Aggiorna currentViewData e il grafico
        currentViewData = newDataTable
        ' UpdatePlot redraws from the replaced currentViewData.
        UpdatePlot()
        UpdateStatus($"Visualizzati {filteredRows.Count} record del file: {selectedFile}")
    End Sub

    Private Sub UpdateValueLabels(x As Double)
        ' The graph X value is used as a row index. Any exception, such as a missing column or a
        ' non-numeric value, is swallowed by the empty Catch, leaving the labels as far as they
        ' were updated.
        Try
            If currentViewData Is Nothing OrElse currentViewData.Rows.Count = 0 Then
                If lblMouseTime IsNot Nothing Then
                    lblMouseTime.Text = "-"
                    ClearLabels()
                End If
                If statusFileNameLabel IsNot Nothing Then
                    statusFileNameLabel.Text = ""
                End If
                Return
            End If

            ' CInt rounds to nearest, ties to even, and the result is then clamped into the row
            ' range. For example, 12.6 with 10 rows gives 13, then 9; 2.5 gives 2.
            Dim index As Integer = CInt(x)
            If index < 0 Then index = 0
            If index >= currentViewData.Rows.Count Then index = currentViewData.Rows.Count - 1

            If index < 0 OrElse index >= currentViewData.Rows.Count Then
                If lblMouseTime IsNot Nothing Then
                    lblMouseTime.Text = "-"
                    ClearLabels()
                End If
                If statusFileNameLabel IsNot Nothing Then
                    statusFileNameLabel.Text = ""
                End If
                Return
            End If

            Dim row As DataRow = currentViewData.Rows(index)

            ' Aggiorna il label del tempo con protezione
            Dim timestampStr As String = row("timestamp").ToString()
            Dim parsedTimestamp As DateTime = DateTime.MinValue

            ' The timestamp text is parsed with the current culture; text it cannot read shows
            ' "-".
            If DateTime.TryParse(timestampStr, parsedTimestamp) Then
                If lblMouseTime IsNot Nothing Then
                    lblMouseTime.Text = parsedTimestamp.ToString("dd/MM/yyyy HH:mm:ss")
                End If
            Else
                If lblMouseTime IsNot Nothing Then
                    lblMouseTime.Text = "-"
                End If
            End If

            ' Aggiorna la StatusBar con il file corrente (usando filename dalla query)
            If statusFileNameLabel IsNot Nothing Then
                ' Path.GetFileName keeps only the name, so a stored path shows without its
                ' folders.
                Dim currentFilename As String = If(IsDBNull(row("filename")) OrElse String.IsNullOrEmpty(row("filename").ToString()), "", Path.GetFileName(row("filename").ToString()))
                If Not String.IsNullOrEmpty(currentFilename) Then
                    statusFileNameLabel.Text = $"File: {currentFilename}"
                Else
                    statusFileNameLabel.Text = ""
                End If
            End If

            ' Aggiorna i valori delle etichette con controlli
            If lblTempRilValue IsNot Nothing Then
                ' Each value is shown with one decimal, e.g. 21.46 becomes "21.5"; DBNull shows
                ' "-". Refresh repaints at once, because this runs while the mouse moves.
                lblTempRilValue.Text = If(IsDBNull(row("temp_ril")), "-", Format(CDbl(row("temp_ril")), "0.0"))
                lblTempRilValue.Refresh()
            End If

            If lblUmidRilValue IsNot Nothing Then
                lblUmidRilValue.Text = If(IsDBNull(row("umid_ril")), "-", Format(CDbl(row("umid_ril")), "0.0"))
                lblUmidRilValue.Refresh()
            End If

            If lblTempSetValue IsNot Nothing Then
                lblTempSetValue.Text = If(IsDBNull(row("temp_set")), "-", Format(CDbl(row("temp_set")), "0.0"))
                lblTempSetValue.Refresh()
            End If

            If lblUmidSetValue IsNot Nothing Then
                lblUmidSetValue.Text = If(IsDBNull(row("umid_set")), "-", Format(CDbl(row("umid_set")), "0.0"))
                lblUmidSetValue.Refresh()
            End If

            ' Aggiorna i nuovi campi arresto e marcia
            If lblArrestoValue IsNot Nothing Then
                lblArrestoValue.Text = If(IsDBNull(row("arresto")), "-", Format(CDbl(row("arresto")), "0.0"))
                lblArrestoValue.Refresh()
            End If

            If lblMarciaValue IsNot Nothing Then
                lblMarciaValue.Text = If(IsDBNull(row("marcia")), "-", Format(CDbl(row("marcia")), "0.0"))
                lblMarciaValue.Refresh()
            End If

            If lblMouseTime IsNot Nothing Then
                lblMouseTime.Refresh()
            End If

        Catch ex As Exception
        End Try
    End Sub


    Private Sub ClearLabels()
        ' Resets every value label to the same "-" placeholder used above for missing values.
        lblMouseTime.Text = "-"
        lblTempRilValue.Text = "-"
        lblUmidRilValue.Text = "-"
        lblTempSetValue.Text = "-"
        lblUmidSetValue.Text = "-"
        lblArrestoValue.Text = "-"
        lblMarciaValue.Text = "-"
    End Sub

    ' Gestione eventi checkbox serie
    Private Sub ChkTempRil_CheckedChanged(sender As Object, e As EventArgs)
        ' Series and day/hour guide toggles rebuild the whole plot through UpdatePlot.
        UpdatePlot()
    End Sub

    Private Sub ChkUmidRil_CheckedChanged(sender As Object, e As EventArgs)
        UpdatePlot()
    End Sub

    Private Sub ChkTempSet_CheckedChanged(sender As Object, e As EventArgs)
        UpdatePlot()
    End Sub

    Private Sub ChkUmidSet_CheckedChanged(sender As Object, e As EventArgs)
        UpdatePlot()
    End Sub

    Private Sub ChkArresto_CheckedChanged(sender As Object, e As EventArgs)
        UpdatePlot()
    End Sub

    Private Sub ChkMarcia_CheckedChanged(sender As Object, e As EventArgs)
        UpdatePlot()
    End Sub

    Private Sub ChkGuideGiorni_CheckedChanged(sender As Object, e As EventArgs)
        UpdatePlot()
    End Sub

    Private Sub ChkGuideOre_CheckedChanged(sender As Object, e As EventArgs)
        UpdatePlot()
    End Sub

    Private Sub ChkGapTemporali_CheckedChanged(sender As Object, e As EventArgs)
        ' The gap and file-guide toggles only set a graph property and repaint, without rebuilding
        ' data. The gap threshold, in contrast, goes through UpdatePlot.
        If customGraph IsNot Nothing Then
            customGraph.ShowGapRegions = chkGapTemporali.Checked
            customGraph.Invalidate()
        End If
    End Sub

    Private Sub SpinGapThreshold_ValueChanged(sender As Object, e As EventArgs)
        UpdatePlot()
    End Sub

    Private Sub ChkGuideFile_CheckedChanged(sender As Object, e As EventArgs)
        If customGraph IsNot Nothing Then
            customGraph.ShowFileGuides = chkGuideFile.Checked
            customGraph.Invalidate()
        End If
    End Sub

    ' Gestione pulsante reset vista
    Private Sub BtnResetView_Click(sender As Object, e As EventArgs)
        If customGraph IsNot Nothing Then
            ' Puts back the axis limits stored in the initial* fields, then rebuilds ticks and
            ' title from every row of currentViewData. Here DateTime.Parse throws on a timestamp
            ' it cannot read, unlike the TryParse used for the hover label.
            customGraph.XAxisMin = initialXAxisMin
            customGraph.XAxisMax = initialXAxisMax
            customGraph.YAxisMin = initialYAxisMin
            customGraph.YAxisMax = initialYAxisMax

            If currentViewData IsNot Nothing AndAlso currentViewData.Rows.Count > 0 Then
                Dim timestampList As New List(Of DateTime)()
                For Each row As DataRow In currentViewData.Rows
                    timestampList.Add(DateTime.Parse(row("timestamp").ToString()))
                Next
                UpdateXTicks(timestampList)
                UpdateGraphTitle(timestampList)
            End If

            customGraph.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' The name uses the first and last rows' timestamp text by row order, plus the selected cabina
    ''' ("N/A" when empty). Each part is passed through SanitizeFileName so separators such as ":"
    ''' and "/" become "-".
    ''' </summary>
    Private Function GeneratePdfFileName() As String
        ' Genera un nome file PDF basato sulla selezione della query
        Dim baseFileName As String = "GraficoSCADA"

        If currentViewData IsNot Nothing AndAlso currentViewData.Rows.Count > 0 Then
            Try
                Dim firstTimestamp As String = currentViewData.Rows(0)("timestamp").ToString()
                Dim lastTimestamp As String = currentViewData.Rows(currentViewData.Rows.Count - 1)("timestamp").ToString()
                Dim cabina As String = If(String.IsNullOrEmpty(selectedCabina), "N/A", selectedCabina)

                Dim cleanFirstTimestamp As String = SanitizeFileName(firstTimestamp)
                Dim cleanLastTimestamp As String = SanitizeFileName(lastTimestamp)
                Dim cleanCabina As String = SanitizeFileName(cabina)

                baseFileName = $"GraficoSCADA {cleanFirstTimestamp} {cleanLastTimestamp} {cleanCabina}"
            Catch
                ' Any failure while building the name falls back to the plain base name.
                baseFileName = "GraficoSCADA"
            End Try
        End If

        Return baseFileName & ".pdf"
    End Function

    ''' <summary>
    ''' Explicit ":", "/" and "\" come first, then every other invalid file-name character except
    ''' space. Example: "a::b/" becomes "a--b-", then "a-b-", then "a-b".
    ''' </summary>
    Private Function SanitizeFileName(fileName As String) As String
        Dim invalidChars As Char() = Path.GetInvalidFileNameChars()
        Dim sanitized As String = fileName

        sanitized = sanitized.Replace(":", "-")
        sanitized = sanitized.Replace("/", "-")
        sanitized = sanitized.Replace("\", "-")

        For Each invalidChar As Char In invalidChars
            If invalidChar <> " "c Then
                sanitized = sanitized.Replace(invalidChar, "-"c)
            End If
        Next

        ' This repeats because one pass over "---" leaves "--"; runs of any length end as a single
        ' "-".
        While sanitized.Contains("--")
            sanitized = sanitized.Replace("--", "-")
        End While

        ' Leading and trailing dashes are trimmed; an input made only of invalid characters
        ' returns an empty string.
        sanitized = sanitized.Trim("-"c)
        Return sanitized
    End Function

    Private Function GetPrintOutputMode() As String
        ' The config is loaded again on every call. An empty mode means "PDF", and only "Printer"
        ' (ignoring case) prints; any other value exports a PDF.
        Dim config As ScadaViewerConfig = configManager.LoadConfig()
        Return If(String.IsNullOrEmpty(config.PrintOutputMode), "PDF", config.PrintOutputMode)
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs)
        If Not CanExportOrPrintGraph() Then
            Return
        End If

        ' The printer path skips the file dialog and prints at once; both paths report success or
        ' the exception message in a message box.
        If String.Equals(GetPrintOutputMode(), "Printer", StringComparison.OrdinalIgnoreCase) Then
            Try
                PrintGraphToDefaultPrinter()
                MessageBox.Show(LanguageManager.GetString("Msg.PrintSuccess"), LanguageManager.GetString("Msg.PrintTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(LanguageManager.GetString("Msg.PrintError", ex.Message), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            Return
        End If

        Using saveDialog As New SaveFileDialog()
            saveDialog.Filter = "PDF files (*.pdf)|*.pdf"
            saveDialog.FileName = GeneratePdfFileName()

            ' Cancelling the dialog returns without exporting.
            If saveDialog.ShowDialog() <> DialogResult.OK Then
                Return
            End If

            Try
                ExportGraphToPdf(saveDialog.FileName)
                MessageBox.Show(LanguageManager.GetString("Msg.PdfExportSuccess"), LanguageManager.GetString("Msg.PdfExportTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(LanguageManager.GetString("Msg.PdfExportError", ex.Message), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Function CanExportOrPrintGraph() As Boolean
        ' A missing graph, missing data or zero rows all show the same "no data" message and stop
        ' both print and export.
        If customGraph Is Nothing OrElse currentViewData Is Nothing OrElse currentViewData.Rows.Count = 0 Then
            MessageBox.Show(LanguageManager.GetString("Msg.PrintNoData"), LanguageManager.GetString("Msg.Information"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        Return True
    End Function

    Private Function GenerateGraphTitle() As String
        If currentViewData Is Nothing OrElse currentViewData.Rows.Count = 0 Then
            Return "Grafico Dati SCADA"
        End If

        Dim timestamps As New List(Of DateTime)()
        For Each row As DataRow In currentViewData.Rows
            timestamps.Add(DateTime.Parse(row("timestamp").ToString()))
        Next

        ' The title covers only the visible X range, whose axis values are row indices. For
        ' example, 100 rows with XAxisMin 10.3 and XAxisMax 49.2 give rows 10 to 50; the clamps
        ' keep both indices inside the list.
        Dim startIndex As Integer = 0
        Dim endIndex As Integer = timestamps.Count - 1
        If customGraph IsNot Nothing Then
            startIndex = Math.Max(0, CInt(Math.Floor(customGraph.XAxisMin)))
            endIndex = Math.Min(timestamps.Count - 1, CInt(Math.Ceiling(customGraph.XAxisMax)))
            If startIndex >= timestamps.Count Then startIndex = timestamps.Count - 1
            If endIndex < 0 Then endIndex = 0
            If startIndex > endIndex Then startIndex = endIndex
        End If

        Dim firstTimestamp As String = timestamps(startIndex).ToString("dd/MM/yyyy HH:mm:ss")
        Dim lastTimestamp As String = timestamps(endIndex).ToString("dd/MM/yyyy HH:mm:ss")
        Dim cabina As String = If(String.IsNullOrEmpty(selectedCabina), "N/A", selectedCabina)

        Return $"Grafico Dati SCADA: {cabina} - Dal {firstTimestamp} al {lastTimestamp}"
    End Function

    Private Sub ExecuteWithGraphExportImage(exportAction As Action(Of Bitmap, String))
        If customGraph Is Nothing Then
            Throw New InvalidOperationException("Grafico non disponibile")
        End If

        ' The theme and axis limits are saved so that the Finally block can put them back whether
        ' or not the export action throws.
        Dim previousDarkMode As Boolean = customGraph.DarkMode
        Dim previousXAxisMin As Double = customGraph.XAxisMin
        Dim previousXAxisMax As Double = customGraph.XAxisMax
        Dim previousYAxisMin As Double = customGraph.YAxisMin
        Dim previousYAxisMax As Double = customGraph.YAxisMax
        Dim graphBitmap As Bitmap = Nothing

        Try
            ' Light mode is forced so exported output always uses the light theme. The axis limits
            ' are set back to their current values, so the snapshot shows the current zoom.
            customGraph.DarkMode = False
            customGraph.XAxisMin = previousXAxisMin
            customGraph.XAxisMax = previousXAxisMax
            customGraph.YAxisMin = previousYAxisMin
            customGraph.YAxisMax = previousYAxisMax
            customGraph.Invalidate()

            ' Five DoEvents passes let the invalidated control repaint in light mode before it is
            ' drawn to the bitmap.
            For i As Integer = 0 To 4
                Application.DoEvents()
            Next

            ' The bitmap has the control's on-screen size, so a larger window gives a larger
            ' image.
            graphBitmap = New Bitmap(customGraph.Width, customGraph.Height)
            customGraph.DrawToBitmap(graphBitmap, New Rectangle(0, 0, graphBitmap.Width, graphBitmap.Height))

            ' The action must finish with the bitmap before returning, because the Finally block
            ' disposes it.
            exportAction(graphBitmap, GenerateGraphTitle())
        Finally
            customGraph.DarkMode = previousDarkMode
            customGraph.XAxisMin = previousXAxisMin
            customGraph.XAxisMax = previousXAxisMax
            customGraph.YAxisMin = previousYAxisMin
            customGraph.YAxisMax = previousYAxisMax
            customGraph.Invalidate()

            If graphBitmap IsNot Nothing Then
                graphBitmap.Dispose()
            End If
        End Try
    End Sub

    Private Sub ExportGraphToPdf(filePath As String)
        ' The font resolver is global to the process and is only set when none is present, so
        ' later exports reuse it.
        If GlobalFontSettings.FontResolver Is Nothing Then
            GlobalFontSettings.FontResolver = New Classes.PdfFontResolver()
        End If

        ExecuteWithGraphExportImage(Sub(graphBitmap, titleText)
                                        Using document As New PdfDocument()
                                            document.Info.Title = titleText
                                            document.Info.Author = "SCADA Data Viewer"
                                            document.Info.Subject = "Esportazione grafico dati SCADA"

                                            Dim page As PdfPage = document.AddPage()
                                            page.Orientation = PageOrientation.Landscape
                                            ' A4 landscape is about 841.9 × 595.3 pt. The image
                                            ' below is placed at (40, 70) and sized about 761.9 ×
                                            ' 455.3 pt, stretched to the box without keeping the
                                            ' bitmap's aspect ratio.
                                            page.Width = XUnit.FromMillimeter(297)
                                            page.Height = XUnit.FromMillimeter(210)

                                            Using gfx As XGraphics = XGraphics.FromPdfPage(page)
                                                Dim titleFont As New XFont("Arial", 14, XFontStyleEx.Bold)
                                                gfx.DrawString(titleText, titleFont, XBrushes.Black, New XRect(40, 20, page.Width.Point - 80, 40), XStringFormats.TopLeft)

                                                Using graphStream As New MemoryStream()
                                                    ' The PNG goes through a memory stream for
                                                    ' XImage.FromStream; the position is reset to 0 so
                                                    ' reading starts at the beginning.
                                                    graphBitmap.Save(graphStream, System.Drawing.Imaging.ImageFormat.Png)
                                                    graphStream.Position = 0

                                                    Using pdfImage As XImage = XImage.FromStream(graphStream)
                                                        gfx.DrawImage(pdfImage, 40, 70, page.Width.Point - 80, page.Height.Point - 140)
                                                    End Using
                                                End Using
                                            End Using

                                            ' Save runs inside the Using so the file is written
                                            ' before disposal; any exception reaches the catch in
                                            ' BtnPrint_Click.
                                            document.Save(filePath)
                                        End Using
                                    End Sub)
    End Sub

    Private Sub SpinXTicks_ValueChanged(sender As Object, e As EventArgs)
        UpdatePlot()
    End Sub


    Private Sub PrintGraphToDefaultPrinter()
        ExecuteWithGraphExportImage(Sub(graphBitmap, titleText)
                                        ' Print uses the default printer in landscape. The handler
                                        ' never sets HasMorePages, so one page is printed.
                                        Using printDocument As New System.Drawing.Printing.PrintDocument()
                                            printDocument.DocumentName = titleText
                                            printDocument.DefaultPageSettings.Landscape = True

                                            Dim printPageHandler As System.Drawing.Printing.PrintPageEventHandler =
                                                Sub(sender As Object, printArgs As System.Drawing.Printing.PrintPageEventArgs)
                                                    ' The title is drawn at page position (20, 20). The
                                                    ' image starts at (20, 90) and is sized from the
                                                    ' margin bounds, stretched to that box.
                                                    Dim marginBounds As Rectangle = printArgs.MarginBounds
                                                    Using titleFont As New Font("Arial", 14, FontStyle.Bold)
                                                        printArgs.Graphics.DrawString(titleText, titleFont, Brushes.Black, 20, 20)
                                                    End Using

                                                    printArgs.Graphics.DrawImage(graphBitmap, 20, 90, marginBounds.Width - 40, marginBounds.Height - 110)
                                                End Sub
                                            AddHandler printDocument.PrintPage, printPageHandler

                                            Try
                                                printDocument.Print()
                                            Finally
                                                ' The handler is removed in Finally so the closure
                                                ' holding the bitmap is released whether or not
                                                ' printing fails.
                                                RemoveHandler printDocument.PrintPage, printPageHandler
                                            End Try
                                        End Using
                                    End Sub)
    End Sub

    ''' <summary>
    ''' Aggiorna il disegno dei pannelli della guida visiva
    ''' </summary>
    Private Sub SetupGuidePanels()
        ' The legend panels paint themselves through these handlers; UpdateGuidePanels only
        ' invalidates them.
        AddHandler panelGuideGiorni.Paint, AddressOf PanelGuideGiorni_Paint
        AddHandler panelGuideOre.Paint, AddressOf PanelGuideOre_Paint
        AddHandler panelGuideFile.Paint, AddressOf PanelGuideFile_Paint
        UpdateGuidePanels()
    End Sub

    Private Sub UpdateGuidePanels()
        ' Each panel is invalidated so its sample line is repainted with the colours for the
        ' current isDarkMode.
        If panelGuideGiorni IsNot Nothing Then
            panelGuideGiorni.Invalidate()
        End If

        If panelGuideOre IsNot Nothing Then
            panelGuideOre.Invalidate()
        End If

        If panelGuideFile IsNot Nothing Then
            panelGuideFile.Invalidate()
        End If
    End Sub

    Private Sub PanelGuideGiorni_Paint(sender As Object, e As PaintEventArgs)
        Dim panel As Panel = CType(sender, Panel)
        Dim g As Graphics = e.Graphics
        ' Each legend panel draws one vertical line at its centre, 2 px in from top and bottom:
        ' solid for days, dotted for hours and dashed for files. The colour depends on isDarkMode.
        Dim color As Color = If(isDarkMode, Color.FromArgb(255, 150, 100), Color.FromArgb(255, 107, 53))

        Using pen As New Pen(color, 2.5F)
            pen.DashStyle = DashStyle.Solid
            Dim centerX As Integer = panel.Width \ 2
            g.DrawLine(pen, centerX, 2, centerX, panel.Height - 2)
        End Using
    End Sub

    Private Sub PanelGuideOre_Paint(sender As Object, e As PaintEventArgs)
        Dim panel As Panel = CType(sender, Panel)
        Dim g As Graphics = e.Graphics
        Dim color As Color = If(isDarkMode, Color.FromArgb(100, 150, 200), Color.FromArgb(100, 150, 255))

        Using pen As New Pen(color, 2.5F)
            pen.DashStyle = DashStyle.Dot
            Dim centerX As Integer = panel.Width \ 2
            g.DrawLine(pen, centerX, 2, centerX, panel.Height - 2)
        End Using
    End Sub

    Private Sub PanelGuideFile_Paint(sender As Object, e As PaintEventArgs)
        Dim panel As Panel = CType(sender, Panel)
        Dim g As Graphics = e.Graphics
        Dim color As Color = If(isDarkMode, Color.FromArgb(150, 100, 200), Color.FromArgb(150, 50, 200))

        Using pen As New Pen(color, 3.0F)
            pen.DashStyle = DashStyle.Dash
            Dim centerX As Integer = panel.Width \ 2
            g.DrawLine(pen, centerX, 2, centerX, panel.Height - 2)
        End Using
    End Sub

    Private Sub RadioDarkMode_CheckedChanged(sender As Object, e As EventArgs)
        ' Only reacts when dark mode becomes checked and the graph exists. It sets isDarkMode,
        ' applies the theme, repaints the legend panels and saves the settings, in that order.
        If radioDarkMode.Checked AndAlso customGraph IsNot Nothing Then
            isDarkMode = True
            ApplyTheme()
            UpdateGuidePanels()
            SaveSettings()
        End If
    End Sub

End Class

' Lets the form browse live CSV files outside the database: it narrows the known live files to the
' selected cabina, fills a file combo, switches buttons and labels between live and archive mode,
' and loads one file into currentViewData for plotting. The lists liveFilteredFiles and liveFiles,
' currentLiveFileIndex, isLiveMode and liveDateFilterAvailable are shared by every method here and
' decide which file is current and which controls show. BuildLiveFilteredFilesForCabina should run
' before PopulateLiveFileSelectorFromFiltered and UpdateLiveModeUI, because both read the filtered
' list. Loading goes through LoadCsvFileDirectly, ParseCsvRowForLive, ParseTimestampForLive and
' SafeParseDoubleForLive, in that order.
Imports ScadaViewer.Classes
Imports System.Drawing.Printing
Imports System.IO.Ports
Imports System.ComponentModel
Imports Microsoft.Data.Sqlite
Imports System.Linq
Imports System.Net.Http.Headers
Imports System.IO
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Fonts
Imports Newtonsoft.Json.Linq


Partial Public Class MainForm

    ''' <summary>
    ''' Matches Cabina by plain equality and sorts the full paths, so currentLiveFileIndex refers to
    ''' a stable order; with no match the list is empty and navigation falls back to liveFiles.
    ''' </summary>
    Private Sub BuildLiveFilteredFilesForCabina()
        ' Filtra i file live per cabina selezionata (senza filtro periodo)
        liveFilteredFiles = liveFileInfos _
            .Where(Function(f) f.Cabina = selectedCabina) _
            .Select(Function(f) f.FilePath) _
            .OrderBy(Function(p) p) _
            .ToList()
    End Sub

    Private Sub PopulateLiveFileSelectorFromFiltered()
        ' Clears and refills with file names only, so combo positions line up one-to-one with
        ' liveFilteredFiles indexes.
        comboLiveFileSelector.Items.Clear()

        For Each p In liveFilteredFiles
            comboLiveFileSelector.Items.Add(Path.GetFileName(p))
        Next

        ' An index from a previous list that is out of range here leaves the combo with no
        ' selection rather than throwing.
        If currentLiveFileIndex >= 0 AndAlso currentLiveFileIndex < comboLiveFileSelector.Items.Count Then
            ' Evita che una selezione programmatica triggeri un reload inatteso.
            RemoveHandler comboLiveFileSelector.SelectedIndexChanged, AddressOf ComboLiveFileSelector_SelectedIndexChanged
            comboLiveFileSelector.SelectedIndex = currentLiveFileIndex
            AddHandler comboLiveFileSelector.SelectedIndexChanged, AddressOf ComboLiveFileSelector_SelectedIndexChanged
        End If
    End Sub

    Private Sub LoadArchiveLabelsFromConfig(config As ScadaViewerConfig)
        If config Is Nothing Then Return

        ' A blank or whitespace-only configured label falls back to the default, so the version
        ' label is never left empty by configuration.
        Me.archiveLabelDatabase = If(String.IsNullOrWhiteSpace(config.ArchiveLabelDatabase), ScadaViewerConfig.DefaultArchiveLabelDatabase, config.ArchiveLabelDatabase)
        Me.archiveLabelLive = If(String.IsNullOrWhiteSpace(config.ArchiveLabelLive), ScadaViewerConfig.DefaultArchiveLabelLive, config.ArchiveLabelLive)
    End Sub

    Private Sub UpdateArchiveVersionLabel()
        If Me.LabelVersioneArchivio Is Nothing Then Return
        ' Shows the live label while in live mode and the database label otherwise, and is
        ' refreshed on each UpdateLiveModeUI call.
        Me.LabelVersioneArchivio.Text = If(Me.isLiveMode, Me.archiveLabelLive, Me.archiveLabelDatabase)
    End Sub

    Private Sub UpdateLiveModeUI()
        ' Mostra pulsante "Modalità Live" solo se non siamo in live mode
        Me.btnLiveMode.Visible = Not Me.isLiveMode

        ' Gestisci visibilità pulsanti di navigazione (si attivano in live mode)
        Me.btnLivePrev.Visible = Me.isLiveMode
        Me.btnLiveNext.Visible = Me.isLiveMode
        Me.btnLiveExit.Visible = Me.isLiveMode

        ' Nascondi il selettore periodo durante la modalità live
        Me.groupBoxFileSelector.Visible = Not Me.isLiveMode

        ' Selettore file live solo se non ci sono metadati data validi nel filename.
        If Me.isLiveMode Then
            ' The combo appears only when date filtering is unavailable and there is a real
            ' choice: with exactly one filtered file it stays hidden.
            Me.comboLiveFileSelector.Visible = (Not Me.liveDateFilterAvailable AndAlso Me.liveFilteredFiles.Count > 1)
            Me.btnShowData.Text = "Visualizza Dati Live"
        Else
            Me.comboLiveFileSelector.Visible = False
            Me.btnShowData.Text = "Visualizza Dati"
        End If

        ' These calls come after the visibility changes, so button enabling reflects the mode just
        ' set, and SetControlsEnabled(True) clears any disabled state left by an earlier load.
        UpdateArchiveVersionLabel()
        ' Aggiorna stato dei pulsanti di navigazione
        UpdateLiveNavigationButtons()
        ' Assicurati che tutti i controlli siano abilitati
        SetControlsEnabled(True)
    End Sub

    Private Sub ComboLiveFileSelector_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Ignoring a selection equal to currentLiveFileIndex stops the same file from being
        ' reloaded, and ignoring it while date filtering is available leaves date navigation in
        ' charge.
        If Me.isLiveMode AndAlso
           Me.comboLiveFileSelector.SelectedIndex >= 0 AndAlso
           Not Me.liveDateFilterAvailable AndAlso
           Me.comboLiveFileSelector.SelectedIndex <> Me.currentLiveFileIndex Then
            Me.currentLiveFileIndex = Me.comboLiveFileSelector.SelectedIndex

            ' The bounds check guards against a combo that holds more entries than
            ' liveFilteredFiles.
            If Me.currentLiveFileIndex >= 0 AndAlso Me.currentLiveFileIndex < Me.liveFilteredFiles.Count Then
                LoadLiveFileByPath(Me.liveFilteredFiles(Me.currentLiveFileIndex))
            End If

            UpdateLiveNavigationButtons()
        End If
    End Sub

    Private Sub UpdateLiveNavigationButtons()
        ' Modalità archivio: Prev/Next attivi se esistono range precedente/successivo
        If Me.isLiveMode Then
            ' With date filtering the buttons follow comboDateSelector: with 3 dates and index 0
            ' selected, Prev is disabled and Next enabled; at index 2 the reverse.
            If Me.liveDateFilterAvailable AndAlso Me.comboDateSelector.Items.Count > 0 Then
                Me.btnLivePrev.Enabled = (Me.comboDateSelector.SelectedIndex > 0)
                Me.btnLiveNext.Enabled = (Me.comboDateSelector.SelectedIndex < Me.comboDateSelector.Items.Count - 1)
            ElseIf Me.liveFilteredFiles.Count > 0 Then
                ' Without date filtering the buttons follow the position in liveFilteredFiles, so
                ' a single file disables both.
                Me.btnLivePrev.Enabled = (Me.currentLiveFileIndex > 0)
                Me.btnLiveNext.Enabled = (Me.currentLiveFileIndex < Me.liveFilteredFiles.Count - 1)
            Else
                Me.btnLivePrev.Enabled = False
                Me.btnLiveNext.Enabled = False
            End If
        End If
    End Sub

    Private Sub LoadLiveFile()
        If Not Me.isLiveMode Then Return

        ' Sources are tried in order: date selection, then the cabina-filtered list, then the full
        ' liveFiles list; if the index fits none of them nothing is loaded.
        If Me.liveDateFilterAvailable Then
            ApplyLiveDateSelection()
        ElseIf Me.liveFilteredFiles.Count > 0 AndAlso
               Me.currentLiveFileIndex >= 0 AndAlso
               Me.currentLiveFileIndex < Me.liveFilteredFiles.Count Then
            LoadLiveFileByPath(Me.liveFilteredFiles(Me.currentLiveFileIndex))
        ElseIf Me.liveFiles.Count > 0 AndAlso
               Me.currentLiveFileIndex >= 0 AndAlso
               Me.currentLiveFileIndex < Me.liveFiles.Count Then
            LoadLiveFileByPath(Me.liveFiles(Me.currentLiveFileIndex))
        End If
    End Sub

    Private Sub LoadLiveFileByPath(filePath As String)
        ' Outside live mode or with no path the call returns before touching any state.
        If Not Me.isLiveMode OrElse String.IsNullOrEmpty(filePath) Then Return

        Dim fileName As String = Path.GetFileName(filePath)

        ' Aggiorna il percorso corrente
        Me.currentLiveFilePath = filePath

        If Not Me.liveDateFilterAvailable Then
            If Me.liveFilteredFiles.Count > 0 Then
                ' Resyncs currentLiveFileIndex when a path is loaded directly; IndexOf needs the
                ' exact same path string, and if none is found the index is kept.
                Dim filteredIndex As Integer = Me.liveFilteredFiles.IndexOf(filePath)
                If filteredIndex >= 0 Then
                    Me.currentLiveFileIndex = filteredIndex
                End If
            Else
                Dim fileIndex As Integer = Me.liveFiles.IndexOf(filePath)
                If fileIndex >= 0 Then
                    Me.currentLiveFileIndex = fileIndex
                End If
            End If
        End If

        SetControlsEnabled(False)
        ShowProgress(True)
        UpdateStatus($"Caricamento file live: {fileName}...")
        ' Lets the status text and progress indicator repaint before the synchronous load blocks
        ' the UI thread.
        Application.DoEvents()

        Try
            ' Carica il file CSV direttamente (senza usare il database)
            currentViewData = LoadCsvFileDirectly(filePath)

            If currentViewData IsNot Nothing AndAlso currentViewData.Rows.Count > 0 Then
                ' Usa la cabina dal filename invece dai dati CSV
                selectedCabina = Me.csvImporter.GetCabinaFromLiveFilename(fileName)

                UpdateStatus($"File live caricato: {fileName} ({currentViewData.Rows.Count} record)")

                UpdatePlot()
                UpdatePeriodInfo()
                UpdateLiveNavigationButtons() ' Aggiorna stato pulsanti dopo caricamento file
                ' Starts the value labels at the first row of the loaded table.
                UpdateValueLabels(0)
            Else
                ' File vuoto o senza dati: resetta tutto
                currentViewData = New DataTable()
                UpdateStatus($"Nessun dato valido nel file: {fileName}")

                UpdatePlot()
                UpdatePeriodInfo()
                ClearLabels()
            End If

        Catch ex As Exception
            ' On failure an empty table is plotted so the previous file's data does not stay
            ' visible; the Finally block re-enables the controls in every case.
            currentViewData = New DataTable()
            UpdatePlot()
            MessageBox.Show(LanguageManager.GetString("Msg.FileLoadError", ex.Message), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            UpdateStatus(LanguageManager.GetString("Msg.FileLoadError", ex.Message))
        Finally
            ShowProgress(False)
            SetControlsEnabled(True)
        End Try
    End Sub

    ' Metodo per caricare direttamente un file CSV senza usare il database
    Private Function LoadCsvFileDirectly(filePath As String) As DataTable
        ' Crea una tabella con la struttura dei dati
        Dim dt As New DataTable()
        ' All six measurement columns are Double so they accept DBNull when a field is missing or
        ' not numeric.
        dt.Columns.Add("timestamp", GetType(String))
        dt.Columns.Add("cabina", GetType(String))
        dt.Columns.Add("temp_ril", GetType(Double))
        dt.Columns.Add("umid_ril", GetType(Double))
        dt.Columns.Add("temp_set", GetType(Double))
        dt.Columns.Add("umid_set", GetType(Double))
        dt.Columns.Add("arresto", GetType(Double))
        dt.Columns.Add("marcia", GetType(Double))
        dt.Columns.Add("filename", GetType(String))

        Try
            ' Usa CP1252 encoding come richiesto
            Dim encoding As System.Text.Encoding = System.Text.Encoding.UTF8

            Try
                ' If resolving the code page throws, reading goes ahead with UTF-8.
                encoding = CsvImporter.ResolveEncoding("cp1252")
            Catch
                encoding = System.Text.Encoding.UTF8
            End Try

            Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(filePath, encoding)
                parser.TextFieldType = FileIO.FieldType.Delimited
                ' Fields are separated by semicolons and trimmed, so decimal commas inside values
                ' do not split fields.
                parser.SetDelimiters(";")
                parser.TrimWhiteSpace = True

                ' Salta l'header
                If Not parser.EndOfData Then
                    ' The first line is always consumed as a header, even if it holds data.
                    parser.ReadFields()
                End If

                ' Leggi le righe dati
                While Not parser.EndOfData
                    ' A row that cannot be parsed is dropped on its own and the rest of the file
                    ' is still read, so a file whose rows all fail yields an empty table rather
                    ' than an error.
                    Try
                        Dim fields As String() = parser.ReadFields()
                        Dim row As Dictionary(Of String, Object) = ParseCsvRowForLive(fields, filePath)

                        If row IsNot Nothing Then
                            Dim dataRow As DataRow = dt.NewRow()
                            dataRow("timestamp") = row("timestamp")
                            dataRow("cabina") = row("cabina")
                            ' A missing value arrives as a boxed empty Double?, which is Nothing,
                            ' so it is stored as DBNull.
                            dataRow("temp_ril") = If(row.ContainsKey("temp_ril") AndAlso row("temp_ril") IsNot Nothing, row("temp_ril"), DBNull.Value)
                            dataRow("umid_ril") = If(row.ContainsKey("umid_ril") AndAlso row("umid_ril") IsNot Nothing, row("umid_ril"), DBNull.Value)
                            dataRow("temp_set") = If(row.ContainsKey("temp_set") AndAlso row("temp_set") IsNot Nothing, row("temp_set"), DBNull.Value)
                            dataRow("umid_set") = If(row.ContainsKey("umid_set") AndAlso row("umid_set") IsNot Nothing, row("umid_set"), DBNull.Value)
                            dataRow("arresto") = If(row.ContainsKey("arresto") AndAlso row("arresto") IsNot Nothing, row("arresto"), DBNull.Value)
                            dataRow("marcia") = If(row.ContainsKey("marcia") AndAlso row("marcia") IsNot Nothing, row("marcia"), DBNull.Value)
                            dataRow("filename") = row("filename")
                            dt.Rows.Add(dataRow)
                        End If
                    Catch ex As Exception
                        ' Ignora righe malformate
                    End Try
                End While
            End Using

            Return dt

        Catch ex As Exception
            ' Wraps file-level failures (for example an unreadable file) so the caller's Catch
            ' shows one load-error message.
            Throw New Exception("Errore durante il caricamento del file CSV: " & ex.Message, ex)
        End Try
    End Function

    ' Metodo helper per parsare una riga CSV
    Private Function ParseCsvRowForLive(fields As String(), filename As String) As Dictionary(Of String, Object)
        Dim row As New Dictionary(Of String, Object)

        Try
            ' Verifica che ci siano almeno 9 campi
            If fields.Length < 9 Then Return Nothing

            ' Data nel secondo campo
            Dim dataStr As String = fields(1)

            ' Ora nel terzo campo
            Dim oraStr As String = fields(2)

            ' Parse del timestamp: combina data e ora
            Dim timestamp As DateTime? = ParseTimestampForLive(dataStr, oraStr)
            If Not timestamp.HasValue Then Return Nothing

            ' Stores the timestamp as invariant "yyyy-MM-dd HH:mm:ss" text, so the timestamp
            ' column holds one format whichever of the three accepted date formats the file uses.
            row("timestamp") = timestamp.Value.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)

            ' Cabina dal filename, poi TR, UR, TS, US, Arresto, Marcia
            row("cabina") = Me.csvImporter.GetCabinaFromLiveFilename(filename)  ' Cabina dal filename
            row("temp_ril") = SafeParseDoubleForLive(fields(3))
            row("umid_ril") = SafeParseDoubleForLive(fields(4))
            row("temp_set") = SafeParseDoubleForLive(fields(5))
            row("umid_set") = SafeParseDoubleForLive(fields(6))
            row("arresto") = SafeParseDoubleForLive(fields(7))
            row("marcia") = SafeParseDoubleForLive(fields(8))
            row("filename") = Path.GetFileName(filename)

            Return row

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ' Metodi helper per parsing
    Private Function ParseTimestampForLive(dataStr As String, oraStr As String) As DateTime?
        Try
            ' Prova diversi formati di data
            Dim dataRisultante As Date
            ' The invariant culture makes "/" a slash, whatever the machine's date separator.
            If Date.TryParseExact(dataStr, {"dd/MM/yyyy", "yyyy-MM-dd", "dd-MM-yyyy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dataRisultante) Then
                ' Parse dell'ora
                Dim oraParts = oraStr.Split(":"c)
                ' "14:30" gives 14:30:00; "14:30:xx" still succeeds with seconds 0, because only
                ' the seconds use TryParse.
                If oraParts.Length >= 2 Then
                    Dim ore As Integer = Integer.Parse(oraParts(0))
                    Dim minuti As Integer = Integer.Parse(oraParts(1))
                    Dim secondi As Integer = 0

                    If oraParts.Length >= 3 Then
                        Integer.TryParse(oraParts(2), secondi)
                    End If

                    ' Starts from midnight of the parsed date and adds each part, so the time
                    ' field decides the whole time of day.
                    Return dataRisultante.Date.AddHours(ore).AddMinutes(minuti).AddSeconds(secondi)
                End If
            End If
        Catch
            ' Timestamp non valido
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Commas are turned into points and the text is parsed with the invariant culture, so "21,5"
    ''' gives 21.5.
    ''' </summary>
    Private Function SafeParseDoubleForLive(value As String) As Double?
        If String.IsNullOrWhiteSpace(value) Then Return Nothing

        Dim result As Double
        ' Sostituisci virgole con punti per il formato numerico europeo
        If Double.TryParse(value.Replace(",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, result) Then
            ' CLAMP per gestire valori spuri
            If result < -999.99 Then result = -999.99
            ' Results are clamped to the range -999.99 to 999.99, so 1500 is stored as 999.99 and
            ' -2000 as -999.99.
            If result > 999.99 Then result = 999.99
            Return result
        End If

        Return Nothing
    End Function

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Frees designer components only on explicit disposal, and the base Dispose runs even
            ' if that throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class

Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Classes
''' <summary>
''' Righe inserite e ignorate (già presenti nell'archivio) di un'importazione.
''' </summary>
Public Class ImportFileResult
    Public Property Inserted As Integer
    Public Property Ignored As Integer
End Class

''' <summary>
''' Importa i file CSV SCADA (campi separati da ';', una riga di intestazione) nell'archivio
''' SQLite e legge cabina e data dai nomi dei file Live.
''' Nome Live standard: CABINA_yyyyMMdd_HHmmss.csv, per esempio CELLA1_20240315_143000.csv.
''' </summary>
Public Class CsvImporter
    Private Const BatchSize As Integer = 500
    Private ReadOnly dbManager As New DatabaseManager()
    Private cancellationRequested As Boolean = False

    ''' <summary>
    ''' Interrompe l'importazione in corso prima del prossimo blocco di righe. I blocchi già
    ''' scritti restano nell'archivio.
    ''' </summary>
    Public Sub RequestCancellation()
        cancellationRequested = True
    End Sub

    ''' <summary>
    ''' Importa tutti i file *.csv della cartella, uno dopo l'altro, e somma i conteggi.
    ''' </summary>
    Public Function ImportFolder(folderPath As String, encodingName As String, progressCallback As Action(Of Integer, String)) As ImportFileResult
        cancellationRequested = False
        Dim files = Directory.GetFiles(folderPath, "*.csv", SearchOption.TopDirectoryOnly).OrderBy(Function(f) f).ToList()
        Dim total As New ImportFileResult()

        For i As Integer = 0 To files.Count - 1
            Dim fileResult = ImportFile(files(i), encodingName, progressCallback, Tuple.Create(i, files.Count))
            total.Inserted += fileResult.Inserted
            total.Ignored += fileResult.Ignored
        Next

        Return total
    End Function

    ''' <summary>
    ''' Importa un file CSV. folderPosition è (indice del file, numero di file) quando il file fa
    ''' parte di una cartella, Nothing per un file singolo; serve a calcolare la percentuale.
    ''' </summary>
    Public Function ImportFile(filePath As String, encodingName As String, progressCallback As Action(Of Integer, String), folderPosition As Tuple(Of Integer, Integer)) As ImportFileResult
        If folderPosition Is Nothing Then cancellationRequested = False
        Dim fileIndex As Integer = If(folderPosition Is Nothing, 0, folderPosition.Item1)
        Dim fileCount As Integer = If(folderPosition Is Nothing, 1, folderPosition.Item2)
        Dim fileName As String = Path.GetFileName(filePath)

        Dim rows As New List(Of Dictionary(Of String, Object))
        Using parser As New FileIO.TextFieldParser(filePath, ResolveEncoding(encodingName))
            parser.TextFieldType = FileIO.FieldType.Delimited
            parser.SetDelimiters(";")
            parser.TrimWhiteSpace = True

            ' Salta l'intestazione
            If Not parser.EndOfData Then parser.ReadFields()

            While Not parser.EndOfData
                Try
                    Dim row = ParseRow(parser.ReadFields(), fileName)
                    If row IsNot Nothing Then rows.Add(row)
                Catch ex As FileIO.MalformedLineException
                    ' Riga malformata: viene saltata
                End Try
            End While
        End Using

        Dim result As New ImportFileResult()
        For start As Integer = 0 To rows.Count - 1 Step BatchSize
            If cancellationRequested Then Throw New OperationCanceledException()

            Dim counts = dbManager.InsertDataBatch(rows.GetRange(start, Math.Min(BatchSize, rows.Count - start)))
            result.Inserted += counts.insertedCount
            result.Ignored += counts.ignoredCount

            Dim done As Double = (fileIndex + Math.Min(start + BatchSize, rows.Count) / CDbl(rows.Count)) / fileCount
            progressCallback?.Invoke(CInt(Math.Min(100, done * 100)), $"Importazione {fileName} ({fileIndex + 1}/{fileCount})...")
        Next
        If cancellationRequested Then Throw New OperationCanceledException()

        Return result
    End Function

    ''' <summary>
    ''' Campi: cabina; data; ora; temp_ril; umid_ril; temp_set; umid_set; arresto; marcia.
    ''' Restituisce Nothing per una riga che non si può leggere.
    ''' </summary>
    Private Function ParseRow(fields As String(), fileName As String) As Dictionary(Of String, Object)
        If fields Is Nothing OrElse fields.Length < 9 OrElse String.IsNullOrWhiteSpace(fields(0)) Then Return Nothing

        Dim timestamp As DateTime
        If Not DateTime.TryParseExact(fields(1) & " " & fields(2),
                                      {"dd/MM/yyyy H:mm:ss", "dd/MM/yyyy H:mm", "yyyy-MM-dd H:mm:ss", "yyyy-MM-dd H:mm", "dd-MM-yyyy H:mm:ss", "dd-MM-yyyy H:mm"},
                                      CultureInfo.InvariantCulture, DateTimeStyles.None, timestamp) Then
            Return Nothing
        End If

        Dim row As New Dictionary(Of String, Object) From {
            {"timestamp", timestamp.ToString("yyyy-MM-dd HH:mm:ss")},
            {"cabina", fields(0)},
            {"filename", fileName}
        }
        Dim columns = {"temp_ril", "umid_ril", "temp_set", "umid_set", "arresto", "marcia"}
        For i As Integer = 0 To columns.Length - 1
            Dim value As Double
            If Double.TryParse(fields(3 + i).Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, value) Then
                row(columns(i)) = value
            Else
                row(columns(i)) = DBNull.Value
            End If
        Next
        Return row
    End Function

    ''' <summary>
    ''' I nomi usati dal programma ("utf-8", "cp1252", "latin1"); Mono non conosce gli ultimi due
    ''' con quel nome, quindi si passa dal numero della code page.
    ''' </summary>
    Public Shared Function ResolveEncoding(encodingName As String) As Encoding
        Select Case If(encodingName, "").Trim().ToLowerInvariant()
            Case "cp1252" : Return Encoding.GetEncoding(1252)
            Case "latin1" : Return Encoding.GetEncoding(28591)
            Case Else : Return Encoding.GetEncoding(encodingName)
        End Select
    End Function

    ''' <summary>
    ''' La cabina è la parte del nome prima del primo "_", senza cartella né estensione:
    ''' "C:\dati\CELLA1_20240315_143000.csv", "CELLA1_vecchio.csv" e "CELLA1" danno tutti "CELLA1".
    ''' </summary>
    Public Function GetCabinaFromLiveFilename(fileName As String) As String
        Dim baseName = Path.GetFileNameWithoutExtension(If(fileName, "").Trim())
        Return baseName.Split("_"c)(0).Trim()
    End Function

    ''' <summary>
    ''' True, con data e ora del file, per un nome CABINA_yyyyMMdd_HHmmss.csv; False per ogni altro
    ''' nome.
    ''' </summary>
    Public Function TryParseStandardLiveFilename(fileName As String, ByRef fileDateTime As DateTime) As Boolean
        Dim parts = Path.GetFileNameWithoutExtension(If(fileName, "")).Split("_"c)
        Return parts.Length = 3 AndAlso parts(0).Trim().Length > 0 AndAlso
            DateTime.TryParseExact(parts(1) & parts(2), "yyyyMMddHHmmss", CultureInfo.InvariantCulture, DateTimeStyles.None, fileDateTime)
    End Function
End Class
End Namespace

Imports System.Reflection
Imports System.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Aiuti dei test: file CSV di prova, archivio vuoto e accesso ai membri privati di MainForm.
''' </summary>
Public Module TestSupport
    ''' <summary>Una cartella temporanea nuova.</summary>
    Public Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "scadatest_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Scrive un CSV in cp1252 con l'intestazione accentata del programma SCADA.</summary>
    Public Function WriteCsv(folder As String, fileName As String, ParamArray lines As String()) As String
        Dim filePath = Path.Combine(folder, fileName)
        File.WriteAllText(filePath, "Cabina;Data;Ora;Temp Ril °C;Umidità Ril;Temp Set;Umid Set;Arresto;Marcia" & vbCrLf & String.Join(vbCrLf, lines) & vbCrLf, CsvImporter.ResolveEncoding("cp1252"))
        Return filePath
    End Function

    ''' <summary>Righe a un minuto l'una dall'altra a partire da start.</summary>
    Public Function Rows(cabina As String, start As DateTime, count As Integer) As String()
        Return Enumerable.Range(0, count).Select(Function(i) $"{cabina};{start.AddMinutes(i):dd/MM/yyyy};{start.AddMinutes(i):HH:mm:ss};21,5;55,0;22,0;50,0;0;1").ToArray()
    End Function

    ''' <summary>L'archivio del programma, creato e svuotato.</summary>
    Public Function EmptyDatabase() As DatabaseManager
        Dim db As New DatabaseManager()
        db.CreateTable()
        db.ClearDatabase()
        Return db
    End Function

    ''' <summary>La cartella del repository, quella che contiene src/ e stubs/.</summary>
    Public Function RepositoryRoot() As String
        Dim folder = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not Directory.Exists(Path.Combine(folder.FullName, "src", "Classes"))
            folder = folder.Parent
        End While
        Return folder.FullName
    End Function

    Public Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function

    Public Function GetPrivate(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    Public Sub SetPrivate(target As Object, name As String, value As Object)
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(target, value)
    End Sub

    ''' <summary>
    ''' MainForm con i gestori che MainForm_Load crea, senza mostrarla (la finestra della licenza
    ''' resta fuori dai test).
    ''' </summary>
    Public Function NewMainForm() As MainForm
        Dim form As New MainForm()
        SetPrivate(form, "configManager", New ConfigManager())
        SetPrivate(form, "dbManager", New DatabaseManager())
        SetPrivate(form, "csvImporter", New CsvImporter())
        Return form
    End Function
End Module

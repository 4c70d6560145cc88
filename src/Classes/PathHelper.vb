Imports System.IO
Imports System.Reflection

Namespace Classes
''' <summary>
''' Classe helper per gestire i percorsi dell'applicazione in modo robusto
''' Supporta sia eseguibili single-file che pubblicazione standard
''' </summary>
Public Class PathHelper
    Private Shared _applicationDataPath As String = Nothing

    ''' <summary>
    ''' Ottiene la directory dell'applicazione in modo robusto
    ''' Prova più metodi in sequenza fino a trovare una directory valida
    ''' </summary>
    Public Shared Function GetApplicationDirectory() As String
        ' Metodo 1: ScadaViewer.exe stesso (sotto Mono il processo è il runtime mono)
        ' Per config.xml vogliamo SEMPRE la directory dell'exe originale (per trasportabilità)
        Try
            Dim processPath As String = GetType(PathHelper).Assembly.Location
            If Not String.IsNullOrEmpty(processPath) AndAlso File.Exists(processPath) Then
                Dim processDir As String = Path.GetDirectoryName(processPath)
                If Not String.IsNullOrEmpty(processDir) AndAlso Directory.Exists(processDir) Then
                    Return processDir
                End If
            End If
        Catch ex As Exception
            ' Fallback silenzioso: prova altri metodi
        End Try

        ' Metodo 2: Application.ExecutablePath (per applicazioni Windows Forms)
        Try
            Dim exePath As String = System.Windows.Forms.Application.ExecutablePath
            If Not String.IsNullOrEmpty(exePath) AndAlso File.Exists(exePath) Then
                Dim dir As String = Path.GetDirectoryName(exePath)
                If Not String.IsNullOrEmpty(dir) AndAlso Directory.Exists(dir) Then
                    Return dir
                End If
            End If
        Catch ex As Exception
            ' Fallback silenzioso: prova altri metodi
        End Try

        ' Metodo 3: Process.GetCurrentProcess().MainModule
        Try
            Dim filePath As String = Process.GetCurrentProcess().MainModule.FileName
            If Not String.IsNullOrEmpty(filePath) AndAlso File.Exists(filePath) Then
                Dim moduleDir As String = Path.GetDirectoryName(filePath)
                If Not String.IsNullOrEmpty(moduleDir) AndAlso Directory.Exists(moduleDir) Then
                    Return moduleDir
                End If
            End If
        Catch ex As Exception
            ' Fallback silenzioso: prova altri metodi
        End Try

        ' Metodo 4: Assembly.GetExecutingAssembly().Location
        ' IMPORTANTE: Questo metodo può restituire percorsi temporanei
        Try
            Dim assemblyLocation As String = Assembly.GetExecutingAssembly().Location
            If Not String.IsNullOrEmpty(assemblyLocation) Then
                ' Verifica che non sia un percorso temporaneo
                If Not assemblyLocation.Contains("AppData\Local\Temp") AndAlso
                   Not assemblyLocation.Contains("AppData\Local\Microsoft\Windows\INetCache") Then
                    Dim assemblyDir As String = Path.GetDirectoryName(assemblyLocation)
                    If Not String.IsNullOrEmpty(assemblyDir) AndAlso Directory.Exists(assemblyDir) Then
                        Return assemblyDir
                    End If
                End If
            End If
        Catch ex As Exception
            ' Fallback silenzioso: prova altri metodi
        End Try

        ' Se tutti i metodi falliscono, lancia un'eccezione
        Throw New InvalidOperationException("Impossibile determinare la directory dell'applicazione. Tutti i metodi per ottenere il percorso dell'eseguibile sono falliti.")
    End Function

    ''' <summary>
    ''' Ottiene la directory dell'applicazione e verifica che sia scrivibile
    ''' Questo metodo assicura che la directory ritornata esista e sia accessibile
    ''' </summary>
    Public Shared Function GetApplicationDataDirectory() As String
        If _applicationDataPath IsNot Nothing Then
            Return _applicationDataPath
        End If

        Try
            Dim appDir As String = GetApplicationDirectory()

            ' Verifica che la directory esista
            If String.IsNullOrEmpty(appDir) Then
                Throw New InvalidOperationException("La directory dell'applicazione è vuota o nulla.")
            End If

            ' Verifica che la directory esista, altrimenti creala
            If Not Directory.Exists(appDir) Then
                Try
                    Directory.CreateDirectory(appDir)
                Catch ex As Exception
                    Throw New InvalidOperationException($"Impossibile accedere o creare la directory dell'applicazione: {appDir}")
                End Try
            End If

            ' Verifica che la directory sia scrivibile
            Try
                Dim testPath As String = Path.Combine(appDir, "test_write.tmp")
                File.WriteAllText(testPath, "test")
                File.Delete(testPath)
            Catch ex As Exception
                Throw New UnauthorizedAccessException($"La directory dell'applicazione non è scrivibile: {appDir}")
            End Try

            _applicationDataPath = appDir
            Return appDir

        Catch ex As Exception
            Throw New InvalidOperationException("Errore critico: impossibile determinare o accedere alla directory dell'applicazione. I file di configurazione e database non possono essere salvati. Dettagli: " & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Ottiene il percorso completo per un file nella directory dell'applicazione
    ''' </summary>
    ''' <param name="fileName">Nome del file (es: "config.xml", "database.db")</param>
    ''' <returns>Percorso completo del file</returns>
    Public Shared Function GetApplicationDataPath(fileName As String) As String
        Return Path.Combine(GetApplicationDataDirectory(), fileName)
    End Function
End Class
End Namespace

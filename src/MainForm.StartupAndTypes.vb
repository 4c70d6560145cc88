' Runs the startup sequence once the form is shown: it handles the startup cabina parameter, loads
' the initial data and then checks for updates on a background task. The update check only writes
' to the status bar, so it must run after the initial load to keep its message visible. The
' remaining classes are plain property holders for live file details, import requests and results,
' and cache preload date ranges.
Imports ScadaViewer.Classes

Partial Public Class MainForm

    Private Class LiveFileInfo
        Public Property FilePath As String
        Public Property Cabina As String
        Public Property HasStandardFormat As Boolean
        Public Property FileDateTime As DateTime?
    End Class

#Region "Verifica aggiornamenti all'avvio"

    ''' <summary>
    ''' Any exception from the check stops here and is only logged when the debug logger is enabled.
    ''' The status is updated only when the check both succeeded and found an update.
    ''' </summary>
    Private Async Function CheckForUpdatesAtStartupAsync() As Task
        Try
            Dim checkResult = Await UpdateChecker.CheckForUpdatesAsync()
            If checkResult.Success AndAlso checkResult.UpdateAvailable Then
                UpdateStatus(LanguageManager.GetString("InfoForm.StatusUpdateAvailable", checkResult.RemoteVersion))
            End If
        Catch ex As Exception
            If DebugLogger.Enabled Then
                DebugLogger.WriteLog("MainForm.CheckForUpdatesAtStartupAsync",
                    "Errore verifica aggiornamenti",
                    New Dictionary(Of String, Object) From {{"error", ex.Message}},
                    "debug-session", "run1", "")
            End If
        End Try
    End Function

    ''' <summary>
    ''' BeginInvoke queues the work on the UI thread, so it runs after this handler returns and the
    ''' form has finished showing.
    ''' </summary>
    Private Sub MainForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Gestione parametro --cabina (rimane sincrono)
        BeginInvoke(New Action(Sub()
                                   ProcessStartupCabinaParameter()
                                   LoadInitialData()

                                   ' Verifica aggiornamenti in background su thread separato,
                                   ' dopo LoadInitialData, che altrimenti riscrive la barra di stato
                                   Task.Run(Async Function()
                                                Await CheckForUpdatesAtStartupAsync()
                                            End Function)
                               End Sub))
    End Sub

#End Region

End Class

#Region "Argomenti e risultato dell'importazione"

    Public Class ImportWorkerArgs
        Public Property IsFolder As Boolean
        Public Property Path As String
        Public Property Encoding As String
    End Class

    Public Class ImportResult
        Public Property Success As Boolean
        Public Property Message As String

        ''' <summary>
        ''' Takes the outcome and its message together, so every result has both set at creation.
        ''' </summary>
        Public Sub New(success As Boolean, message As String)
            Me.Success = success
            Me.Message = message
        End Sub
    End Class

#End Region

#Region "Cache per prestazioni"

    ''' <summary>
    ''' Classe che rappresenta i parametri per precaricare la cache dati
    ''' </summary>
    Public Class CachePreloadArgs
        Public Property Cabina As String
        Public Property CurrentStartDate As DateTime?
        Public Property CurrentEndDate As DateTime?
        Public Property CacheStartDate As DateTime?
        Public Property CacheEndDate As DateTime?
    End Class

#End Region

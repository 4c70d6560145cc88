Imports Microsoft.Data.Sqlite
Imports System.Windows.Forms.Design
Imports System.Threading
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.CompilerServices

#Disable Warning BC42105 ' Return values ignored
#Disable Warning BC42106 ' Return values ignored
#Disable Warning BC42107

Namespace Classes


    Public Class ScadaViewerConfig
        Public Property WindowGeometry As New WindowGeometry()
        Public Property WindowState As New WindowState()
        Public Property InteractionMode As String = "Pan/Sposta"
        Public Property XTicks As Integer = 10
        Public Property LineWidth As Decimal = 1.0D
        Public Property LastView As New LastView()
        Public Property LastSelectedCabina As String
        Public Property LicenseKey As String
        Public Property DarkMode As Boolean = False
        Public Property LiveModeSettings As New LiveModeSettings()
        Public Property DemoModeUsed As Boolean = False
        ' NUOVO: Preferenza lingua
        Public Property Language As String = "it"
        Public Property PrintOutputMode As String = "PDF"

        ' Label personalizzate dell'intestazione (modificabile dall'utente)
        Public Const DefaultArchiveLabelDatabase As String = "Archivio Prima Versione"
        Public Const DefaultArchiveLabelLive As String = "Modalità Live"
        ''' <summary>
        ''' Starts at the constant default and is saved with the settings once the user edits it.
        ''' </summary>
        Public Property ArchiveLabelDatabase As String = DefaultArchiveLabelDatabase
        Public Property ArchiveLabelLive As String = DefaultArchiveLabelLive
    End Class

    Public Class LiveModeSettings
        Public Property IsLiveMode As Boolean = False
        Public Property LiveFolderPath As String = ""
        Public Property LastLiveFileIndex As Integer = -1
        Public Property LastLiveFileName As String = ""
    End Class

    Public Class WindowGeometry
        Public Property X As Integer
        Public Property Y As Integer
        Public Property Width As Integer
        Public Property Height As Integer
    End Class

    Public Class WindowState
        Public Property IsMaximized As Boolean
        Public Property IsFullscreen As Boolean
        Public Property IsMinimized As Boolean
    End Class

    Public Class LastView
        Public Property TimeRef As String
        Public Property TimeUnit As String
        Public Property TimeValue As Integer
    End Class

    Public Class TimeWindow

        Public Property ReferenceDate As DateTime? = Nothing
        Public Property Unit As String = "Giorni"
        Public Property Value As Integer = 1

        ''' <summary>
        ''' Start of the window, or Nothing when no reference date is set. The unit must equal
        ''' "Giorni" exactly (case-sensitive); any other unit is read as hours.
        ''' </summary>
        Public Function GetStartDate() As DateTime?
            If Not ReferenceDate.HasValue Then Return Nothing
            If Unit = "Giorni" Then
                ' In days mode the window always starts at midnight of the reference day, whatever
                ' its time of day and whatever Value is.
                Return ReferenceDate.Value.Date
            Else
                Return ReferenceDate.Value.AddHours(-Value)
            End If
        End Function
        Public Function GetEndDate() As DateTime?
            If Not ReferenceDate.HasValue Then Return Nothing
            If Unit = "Giorni" Then
                ' The window ends one second before midnight after Value whole days. With Value 2
                ' and a reference at 14:30, it runs from midnight of that day to 23:59:59 of the
                ' following day.
                Return ReferenceDate.Value.Date.AddDays(Value).AddSeconds(-1)
            Else
                ' In hours mode the window ends at the reference time itself. With Value 6 it
                ' starts six hours earlier.
                Return ReferenceDate.Value
            End If
        End Function
    End Class

    Public Class UpdateChecker
        Private Const UPDATE_CHECK_URL As String =
            "https://updates.example/updates/scadaviewer-update/release.json"

        Public Class CheckResult
            Public Property Success As Boolean
            Public Property RemoteVersion As String
            Public Property DownloadUrl As String
            Public Property UpdateAvailable As Boolean
        End Class

        ''' <summary>
        ''' Never throws. Any network error, non-success status, invalid JSON or missing version
        ''' yields Success False. DownloadUrl may still be Nothing when Success is True.
        ''' </summary>
        Public Shared Async Function CheckForUpdatesAsync() As Task(Of CheckResult)
            Dim result As New CheckResult() With {.Success = False}

            Try
                Using client As New System.Net.Http.HttpClient()
                    ' Caps the wait so a slow server only delays the check by ten seconds.
                    client.Timeout = TimeSpan.FromSeconds(10)
                    ' SCADAVIEWER_UPDATE_URL, se impostata, sostituisce l'indirizzo fisso (server di prova locale).
                    Dim response = Await client.GetAsync(If(Environment.GetEnvironmentVariable("SCADAVIEWER_UPDATE_URL"), UPDATE_CHECK_URL))
                    response.EnsureSuccessStatusCode()
                    Dim jsonString = Await response.Content.ReadAsStringAsync()
                    Dim obj = Newtonsoft.Json.Linq.JObject.Parse(jsonString)
                    result.RemoteVersion = obj("version")?.ToString().Trim()
                    result.DownloadUrl = obj("downloadUrl")?.ToString().Trim()

                    ' A release.json without a version counts as a failed check, not as "no
                    ' update".
                    If String.IsNullOrEmpty(result.RemoteVersion) Then
                        If DebugLogger.Enabled Then
                            DebugLogger.WriteLog("UpdateChecker.CheckForUpdatesAsync", "release.json senza campo version",
                                                 New Dictionary(Of String, Object) From {{"json", jsonString}}, "debug-session", "run1", "")
                        End If
                        Return result
                    End If

                    result.Success = True
                    result.UpdateAvailable = IsVersionNewer(result.RemoteVersion, VersionInfo.ApplicationVersion)
                End Using
            Catch ex As Exception
                If DebugLogger.Enabled Then
                    Dim details As New Dictionary(Of String, Object) From {
                                        {"url", UPDATE_CHECK_URL},
                                        {"error", ex.Message},
                                        {"stack", ex.StackTrace}
                                    }
                    DebugLogger.WriteLog("UpdateChecker.CheckForUpdatesAsync", "Errore verifica aggiornamenti",
                                         details, "debug-session", "run1", "")
                End If
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Returns False for equal versions and on any parse error, so only a strictly higher
        ''' remote version reports an update.
        ''' </summary>
        Private Shared Function IsVersionNewer(remote As String, local As String) As Boolean
            Try
                Dim r = ParseVersion(remote)
                Dim l = ParseVersion(local)

                ' Parts compare as numbers, so "1.2.10" is newer than "1.2.9".
                For i As Integer = 0 To Math.Min(3, Math.Min(r.Length - 1, l.Length - 1))
                    If r(i) > l(i) Then Return True
                    If r(i) < l(i) Then Return False
                Next
                Return r.Length > l.Length AndAlso r(3) > 0
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Always returns four parts. Missing or non-numeric parts become 0 and parts past the
        ''' fourth are ignored, so "2.1" reads as 2.1.0.0.
        ''' </summary>
        Private Shared Function ParseVersion(v As String) As Integer()
            If String.IsNullOrWhiteSpace(v) Then Return {0, 0, 0, 0}
            Dim parts = v.Trim().Split("."c)
            Dim result(3) As Integer
            For i As Integer = 0 To Math.Min(3, parts.Length - 1)
                Integer.TryParse(parts(i).Trim(), result(i))
            Next
            Return result
        End Function

    End Class

End Namespace

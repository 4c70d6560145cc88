' Fetches a remote JSON release descriptor over HTTP and reports whether its version is newer than
' the running application's. CheckForUpdatesAsync downloads and parses the document, then passes
' its "version" string and VersionInfo.ApplicationVersion to IsVersionNewer, which compares them
' number by number through ParseVersion. Failures come back inside the CheckResult with Success
' False instead of being thrown, so callers read its flags rather than catching exceptions.
Namespace Classes

    Public Class UpdateChecker
        Private Const UPDATE_CHECK_URL As String =
            "https://updates.example/updates/scadaviewer-update/release.json"

        ''' <summary>
        ''' UpdateAvailable is only set when Success is True, and DownloadUrl is Nothing when the
        ''' JSON has no "downloadUrl" field.
        ''' </summary>
        Public Class CheckResult
            Public Property Success As Boolean
            Public Property RemoteVersion As String
            Public Property DownloadUrl As String
            Public Property UpdateAvailable As Boolean
        End Class

        Public Shared Async Function CheckForUpdatesAsync() As Task(Of CheckResult)
            ' Because Success starts as False, every failure returns a failed result: an early
            ' return, a 10-second timeout, a non-2xx status rejected by EnsureSuccessStatusCode,
            ' or JSON that cannot be parsed.
            Dim result As New CheckResult() With {.Success = False}

            Try
                Using client As New System.Net.Http.HttpClient()
                    client.Timeout = TimeSpan.FromSeconds(10)
                    ' SCADAVIEWER_UPDATE_URL, se impostata, sostituisce l'indirizzo fisso (server di prova locale).
                    Dim response = Await client.GetAsync(If(Environment.GetEnvironmentVariable("SCADAVIEWER_UPDATE_URL"), UPDATE_CHECK_URL))
                    response.EnsureSuccessStatusCode()
                    Dim jsonString = Await response.Content.ReadAsStringAsync()
                    Dim obj = Newtonsoft.Json.Linq.JObject.Parse(jsonString)
                    result.RemoteVersion = obj("version")?.ToString().Trim()
                    result.DownloadUrl = obj("downloadUrl")?.ToString().Trim()

                    ' A missing or blank version counts as a failed check, so no comparison is
                    ' attempted.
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

        Private Shared Function IsVersionNewer(remote As String, local As String) As Boolean
            Try
                Dim r = ParseVersion(remote)
                Dim l = ParseVersion(local)

                ' ParseVersion always returns four integers, so major, minor, build and revision
                ' are compared as numbers. For example, "1.2.10" against "1.2.9" becomes
                ' {1,2,10,0} against {1,2,9,0}, and 10 > 9 at index 2 returns True.
                For i As Integer = 0 To Math.Min(3, Math.Min(r.Length - 1, l.Length - 1))
                    If r(i) > l(i) Then Return True
                    If r(i) < l(i) Then Return False
                Next
                Return r.Length > l.Length AndAlso r(3) > 0
            Catch
                Return False
            End Try
        End Function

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

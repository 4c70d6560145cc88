Imports System.Diagnostics
Imports System.IO
Imports System.Net.Http

Namespace Classes
Public Class UpdateInstaller

    ''' <summary>
    ''' Outcome of a download. LocalFilePath is set to the requested destination even when Success
    ''' is False, and ErrorMessage is filled only on failure.
    ''' </summary>
    Public Class DownloadResult
        Public Property Success As Boolean
        Public Property LocalFilePath As String
        Public Property ErrorMessage As String
    End Class

    Public Shared Function GetInstallerFileName(downloadUrl As String) As String
        Try
            Dim parsedUri As New Uri(downloadUrl)
            Dim fileName As String = Path.GetFileName(parsedUri.LocalPath)
            If Not String.IsNullOrWhiteSpace(fileName) Then
                Return fileName
            End If
        Catch
        End Try

        Return "ScadaViewer_Setup.msi"
    End Function

    ''' <summary>
    ''' Two URLs with the same file name map to the same temp path, so a later download overwrites
    ''' the earlier file.
    ''' </summary>
    Public Shared Function GetInstallerTempPath(downloadUrl As String) As String
        Return Path.Combine(Path.GetTempPath(), GetInstallerFileName(downloadUrl))
    End Function

    ''' <summary>
    ''' Failures are reported through the returned result rather than thrown.
    ''' </summary>
    Public Shared Async Function DownloadUpdateAsync(downloadUrl As String, destinationPath As String) As Task(Of DownloadResult)
        Dim result As New DownloadResult() With {
            .Success = False,
            .LocalFilePath = destinationPath
        }

        If String.IsNullOrWhiteSpace(downloadUrl) Then
            result.ErrorMessage = "URL di download non valido."
            Return result
        End If

        Try
            Dim dirPath = Path.GetDirectoryName(destinationPath)
            If Not String.IsNullOrEmpty(dirPath) AndAlso Not Directory.Exists(dirPath) Then
                Directory.CreateDirectory(dirPath)
            End If

            Using client As New HttpClient()
                ' The whole body is streamed within this one request, and HttpClient's default of
                ' 100 seconds could cut off a large installer.
                client.Timeout = TimeSpan.FromMinutes(30)

                ' ResponseHeadersRead returns once the headers arrive, so the body is copied to
                ' disk as it streams instead of being buffered in memory. A non-success status
                ' throws here and lands in the catch.
                Using response = Await client.GetAsync(downloadUrl, HttpCompletionOption.ResponseHeadersRead)
                    response.EnsureSuccessStatusCode()

                    Using responseStream = Await response.Content.ReadAsStreamAsync()
                        ' FileMode.Create truncates any existing file at this path.
                        Using outputStream As New FileStream(destinationPath, FileMode.Create, FileAccess.Write, FileShare.None)
                            Await responseStream.CopyToAsync(outputStream)
                        End Using
                    End Using
                End Using
            End Using

            ' A successful response with an empty body still counts as a failure.
            If Not File.Exists(destinationPath) OrElse New FileInfo(destinationPath).Length = 0 Then
                result.ErrorMessage = "Il file scaricato è vuoto o non disponibile."
                Return result
            End If

            result.Success = True
        Catch ex As Exception
            result.ErrorMessage = ex.Message

            If DebugLogger.Enabled Then
                DebugLogger.WriteLog(
                    "UpdateInstaller.DownloadUpdateAsync",
                    "Errore download aggiornamento",
                    New Dictionary(Of String, Object) From {
                        {"url", downloadUrl},
                        {"destination", destinationPath},
                        {"error", ex.Message}
                    },
                    "debug-session",
                    "run1",
                    ""
                )
            End If

            ' Removes any partially written file so it is not launched later. A failed delete is
            ' ignored so the original error message is kept.
            Try
                If File.Exists(destinationPath) Then
                    File.Delete(destinationPath)
                End If
            Catch
            End Try
        End Try

        Return result
    End Function

    ''' <summary>
    ''' True means only that the start was requested, not that installation succeeded. Exceptions
    ''' from Process.Start reach the caller.
    ''' </summary>
    Public Shared Function LaunchInstaller(msiPath As String) As Boolean
        If String.IsNullOrWhiteSpace(msiPath) OrElse Not File.Exists(msiPath) Then
            Return False
        End If

        ' UseShellExecute lets the shell open the .msi through its registered handler, since it is
        ' not itself an executable.
        Process.Start(New ProcessStartInfo() With {
            .FileName = msiPath,
            .UseShellExecute = True
        })

        Return True
    End Function

End Class
End Namespace

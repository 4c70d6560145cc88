Imports System.Net.Sockets

''' <summary>
''' Il server di aggiornamento sostitutivo (stubs/update-server.sh) su 127.0.0.1, con l'indirizzo
''' passato a UpdateChecker da SCADAVIEWER_UPDATE_URL.
''' </summary>
Public Class UpdateServerFixture
    Implements IDisposable

    Public ReadOnly Folder As String = NewFolder()
    Public ReadOnly BaseUrl As String
    Private ReadOnly server As Process

    Public Sub New()
        ' Port 0 makes the system choose a free port, which is read and then released so that the
        ' stub script can bind it.
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        BaseUrl = $"http://127.0.0.1:{port}/"
        ' UseShellExecute has to be False for standard error to be redirected.
        server = Process.Start(New ProcessStartInfo("bash", $"""{Path.Combine(RepositoryRoot(), "stubs", "update-server.sh")}"" ""{Folder}"" {port}") With {.UseShellExecute = False, .RedirectStandardError = True})
        ' Set process-wide, so that UpdateChecker calls in this process are pointed at the stub's
        ' release.json.
        Environment.SetEnvironmentVariable("SCADAVIEWER_UPDATE_URL", BaseUrl & "release.json")

        ' Polls up to 50 times, 100 ms apart, until a connection succeeds; if none does, the
        ' constructor still returns.
        For attempt = 1 To 50
            Try
                Using New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Cleared so that tests in other classes no longer reach the stub.
        Environment.SetEnvironmentVariable("SCADAVIEWER_UPDATE_URL", Nothing)
        server.Kill()
    End Sub
End Class

''' <summary>
''' Every test here shares one server and one folder. Publish overwrites the same release.json each
''' time, which works because tests are not run in parallel.
''' </summary>
Public Class UpdateTests
    Implements IClassFixture(Of UpdateServerFixture)

    Private ReadOnly server As UpdateServerFixture

    Public Sub New(fixture As UpdateServerFixture)
        server = fixture
    End Sub

    Private Sub Publish(json As String)
        File.WriteAllText(Path.Combine(server.Folder, "release.json"), json)
    End Sub

    <Fact>
    Public Async Function NewerRemoteVersionIsAnUpdateAndTheSameVersionIsNot() As Task
        ' 99.0.0 is expected to be newer than the running version, so the check should report an
        ' update along with the published download link.
        Publish($"{{""version"": ""99.0.0"", ""downloadUrl"": ""{server.BaseUrl}ScadaViewer_Setup.msi""}}")
        Dim newer = Await UpdateChecker.CheckForUpdatesAsync()
        Assert.True(newer.Success)
        Assert.True(newer.UpdateAvailable)
        Assert.Equal(server.BaseUrl & "ScadaViewer_Setup.msi", newer.DownloadUrl)

        ' The same version without a downloadUrl must still be a successful check that finds no
        ' update.
        Publish($"{{""version"": ""{VersionInfo.ApplicationVersion}""}}")
        Dim same = Await UpdateChecker.CheckForUpdatesAsync()
        Assert.True(same.Success)
        Assert.False(same.UpdateAvailable)
    End Function

    <Fact>
    Public Async Function ReleaseWithoutVersionIsAFailedCheck() As Task
        Publish("{""downloadUrl"": ""x""}")
        Assert.False((Await UpdateChecker.CheckForUpdatesAsync()).Success)
    End Function

    <Fact>
    Public Async Function DownloadWritesTheInstallerFile() As Task
        File.WriteAllText(Path.Combine(server.Folder, "ScadaViewer_Setup.msi"), "installer")
        Dim url = server.BaseUrl & "ScadaViewer_Setup.msi"
        ' The file name comes from GetInstallerFileName applied to the URL and is placed inside a
        ' fresh folder.
        Dim target = Path.Combine(NewFolder(), UpdateInstaller.GetInstallerFileName(url))

        Dim result = Await UpdateInstaller.DownloadUpdateAsync(url, target)

        Assert.True(result.Success)
        Assert.Equal("installer", File.ReadAllText(target))
    End Function
End Class

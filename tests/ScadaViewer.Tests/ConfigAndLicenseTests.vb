''' <summary>
''' Checks that settings written by MainForm come back through ConfigManager, that the settings
''' dialog keeps the encoding it was opened with, that a missing config file yields defaults, and
''' that license verification refuses keys. Tests that delete config.xml first start from a fresh
''' file, so earlier runs cannot leak values into them.
''' </summary>
Public Class ConfigAndLicenseTests

    <Fact>
    Public Sub SettingsSavedByMainFormComeBackOnNextLoad()
        File.Delete(PathHelper.GetApplicationDataPath("config.xml"))
        ' La cartella Live scelta in Impostazioni; la finestra non è in modalità Live.
        Dim manager As New ConfigManager()
        Dim settings = manager.LoadConfig()
        ' The Live folder is saved by the manager before the form saves, so the test shows
        ' SaveSettings keeps it while writing geometry and dark mode.
        settings.LiveModeSettings = New LiveModeSettings() With {.LiveFolderPath = "/dati/live"}
        manager.SaveConfig(settings)
        Using form = NewMainForm()
            ' Width and height are different numbers, so swapping them would fail the test.
            form.Size = New Drawing.Size(1111, 777)
            SetPrivate(form, "isDarkMode", True)
            CallPrivate(form, "SaveSettings")
        End Using

        Dim config = New ConfigManager().LoadConfig()
        Assert.Equal(1111, config.WindowGeometry.Width)
        Assert.Equal(777, config.WindowGeometry.Height)
        Assert.True(config.DarkMode)
        Assert.Equal("/dati/live", config.LiveModeSettings.LiveFolderPath)
    End Sub

    <Fact>
    Public Sub SettingsDialogAppliesTheEncodingItWasOpenedWith()
        Using dialog As New ExtraFunctionsForm()
            dialog.CurrentEncoding = "latin1"
            ' Load runs before Apply, as it does when the dialog is shown, so the controls take
            ' the encoding before Apply reads it back.
            CallPrivate(dialog, "ExtraFunctionsForm_Load", dialog, EventArgs.Empty)
            CallPrivate(dialog, "BtnApply_Click", Nothing, EventArgs.Empty)
            Assert.Equal("latin1", dialog.CurrentEncoding)
        End Using
    End Sub

    <Fact>
    Public Sub MissingConfigFileGivesDefaults()
        File.Delete(PathHelper.GetApplicationDataPath("config.xml"))
        Dim config = New ConfigManager().LoadConfig()
        ' Defaults are Italian, demo mode unused and an empty license key.
        Assert.Equal("it", config.Language)
        Assert.False(config.DemoModeUsed)
        Assert.True(String.IsNullOrEmpty(config.LicenseKey))
    End Sub

    <Theory>
    <InlineData("chiave-inventata")>
    <InlineData("QUJDREVGR0hJSktMTU5PUFFSU1RVVldYWVphYmNkZWZnaGlqa2xtbm9wcXJzdHV2")>
    <InlineData("gAAAAABkAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA")>
    Public Sub LicenceRefusesKeyNotIssuedForThisMachine(key As String)
        ' Each key must be refused with a non-empty error message.
        Dim result = New LicenseManager().VerifyLicense(key)
        Assert.False(result.IsValid)
        Assert.False(String.IsNullOrEmpty(result.ErrorMessage))
    End Sub
End Class

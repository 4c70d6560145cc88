' Dialog for licensing the viewer: it shows a hardware code taken from LicenseManager, lets the
' user copy it or send it in an activation request email, checks a pasted license key, or starts a
' one-time demo recorded through ConfigManager. The caller sets LicenseManager and ConfigManager
' before showing the form, because Load reads them. After the form closes with DialogResult.OK,
' the caller reads LicenseKey (a key passed the check) or IsDemoMode (the demo was chosen). Both
' managers may be Nothing. Without LicenseManager there is no hardware code and no key can be
' checked. Without ConfigManager the demo is granted but not recorded.
Imports System.Text
Imports ScadaViewer.Classes

Public Class LicenseForm
    Private _LicenseManager As Classes.LicenseManager
    Private _ConfigManager As Classes.ConfigManager
    ''' <summary>
    ''' Stays empty until a key passes the check, and then holds the cleaned key rather than the raw
    ''' text box contents.
    ''' </summary>
    Private _LicenseKey As String = ""
    ''' <summary>
    ''' Becomes True only on the demo path, so after OK the caller can tell a demo start from a
    ''' licensed start.
    ''' </summary>
    Private _IsDemoMode As Boolean = False

    Public Property LicenseManager As Classes.LicenseManager
        Get
            Return _LicenseManager
        End Get
        Set(value As Classes.LicenseManager)
            _LicenseManager = value
        End Set
    End Property

    Public Property ConfigManager As Classes.ConfigManager
        Get
            Return _ConfigManager
        End Get
        Set(value As Classes.ConfigManager)
            _ConfigManager = value
        End Set
    End Property

    Public Property LicenseKey As String
        Get
            Return _LicenseKey
        End Get
        Set(value As String)
            _LicenseKey = value
        End Set
    End Property

    Public Property IsDemoMode As Boolean
        Get
            Return _IsDemoMode
        End Get
        Set(value As Boolean)
            _IsDemoMode = value
        End Set
    End Property

    ''' <summary>
    ''' Localization runs first so that the "demo used" caption set below replaces the default demo
    ''' caption that ApplyLocalization assigns.
    ''' </summary>
    Private Sub LicenseForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ApplyLocalization()

        If LicenseManager IsNot Nothing Then
            txtHardwareCode.Text = LicenseManager.GenerateHardwareCode()
        End If

        ' The config is reloaded on every open, so a demo already used disables the button and
        ' shows the notice each time the dialog appears.
        If ConfigManager IsNot Nothing AndAlso ConfigManager.LoadConfig().DemoModeUsed Then
            btnDemo.Enabled = False
            btnDemo.Text = LanguageManager.GetString("LicenseForm.btnDemoUsed")
            MessageBox.Show(LanguageManager.GetString("Msg.DemoAlreadyUsed"), LanguageManager.GetString("Msg.DemoAlreadyUsedTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub ApplyLocalization()
        Me.Text = LanguageManager.GetString("LicenseForm.Title")
        lblHardwareCode.Text = LanguageManager.GetString("LicenseForm.lblHardwareCode")
        btnCopyCode.Text = LanguageManager.GetString("LicenseForm.btnCopyCode")
        groupBoxRequest.Text = LanguageManager.GetString("LicenseForm.groupBoxRequest")
        lblCompany.Text = LanguageManager.GetString("LicenseForm.lblCompany")
        lblName.Text = LanguageManager.GetString("LicenseForm.lblName")
        lblEmail.Text = LanguageManager.GetString("LicenseForm.lblEmail")
        btnSendRequest.Text = LanguageManager.GetString("LicenseForm.btnSendRequest")
        groupBoxLicense.Text = LanguageManager.GetString("LicenseForm.groupBoxLicense")
        lblLicenseKey.Text = LanguageManager.GetString("LicenseForm.lblLicenseKey")
        btnVerifyLicense.Text = LanguageManager.GetString("LicenseForm.btnVerifyLicense")
        btnDemo.Text = LanguageManager.GetString("LicenseForm.btnDemo")
    End Sub

    Private Sub BtnCopyCode_Click(sender As Object, e As EventArgs) Handles btnCopyCode.Click
        ' The code is empty when no LicenseManager was supplied, and Clipboard.SetText throws on
        ' an empty string, so the copy is skipped.
        If String.IsNullOrEmpty(txtHardwareCode.Text) Then Return
        Clipboard.SetText(txtHardwareCode.Text)
        MessageBox.Show(LanguageManager.GetString("Msg.HardwareCodeCopied"), LanguageManager.GetString("Msg.Info"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub BtnSendRequest_Click(sender As Object, e As EventArgs) Handles btnSendRequest.Click
        ' Only a blank address is rejected here; name and company may be left empty and are sent
        ' as they are.
        If String.IsNullOrWhiteSpace(txtEmail.Text) Then
            MessageBox.Show(LanguageManager.GetString("Msg.EnterValidEmail"), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            Dim computerName As String = Environment.MachineName
            Dim sb As New StringBuilder()
            sb.AppendLine("Richiesta Attivazione ScadaViewer")
            sb.AppendLine()
            sb.AppendLine("Codice Hardware: " & txtHardwareCode.Text)
            sb.AppendLine("Email: " & txtEmail.Text)
            sb.AppendLine("Nome: " & txtName.Text)
            sb.AppendLine("Azienda: " & txtCompany.Text)
            sb.AppendLine("Nome Computer: " & computerName)

            Dim supportEmail As String = "supporto@vendor.example"
            Dim subject As String = "Richiesta Attivazione ScadaViewer"
            Dim body As String = sb.ToString()

            ' Each part is percent-encoded, so the body's line breaks become %0D%0A and user text
            ' such as "A&B" becomes "A%26B" instead of splitting the query string.
            Dim mailtoLink As String = $"mailto:{Uri.EscapeDataString(supportEmail)}?subject={Uri.EscapeDataString(subject)}&body={Uri.EscapeDataString(body)}"

            ' UseShellExecute lets the shell pass the mailto URI to the default mail handler; if
            ' no handler is registered, Process.Start throws and the catch below reports the
            ' error.
            Process.Start(New ProcessStartInfo With {
                .FileName = mailtoLink,
                .UseShellExecute = True
            })
            MessageBox.Show(LanguageManager.GetString("Msg.EmailOpened"), LanguageManager.GetString("Msg.ActivationRequest"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(LanguageManager.GetString("Msg.EmailError", ex.Message), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnVerifyLicense_Click(sender As Object, e As EventArgs) Handles btnVerifyLicense.Click
        If String.IsNullOrWhiteSpace(txtLicenseKey.Text) Then
            MessageBox.Show(LanguageManager.GetString("Msg.EnterLicenseKey"), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If LicenseManager Is Nothing Then
            MessageBox.Show(LanguageManager.GetString("Msg.LicenseManagerError"), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Try
            ' The key is trimmed, then spaces, line breaks and tabs are removed, so a key pasted
            ' as "AB CD" over two lines followed by "EF" is checked as "ABCDEF".
            Dim keyToVerify As String = txtLicenseKey.Text.Trim()

            keyToVerify = keyToVerify.Replace(" ", "").Replace(vbCrLf, "").Replace(vbLf, "").Replace(vbCr, "").Replace(vbTab, "")

            If String.IsNullOrEmpty(keyToVerify) Then
                MessageBox.Show(LanguageManager.GetString("Msg.InvalidKeyFormat"), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' The result is a pair: Item1 says whether the key is valid and Item2 holds the
            ' message shown when it is not.
            Dim verificationResult = LicenseManager.VerifyLicense(keyToVerify)

            If verificationResult.Item1 Then
                ' The cleaned key is stored before closing, so the caller receives the same string
                ' that passed the check.
                LicenseKey = keyToVerify
                MessageBox.Show(LanguageManager.GetString("Msg.LicenseVerified"), LanguageManager.GetString("Msg.LicenseValidTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                ' The form stays open so the user can correct the key and try again.
                MessageBox.Show(verificationResult.Item2, LanguageManager.GetString("Msg.LicenseInvalidTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            ' The exception text is passed to the localized message as its format argument.
            MessageBox.Show(LanguageManager.GetString("Msg.VerifyError", ex.Message), LanguageManager.GetString("Msg.Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs)

        ' Cancel leaves LicenseKey empty and IsDemoMode False, so the caller gets neither a
        ' license nor a demo.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub BtnDemo_Click(sender As Object, e As EventArgs) Handles btnDemo.Click
        ' The flag is checked again here, not only in Load, because the button could still be
        ' clicked if the config changed after the form opened.
        If ConfigManager IsNot Nothing Then
            Dim config = ConfigManager.LoadConfig()
            If config.DemoModeUsed Then
                MessageBox.Show(LanguageManager.GetString("Msg.DemoOnceOnly"), LanguageManager.GetString("Msg.DemoAlreadyUsedTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            ' The demo is marked as used and saved before the form closes, so closing and
            ' reopening the dialog cannot grant a second demo.
            config.DemoModeUsed = True
            ConfigManager.SaveConfig(config)
        End If

        IsDemoMode = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class

Imports ScadaViewer.Classes
''' <summary>
''' Form modale professionale per visualizzare il progresso dell'importazione dati.
''' </summary>
Public Class ImportProgressForm

    Private _isCancelled As Boolean = False
    ''' <summary>
    ''' Until AllowClose is called or the user cancels, any user-initiated close is refused and
    ''' turned into a cancel request.
    ''' </summary>
    Private _allowClose As Boolean = False
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' Ottiene o imposta il valore del progresso (0-100).
    ''' </summary>
    Public Property ProgressValue As Integer
        Get
            Return progressBar.Value
        End Get
        Set(value As Integer)
            ' From a worker thread the call is marshalled synchronously to the UI thread, which
            ' re-enters this setter.
            If Me.InvokeRequired Then
                Me.Invoke(New Action(Of Integer)(Sub(v As Integer)
                                                     Me.ProgressValue = v
                                                 End Sub), value)
            Else
                ' The bar is clamped to 0-100 but the label shows the raw value: 120 fills the bar
                ' and reads "120%".
                progressBar.Value = Math.Max(0, Math.Min(100, value))
                lblPercent.Text = $"{value}%"
            End If
        End Set
    End Property

    ''' <summary>
    ''' Ottiene o imposta il testo di stato mostrato nella form.
    ''' </summary>
    Public Property StatusText As String
        Get
            Return lblStatus.Text
        End Get
        Set(value As String)
            If Me.InvokeRequired Then
                Me.Invoke(New Action(Of String)(Sub(v As String)
                                                    Me.StatusText = v
                                                End Sub), value)
            Else
                lblStatus.Text = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Ottiene se l'operazione di importazione è stata annullata dall'utente.
    ''' </summary>
    Public ReadOnly Property IsCancelled As Boolean
        Get
            Return _isCancelled
        End Get
    End Property

    ''' <summary>
    ''' Inizializza una nuova istanza della classe ImportProgressForm.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf ImportProgressForm_Load
        ' Configurazione form
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' Manual so the Location set by CenterOnParent is kept.
        Me.StartPosition = FormStartPosition.Manual
        Me.ShowInTaskbar = False
        Me.ControlBox = True
    End Sub

    ''' <summary>
    ''' Centra la form rispetto al form parent specificato.
    ''' </summary>
    ''' <param name="parentForm">Il form parent rispetto a cui centrare.</param>
    Public Sub CenterOnParent(parentForm As Form)
        If parentForm IsNot Nothing AndAlso Not parentForm.IsDisposed Then
            Dim parentLocation As Point = parentForm.Location
            Dim parentSize As Size = parentForm.Size
            Dim formSize As Size = Me.Size

            ' Uses outer sizes; a parent at X 100 and 800 wide with a form 500 wide gives x = 100
            ' + 300 \ 2 = 250.
            Dim x As Integer = parentLocation.X + (parentSize.Width - formSize.Width) \ 2
            Dim y As Integer = parentLocation.Y + (parentSize.Height - formSize.Height) \ 2

            Me.Location = New Point(x, y)
        End If
    End Sub

    ''' <summary>
    ''' Override per gestire la chiusura manuale della form.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If _allowClose OrElse _isCancelled Then
            MyBase.OnFormClosing(e)
            Return
        End If

        ' Se l'utente cerca di chiudere (es. ALT+F4) durante l'operazione
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            ' The handler does not use sender or arguments, so Nothing is passed.
            BtnCancel_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Permette la chiusura della form.
    ''' </summary>
    Public Sub AllowClose()
        _allowClose = True
    End Sub

    Private Sub ImportProgressForm_Load(sender As Object, e As EventArgs)
        Me.Text = LanguageManager.GetString("ImportProgressForm.Title")
        Me.lblStatus.Text = LanguageManager.GetString("ImportProgressForm.lblStatus")
        Me.btnCancel.Text = LanguageManager.GetString("ImportProgressForm.btnCancel")
    End Sub

    ''' <summary>
    ''' Gestisce il click sul pulsante Annulla.
    ''' </summary>
    Private Sub BtnCancel_Click(sender As Object, e As EventArgs)
        ' Only a request: the form stays open, and the importing code must poll IsCancelled, then
        ' close it.
        _isCancelled = True
        btnCancel.Enabled = False
        Me.btnCancel.Text = LanguageManager.GetString("ImportProgressForm.btnCancelling")
        StatusText = LanguageManager.GetString("ImportProgressForm.lblCancelling")
        ' NON chiudo la form qui, verrà chiusa dal codice di importazione dopo la pulizia
    End Sub

    ''' <summary>
    ''' Resetta la form per una nuova operazione.
    ''' </summary>
    Public Sub Reset()
        ' Clears both flags so a reused form blocks user closing again; it touches controls
        ' directly, so call it on the UI thread.
        _isCancelled = False
        _allowClose = False
        ProgressValue = 0
        StatusText = LanguageManager.GetString("ImportProgressForm.lblStatus")
        btnCancel.Enabled = True
        Me.btnCancel.Text = LanguageManager.GetString("ImportProgressForm.btnCancel")
    End Sub
End Class

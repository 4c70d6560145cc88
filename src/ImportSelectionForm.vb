Imports System.Drawing.Drawing2D
Imports ScadaViewer.Classes

''' <summary>
''' Form modale professionale e compatibile per selezionare tra importa file o cartella con icone native.
''' </summary>
Public Class ImportSelectionForm

    ''' <summary>
    ''' Stays Cancel unless a button is clicked, so SelectedOption is Nothing when the dialog ends
    ''' any other way.
    ''' </summary>
    Private result As DialogResult = DialogResult.Cancel
    Private fileIconBitmap As Bitmap = Nothing
    Private folderIconBitmap As Bitmap = Nothing
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' Ottiene l'opzione selezionata: "File" o "Folder".
    ''' </summary>
    Public ReadOnly Property SelectedOption As String
        Get
            ' Yes means File and No means Folder; callers can test either SelectedOption or the
            ' returned DialogResult.
            If result = DialogResult.Yes Then Return "File"
            If result = DialogResult.No Then Return "Folder"
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Inizializza una nuova istanza della classe ImportSelectionForm.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Wired here rather than with Handles; Load replaces the designer's default texts with the
        ' language lookup.
        AddHandler Me.Load, AddressOf ImportSelectionForm_Load

        ' Configurazione form
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        ' Removes the title-bar buttons, leaving the two choice buttons as the way to answer.
        Me.ControlBox = False
    End Sub

    Private Sub ImportSelectionForm_Load(sender As Object, e As EventArgs)
        Me.Text = LanguageManager.GetString("ImportSelectionForm.Title")
        Me.lblTitle.Text = LanguageManager.GetString("ImportSelectionForm.lblTitle")
        Me.btnFile.Text = LanguageManager.GetString("ImportSelectionForm.btnFile")
        Me.btnFolder.Text = LanguageManager.GetString("ImportSelectionForm.btnFolder")
    End Sub

    ''' <summary>
    ''' Gestisce il click sul pulsante File.
    ''' </summary>
    Private Sub BtnFile_Click(sender As Object, e As EventArgs)
        ' Kept in step with DialogResult so SelectedOption reports the same choice after the form
        ' closes.
        result = DialogResult.Yes
        Me.DialogResult = DialogResult.Yes
        Me.Close()
    End Sub

    ''' <summary>
    ''' Gestisce il click sul pulsante Cartella.
    ''' </summary>
    Private Sub BtnFolder_Click(sender As Object, e As EventArgs)
        result = DialogResult.No
        Me.DialogResult = DialogResult.No
        Me.Close()
    End Sub

    ''' <summary>
    ''' Crea un'icona grafica realistica per file disegnando un documento stilizzato.
    ''' </summary>
    ''' <returns>Bitmap con icona di file realistica.</returns>
    Private Function CreateFileIcon() As Bitmap
        Dim iconSize As Integer = 48
        ' The coordinates below assume 48x48; the caller owns the bitmap and must dispose it,
        ' which Dispose does for the stored copy.
        Dim icon As Bitmap = New Bitmap(iconSize, iconSize)
        Using g As Graphics = Graphics.FromImage(icon)
            g.SmoothingMode = SmoothingMode.AntiAlias

            ' Corpo del documento (rettangolo principale)
            Using brush As SolidBrush = New SolidBrush(Color.FromArgb(70, 130, 180))
                g.FillRectangle(brush, 8, 4, 32, 40)
            End Using

            ' Bordo del documento
            Using pen As Pen = New Pen(Color.FromArgb(30, 60, 90), 2)
                g.DrawRectangle(pen, 8, 4, 32, 40)
            End Using

            ' Angolo ripiegato (in alto a destra)
            Using brush As SolidBrush = New SolidBrush(Color.FromArgb(50, 100, 150))
                ' A darker 8x8 square over the body's top-right corner, from (32,4) to (40,12),
                ' marks the folded corner.
                Dim cornerPoints() As Point = {
                    New Point(32, 4),
                    New Point(40, 4),
                    New Point(40, 12),
                    New Point(32, 12)
                }
                g.FillPolygon(brush, cornerPoints)
            End Using

            ' Bordo dell'angolo ripiegato
            Using pen As Pen = New Pen(Color.FromArgb(30, 60, 90), 2)
                g.DrawLine(pen, 32, 4, 40, 12)
                g.DrawLine(pen, 40, 4, 40, 12)
            End Using

            ' Linee del testo (per documento realistico)
            Using pen As Pen = New Pen(Color.FromArgb(100, 150, 200), 1.5F)
                ' Three lines of falling length, 24, 20 and 18 pixels, suggest text.
                g.DrawLine(pen, 12, 20, 36, 20)
                g.DrawLine(pen, 12, 26, 32, 26)
                g.DrawLine(pen, 12, 32, 30, 32)
            End Using
        End Using
        Return icon
    End Function

    ''' <summary>
    ''' Crea un'icona grafica realistica per cartella disegnando una cartella stilizzata.
    ''' </summary>
    ''' <returns>Bitmap con icona di cartella realistica.</returns>
    Private Function CreateFolderIcon() As Bitmap
        Dim iconSize As Integer = 48
        Dim icon As Bitmap = New Bitmap(iconSize, iconSize)
        Using g As Graphics = Graphics.FromImage(icon)
            g.SmoothingMode = SmoothingMode.AntiAlias

            ' Colore cartella (giallo-arancio)
            Using brush As SolidBrush = New SolidBrush(Color.FromArgb(255, 200, 100))
                ' Corpo principale della cartella
                g.FillRectangle(brush, 8, 16, 32, 28)

                ' Parte superiore della cartella (con girello)
                Dim folderTop() As Point = {
                    New Point(8, 16),   ' Angolo in alto a sinistra
                    New Point(20, 16),  ' Inizio girello
                    New Point(24, 12),  ' Fine girello (più alto)
                    New Point(40, 12),  ' Angolo in alto a destra del girello
                    New Point(40, 16),  ' Fine girello in basso
                    New Point(8, 16)    ' Nuovamente in alto a sinistra
                }
                ' The tab sits on the body's top edge at y 16, rises from (20,16) to (24,12) and
                ' runs flat to x 40.
                g.FillPolygon(brush, folderTop)
            End Using

            ' Bordo della cartella
            Using pen As Pen = New Pen(Color.FromArgb(200, 150, 50), 2)
                ' Bordo corpo principale
                g.DrawRectangle(pen, 8, 16, 32, 28)

                ' Bordo parte superiore (girello)
                g.DrawLine(pen, 8, 16, 20, 16)
                ' Slope, flat top and right side of the tab, matching the filled polygon's points.
                g.DrawLine(pen, 20, 16, 24, 12)
                g.DrawLine(pen, 24, 12, 40, 12)
                g.DrawLine(pen, 40, 12, 40, 16)
            End Using
        End Using
        Return icon
    End Function
End Class

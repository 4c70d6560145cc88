' Shows a DataTable in a grid, with a localized close button and a title chosen by IsLiveMode at
' load.
Imports ScadaViewer.Classes

Public Class DataTableForm
    ''' <summary>Indica se questa form è in modalità "Live".</summary>
    Public Property IsLiveMode As Boolean = False


    Public Sub New()
        InitializeComponent()
    End Sub


    Public Sub LoadData(data As DataTable)
        ' A null table is ignored, so the grid keeps its previous source.
        If data IsNot Nothing Then
            dataGridView.DataSource = data
        End If
    End Sub


    Private Sub DataTableForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        btnClose.Text = LanguageManager.GetString("DataTableForm.btnClose")

        ' IsLiveMode must be set before the form is shown, because the title is only read here.
        If IsLiveMode Then
            Me.Text = LanguageManager.GetString("DataTableForm.TitleLive")
        Else
            Me.Text = LanguageManager.GetString("DataTableForm.Title")
        End If
    End Sub
    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class

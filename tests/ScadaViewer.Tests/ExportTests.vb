Imports System.Text.RegularExpressions

Public Class ExportTests

    ''' <summary>MainForm con un giorno di dati della cabina CELLA1 nel grafico.</summary>
    Private Shared Function FormWithPlottedDay() As MainForm
        ' SetupGraph must run first so the graph control exists; 60 rows from 08:00 to 08:59 are
        ' loaded straight from the CSV, without the database. The caller owns and disposes the
        ' returned form.
        Dim form = NewMainForm()
        CallPrivate(form, "SetupGraph")
        Dim file = WriteCsv(NewFolder(), "CELLA1_20240315_080000.csv", Rows("CELLA1", #3/15/2024 8:00:00 AM#, 60))
        SetPrivate(form, "currentViewData", CallPrivate(form, "LoadCsvFileDirectly", file))
        SetPrivate(form, "selectedCabina", "CELLA1")
        ' The graph needs a non-zero size before UpdatePlot so there is an area to render.
        CType(GetPrivate(form, "_customGraph"), CustomGraphControl).Size = New Drawing.Size(900, 500)
        CallPrivate(form, "UpdatePlot")
        Return form
    End Function

    <Fact>
    Public Sub PdfExportWritesTitleAndGraphImage()
        Dim pdfPath = Path.Combine(NewFolder(), "grafico.pdf")
        Using form = FormWithPlottedDay()
            CallPrivate(form, "ExportGraphToPdf", pdfPath)
        End Using

        ' Code page 28591 maps each byte to one character, so the binary PDF can be searched as
        ' text.
        Dim text = System.Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(pdfPath))
        Assert.StartsWith("%PDF", text)
        ' The title is built from the cabina and the first and last plotted timestamps.
        Assert.Contains("Grafico Dati SCADA: CELLA1 - Dal 15/03/2024 08:00:00 al 15/03/2024 08:59:00", text)
        Assert.Matches(New Regex("/Subtype\s*/Image"), text)
        ' The PDF must contain an embedded image and an embedded TrueType font.
        Assert.Matches(New Regex("/FontFile2"), text)
    End Sub

    <Fact>
    Public Sub PrintToTheStandInPrinterProducesAPage()
        ' The default printer is expected to write its pages into a PDF folder under the user
        ' profile; counting files first lets a new page be detected.
        Dim outputFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim before = If(Directory.Exists(outputFolder), Directory.GetFiles(outputFolder).Length, 0)
        Using form = FormWithPlottedDay()
            CallPrivate(form, "PrintGraphToDefaultPrinter")
        End Using

        ' Printing finishes asynchronously, so the folder is polled every 500 ms for up to 60
        ' seconds.
        Dim deadline = DateTime.Now.AddSeconds(60)
        While (Not Directory.Exists(outputFolder) OrElse Directory.GetFiles(outputFolder).Length = before) AndAlso DateTime.Now < deadline
            Threading.Thread.Sleep(500)
        End While
        Assert.True(Directory.GetFiles(outputFolder).Length > before, "nessuna pagina in " & outputFolder)
    End Sub
End Class

''' <summary>
''' Imports two one-minute CSV files for cabina CELLA1, with 30 rows from 8:00 and 30 rows from
''' 9:00. It then runs the form's private graph setup and show-all handler through reflection and
''' inspects the graph control they fill. The checks expect six flat curves of 60 points each, one
''' file guide and one gap region where the second file begins, and one curve fewer once a checkbox
''' is cleared.
''' </summary>
Public Class GraphTests

    <Fact>
    Public Sub PlotDrawsCurvesFileGuideGapAndHidesUncheckedCurve()
        ' Emptied first so that show-all sees only the 60 rows imported here.
        EmptyDatabase()
        Dim folder = NewFolder()
        WriteCsv(folder, "CELLA1_20240315_080000.csv", Rows("CELLA1", #3/15/2024 8:00:00 AM#, 30))
        WriteCsv(folder, "CELLA1_20240315_090000.csv", Rows("CELLA1", #3/15/2024 9:00:00 AM#, 30))
        Dim importer As New CsvImporter()
        importer.ImportFolder(folder, "cp1252", Nothing)

        Using form = NewMainForm()
            CallPrivate(form, "SetupGraph")
            CallPrivate(form, "SetupEvents")
            SetPrivate(form, "selectedCabina", "CELLA1")
            CallPrivate(form, "BtnShowAll_Click", Nothing, EventArgs.Empty)
            Dim graph = CType(GetPrivate(form, "_customGraph"), CustomGraphControl)

            ' I valori delle righe di prova (Rows) colonna per colonna, a x = 0 … 59.
            Dim curves As New Dictionary(Of String, Single) From {
                {"Temp. Rilevata", 21.5F}, {"Umidità Rilevata", 55}, {"Temp. Set", 22},
                {"Umidità Set", 50}, {"Arresto", 0}, {"Marcia", 1}}
            Assert.Equal(curves.Keys.OrderBy(Function(n) n), graph.GetCurveNames().OrderBy(Function(n) n))
            For Each curve In curves
                Assert.Equal(Enumerable.Range(0, 60).Select(Function(x) New Drawing.PointF(x, curve.Value)), graph.GetCurve(curve.Key).Points)
            Next

            ' Il secondo file comincia alla riga 30, dopo 31 minuti senza dati (soglia 5 minuti).
            Dim fileGuides = CType(GetPrivate(graph, "fileGuides"), List(Of CustomGraphControl.GuideLine))
            Assert.Equal({30.0}, fileGuides.Select(Function(g) g.X))
            Dim gap = Assert.Single(CType(GetPrivate(graph, "gapRegions"), List(Of CustomGraphControl.GapRegion)))
            ' The first file's last row sits at x 29 (8:29) and the second file's first row at x
            ' 30 (9:00), 31 minutes later.
            Assert.Equal({29.0, 30.0}, {gap.XStart, gap.XEnd})
            Assert.Equal(TimeSpan.FromMinutes(31), gap.Duration)

            CType(GetPrivate(form, "_chkUmidSet"), CheckBox).Checked = False
            Assert.Null(graph.GetCurve("Umidità Set"))
            Assert.Equal(5, graph.GetCurveNames().Count())
        End Using
    End Sub
End Class

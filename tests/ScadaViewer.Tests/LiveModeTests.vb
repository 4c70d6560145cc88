''' <summary>
''' Exercises the form's live mode through reflection. LoadCsvFileDirectly turns one CSV file into a
''' DataTable with cabina, timestamp, temp_ril and filename columns. RefreshLiveFileMetadata
''' followed by PopulateLiveDateSelector turns a list of file names into the date choices for one
''' cabina.
''' </summary>
Public Class LiveModeTests

    <Fact>
    Public Sub LiveFileIsReadIntoPlotRowsWithCabinaFromItsName()
        ' The rows say "Cabina 7" but the file is named CELLA2, and the cabina column is expected
        ' to take the prefix of the file name.
        Dim file = WriteCsv(NewFolder(), "CELLA2_20240315_080000.csv", Rows("Cabina 7", #3/15/2024 8:00:00 AM#, 3))
        Using form = NewMainForm()
            Dim table = CType(CallPrivate(form, "LoadCsvFileDirectly", file), DataTable)

            Assert.Equal(3, table.Rows.Count)
            Assert.Equal("CELLA2", table.Rows(0)("cabina"))
            ' Row index 2 is start plus two minutes, returned as yyyy-MM-dd HH:mm:ss text.
            Assert.Equal("2024-03-15 08:02:00", table.Rows(2)("timestamp"))
            Assert.Equal(21.5, CDbl(table.Rows(0)("temp_ril")))
            Assert.Equal("CELLA2_20240315_080000.csv", table.Rows(0)("filename"))

            ' Su una macchina con un'altra cultura le date con la barra si leggono lo stesso.
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ar-SA")
            Try
                table = CType(CallPrivate(form, "LoadCsvFileDirectly", file), DataTable)
            Finally
                ' Restored in Finally so that the culture change cannot leak into later tests,
                ' which run one at a time.
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Assert.Equal(3, table.Rows.Count)
            Assert.Equal("2024-03-15 08:02:00", table.Rows(2)("timestamp"))
        End Using
    End Sub

    <Fact>
    Public Sub MalformedLiveLinesAreSkippedAndGoodRowsKept()
        ' The second line has day 32, the third has too few fields and the fourth has an empty
        ' temperature; only the first and fourth lines are expected back.
        Dim file = WriteCsv(NewFolder(), "CELLA2_vecchio.csv",
                            "X;15/03/2024;10:00;20,0;50;21;50;0;1",
                            "X;32/03/2024;10:02;20,2;50;21;50;0;1",
                            "X;15/03/2024;10:03",
                            "X;15/03/2024;10:04;;50;21;50;0;1")
        Using form = NewMainForm()
            Dim table = CType(CallPrivate(form, "LoadCsvFileDirectly", file), DataTable)

            Assert.Equal({"2024-03-15 10:00:00", "2024-03-15 10:04:00"}, table.Rows.Cast(Of DataRow)().Select(Function(r) r("timestamp").ToString()))
            Assert.True(IsDBNull(table.Rows(1)("temp_ril")))
        End Using
    End Sub

    <Fact>
    Public Sub StandardNamesOfOneCabinaGiveItsDateList()
        Using form = NewMainForm()
            SetPrivate(form, "liveFiles", New List(Of String) From {
                "/dati/CELLA1_20240316_090000.csv", "/dati/CELLA1_20240315_080000.csv",
                "/dati/CELLA1_copia.csv", "/dati/CELLA2_20240317_070000.csv"})
            CallPrivate(form, "RefreshLiveFileMetadata")
            SetPrivate(form, "selectedCabina", "CELLA1")
            CallPrivate(form, "PopulateLiveDateSelector")

            Dim combo = CType(GetPrivate(form, "_comboDateSelector"), ComboBox)
            ' Only the two standard-named CELLA1 files give dates, listed oldest first. The
            ' Replace calls keep the check independent of the culture's date and time separators.
            Assert.Equal({"15/03/2024 08:00:00", "16/03/2024 09:00:00"}, combo.Items.Cast(Of String)().Select(Function(d) d.Replace("-", "/").Replace(".", ":")))
        End Using
    End Sub
End Class

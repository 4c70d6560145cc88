''' <summary>
''' Exercises CsvImporter against the database that EmptyDatabase prepares, reading results back
''' through that same object. Covers inserted and ignored counts, skipping of malformed lines,
''' several date formats, folder import with progress, cancellation partway through a file, and
''' parsing of live file names.
''' </summary>
Public Class CsvImporterTests

    <Fact>
    Public Sub ImportCountsRowsAndSecondImportIgnoresThem()
        Dim db = EmptyDatabase()
        Dim file = WriteCsv(NewFolder(), "CELLA1_20240315_080000.csv", Rows("CELLA1", #3/15/2024 8:00:00 AM#, 3))
        Dim importer As New CsvImporter()

        Dim first = importer.ImportFile(file, "cp1252", Nothing, Nothing)
        ' Importing the same file again finds every row already stored, so all 3 count as ignored
        ' and none as inserted.
        Dim second = importer.ImportFile(file, "cp1252", Nothing, Nothing)

        Assert.Equal(3, first.Inserted)
        Assert.Equal(0, first.Ignored)
        Assert.Equal(0, second.Inserted)
        Assert.Equal(3, second.Ignored)
        Assert.Equal({"CELLA1"}, db.GetDistinctCabine())
        Dim data = db.LoadData("CELLA1", Nothing, Nothing)
        Assert.Equal("2024-03-15 08:00:00", data.Rows(0)("timestamp"))
        Assert.Equal(21.5, CDbl(data.Rows(0)("temp_ril")))
        ' The filename column holds the bare file name, not the full path.
        Assert.Equal("CELLA1_20240315_080000.csv", data.Rows(0)("filename"))
    End Sub

    <Fact>
    Public Sub MalformedRowsAreSkippedAndOtherDateFormatsRead()
        EmptyDatabase()
        ' Three date forms are read: dd/MM/yyyy, yyyy-MM-dd with seconds, and dd-MM-yyyy. An
        ' unparseable date, a row with only five fields and a line without separators are skipped,
        ' leaving 3 inserted.
        Dim file = WriteCsv(NewFolder(), "misto.csv",
                            "CELLA2;15/03/2024;10:00;20,0;50;21;50;0;1",
                            "CELLA2;2024-03-15;10:01:30;20,1;50;21;50;0;1",
                            "CELLA2;15-03-2024;10:02;20,2;50;21;50;0;1",
                            "CELLA2;non una data;10:03;20,3;50;21;50;0;1",
                            "CELLA2;15/03/2024;10:04;20,4",
                            "riga senza separatori")

        Dim result = New CsvImporter().ImportFile(file, "cp1252", Nothing, Nothing)

        Assert.Equal(3, result.Inserted)
    End Sub

    <Fact>
    Public Sub FolderImportSumsItsFilesAndReportsProgress()
        Dim db = EmptyDatabase()
        Dim folder = NewFolder()
        WriteCsv(folder, "CELLA1_20240315_080000.csv", Rows("CELLA1", #3/15/2024 8:00:00 AM#, 4))
        WriteCsv(folder, "CELLA2_20240316_080000.csv", Rows("CELLA2", #3/16/2024 8:00:00 AM#, 5))
        Dim percents As New List(Of Integer)

        ' The folder total is 4 + 5 = 9, each cabina keeps its own day, and the last progress
        ' report must be 100.
        Dim result = New CsvImporter().ImportFolder(folder, "cp1252", Sub(percent, status) percents.Add(percent))

        Assert.Equal(9, result.Inserted)
        Assert.Equal({"CELLA1", "CELLA2"}, db.GetDistinctCabine())
        Assert.Equal({#3/16/2024#}, db.GetDistinctDates("CELLA2"))
        Assert.Equal(100, percents.Last())
    End Sub

    <Fact>
    Public Sub CancellationEndsTheImportAndTheNextImportStillRuns()
        Dim db = EmptyDatabase()
        Dim file = WriteCsv(NewFolder(), "grande.csv", Rows("CELLA3", #3/15/2024#, 1500))
        Dim importer As New CsvImporter()

        ' The first progress report requests cancellation, so ImportFile throws after storing only
        ' part of the 1500 rows.
        Assert.Throws(Of OperationCanceledException)(Sub() importer.ImportFile(file, "cp1252", Sub(percent, status) importer.RequestCancellation(), Nothing))
        Dim written = db.LoadData("CELLA3", Nothing, Nothing).Rows.Count
        Assert.InRange(written, 1, 1499)

        ' The same importer must run again after the cancellation, and rows already stored are
        ' ignored; for example, with 500 written, 1000 are inserted.
        Dim result = importer.ImportFile(file, "cp1252", Nothing, Nothing)
        Assert.Equal(1500 - written, result.Inserted)
    End Sub

    <Fact>
    Public Sub LiveFileNamesGiveCabinaAndDate()
        Dim importer As New CsvImporter()
        Dim fileDate As DateTime

        ' A standard name is cabina_yyyyMMdd_HHmmss, so 143005 becomes 14:30:05. A non-date suffix
        ' and month 13 are refused.
        Assert.True(importer.TryParseStandardLiveFilename("CELLA1_20240315_143005.csv", fileDate))
        Assert.Equal(#3/15/2024 2:30:05 PM#, fileDate)
        Assert.False(importer.TryParseStandardLiveFilename("CELLA1_vecchio.csv", fileDate))
        Assert.False(importer.TryParseStandardLiveFilename("CELLA1_20241345_143005.csv", fileDate))

        ' The cabina is the text before the underscore, with the folder ignored, and a name with
        ' no underscore is returned as it is.
        Assert.Equal("CELLA1", importer.GetCabinaFromLiveFilename(Path.Combine("dati", "CELLA1_20240315_143005.csv")))
        Assert.Equal("CELLA1", importer.GetCabinaFromLiveFilename("CELLA1_vecchio.csv"))
        Assert.Equal("CELLA1", importer.GetCabinaFromLiveFilename("CELLA1"))
    End Sub
End Class

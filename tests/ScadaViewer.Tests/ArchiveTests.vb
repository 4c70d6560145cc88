Imports Microsoft.Data.Sqlite

Public Class ArchiveTests

    ''' <summary>
    ''' Reads a private field of the form by name and casts it, so a misspelt name or a field that
    ''' is not a ComboBox fails the test here.
    ''' </summary>
    Private Shared Function Combo(form As MainForm, name As String) As ComboBox
        Return CType(GetPrivate(form, name), ComboBox)
    End Function

    ''' <summary>Numero di righe, primo e ultimo timestamp di currentViewData.</summary>
    Private Shared Sub AssertView(form As MainForm, count As Integer, first As String, last As String)
        ' Needs count to be at least 1, because the first and last timestamps are read as Rows(0)
        ' and Rows(count - 1).
        Dim view = CType(GetPrivate(form, "currentViewData"), DataTable)
        Assert.Equal(count, view.Rows.Count)
        Assert.Equal(first, view.Rows(0)("timestamp"))
        Assert.Equal(last, view.Rows(count - 1)("timestamp"))
    End Sub

    <Fact>
    Public Sub SelectorsTimeWindowAndFileFilterBrowseTheArchive()
        ' The archive holds 60 + 60 rows of CELLA1 on 15/03, 90 rows from 10:00 on 16/03 plus one
        ' row at 09:00 on 17/03 (211 in all), and 10 rows of CELLA2.
        EmptyDatabase()
        Dim folder = NewFolder()
        WriteCsv(folder, "CELLA1_20240315_080000.csv", Rows("CELLA1", #3/15/2024 8:00:00 AM#, 60))
        WriteCsv(folder, "CELLA1_20240315_120000.csv", Rows("CELLA1", #3/15/2024 12:00:00 PM#, 60))
        WriteCsv(folder, "CELLA1_20240316_100000.csv", Rows("CELLA1", #3/16/2024 10:00:00 AM#, 90).Concat(Rows("CELLA1", #3/17/2024 9:00:00 AM#, 1)).ToArray())
        WriteCsv(folder, "CELLA2_20240316_080000.csv", Rows("CELLA2", #3/16/2024 8:00:00 AM#, 10))
        Dim importer As New CsvImporter()
        importer.ImportFolder(folder, "cp1252", Nothing)

        Using form = NewMainForm()
            CallPrivate(form, "SetupEvents")
            ' Niente pre-caricamento della cache in un thread in background durante il test.
            SetPrivate(form, "cachePreloadWorker", Nothing)
            ' Filling the cabina selector also selects CELLA1 and loads its newest listed day, the
            ' 16/03 file, which is why the view already holds 90 rows.
            CallPrivate(form, "PopulateCabinaSelector")

            Assert.Equal({"CELLA1", "CELLA2"}, Combo(form, "_comboCabinaSelector").Items.Cast(Of String)())
            ' Il 17/03 ha una sola riga e non è elencato; il primo giorno elencato si carica intero.
            Assert.Equal({#3/16/2024#.ToString("dd/MM/yyyy"), #3/15/2024#.ToString("dd/MM/yyyy")}, Combo(form, "_comboDateSelector").Items.Cast(Of String)())
            AssertView(form, 90, "2024-03-16 10:00:00", "2024-03-16 11:29:00")

            ' At index 0 the window is 60 minutes ending at the last loaded row, 11:29, so it
            ' starts at 10:29; both ends are included, giving 61 one-minute rows.
            Combo(form, "_comboTimeUnit").SelectedIndex = 0
            CallPrivate(form, "BtnTimeApply_Click", Nothing, EventArgs.Empty)
            AssertView(form, 61, "2024-03-16 10:29:00", "2024-03-16 11:29:00")
            ' Nothing lies in the hour before 10:29, so Prev is expected to reach the earlier
            ' data, the 12:00 file of 15/03, and to move the date selector to that day.
            CallPrivate(form, "BtnTimePrev_Click", Nothing, EventArgs.Empty)
            AssertView(form, 60, "2024-03-15 12:00:00", "2024-03-15 12:59:00")
            Assert.Equal(#3/15/2024#.ToString("dd/MM/yyyy"), Combo(form, "_comboDateSelector").SelectedItem)
            ' Next goes back to the same 61-row window as before Prev.
            CallPrivate(form, "BtnTimeNext_Click", Nothing, EventArgs.Empty)
            AssertView(form, 61, "2024-03-16 10:29:00", "2024-03-16 11:29:00")
            ' Show All drops the time window and the day, so the view spans all 211 CELLA1 rows,
            ' including the 17/03 row that the date selector does not list.
            CallPrivate(form, "BtnShowAll_Click", Nothing, EventArgs.Empty)
            AssertView(form, 211, "2024-03-15 08:00:00", "2024-03-17 09:00:00")

            Dim files = Combo(form, "_comboFileSelector")
            Assert.Equal(4, files.Items.Count)
            ' Choosing a file name filters the view down to the 60 rows of that file.
            files.SelectedItem = "CELLA1_20240315_120000.csv"
            AssertView(form, 60, "2024-03-15 12:00:00", "2024-03-15 12:59:00")
        End Using
    End Sub

    <Fact>
    Public Sub FileFilterTakesTheRowsOfEveryNameTheSelectorMerged()
        Dim view As New DataTable()
        view.Columns.Add("filename")
        ' The first three names differ only by a trailing space or by case, and only CELLA1_b.csv
        ' is really different, so selecting the merged name must keep 3 rows.
        For Each name In {"CELLA1_a.csv", "CELLA1_a.csv ", "cella1_A.csv", "CELLA1_b.csv"}
            view.Rows.Add(name)
        Next
        Using form = NewMainForm()
            SetPrivate(form, "currentViewData", view)
            CallPrivate(form, "PopulateFileSelector")
            Combo(form, "_comboFileSelector").SelectedItem = "CELLA1_a.csv"
            Assert.Equal(3, CType(GetPrivate(form, "currentViewData"), DataTable).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub OptimizeRebuildIndexAndClearDatabase()
        Dim db = EmptyDatabase()
        Dim folder = NewFolder()
        WriteCsv(folder, "CELLA1_20240315_080000.csv", Rows("CELLA1", #3/15/2024 8:00:00 AM#, 10))
        WriteCsv(folder, "CELLA1_20240316_080000.csv", Rows("CELLA1", #3/16/2024 8:00:00 AM#, 10))
        Dim importer As New CsvImporter()
        importer.ImportFolder(folder, "cp1252", Nothing)
        Dim dates = {#3/16/2024#, #3/15/2024#}

        ' Optimizing must not lose rows (10 + 10) or dates, which come back newest first.
        db.OptimizeDatabase()
        Assert.Equal(20, db.LoadData("CELLA1", Nothing, Nothing).Rows.Count)
        Assert.Equal(dates, db.GetDistinctDates("CELLA1"))

        ' Un indice rimasto indietro, senza il 16/03. (Con l'indice vuoto del tutto GetDistinctDates
        ' ripiega su dati_scada e dà le stesse date anche senza ricostruzione.)
        Using connection As New SqliteConnection($"Data Source={PathHelper.GetApplicationDataPath("scada_data.db")}")
            connection.Open()
            Using command As New SqliteCommand("DELETE FROM indice_date_cabine WHERE data = @data", connection)
                command.Parameters.AddWithValue("@data", "2024-03-16")
                command.ExecuteNonQuery()
            End Using
        End Using
        ' GetDistinctDates reads the index, so the deleted day vanishes until RebuildIndexTable
        ' recomputes it from the data.
        Assert.Equal({#3/15/2024#}, db.GetDistinctDates("CELLA1"))
        db.RebuildIndexTable()
        Assert.Equal(dates, db.GetDistinctDates("CELLA1"))

        ' After clearing, no cabina is listed, and a load with no cabina or dates returns no rows.
        db.ClearDatabase()
        Assert.Empty(db.GetDistinctCabine())
        Assert.Equal(0, db.LoadData(Nothing, Nothing, Nothing).Rows.Count)
    End Sub
End Class

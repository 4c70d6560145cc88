' Stores and reads timestamped readings per cabina (measured and set temperature and humidity,
' arresto, marcia, source filename) in a SQLite file whose path PathHelper supplies. CreateTable
' has to run first. It builds the dati_scada table and its indexes, deletes repeated (timestamp,
' cabina) rows so a unique index can exist, creates the indice_date_cabine summary table and fills
' that table when it is empty. InsertDataBatch adds rows with INSERT OR IGNORE and then passes the
' range of new ids to UpdateIndexTable, which keeps the lowest and highest id for each (day,
' cabina) pair. LoadData and GetDistinctDates use that summary to narrow their reads, and
' GetDistinctDates falls back to dati_scada when the summary gives nothing. Each method that
' touches the database opens and closes its own connection, or receives one from its caller.
Imports Microsoft.Data.Sqlite

Namespace Classes
''' <summary>
''' Has no instance fields, so all state is in the file named by DbPath and separate instances read
''' and write the same data.
''' </summary>
Public Class DatabaseManager

    ''' <summary>
    ''' Evaluated again on every access. Each connection string in the class is built from it as
    ''' Data Source=&lt;path&gt;, and GetDatabaseSize and OptimizeDatabase check this same path on
    ''' disk.
    ''' </summary>
    Private ReadOnly Property DbPath As String
        Get
            ' Usa PathHelper per ottenere il percorso corretto
            Return PathHelper.GetApplicationDataPath("scada_data.db")
        End Get
    End Property

    ''' <summary>
    ''' Can be called repeatedly. Each CREATE uses IF NOT EXISTS or is wrapped in a Try, so on an
    ''' existing database only the missing objects are added and the duplicate cleanup runs again.
    ''' The other methods assume both tables already exist.
    ''' </summary>
    Public Sub CreateTable()
        ' The connection string sets no Mode, so Microsoft.Data.Sqlite creates the database file
        ' if it does not exist yet.
        Using connection As New SqliteConnection($"Data Source={DbPath}")
            connection.Open()

            ' timestamp is TEXT, so the range filters in LoadData, the LIKE prefix in
            ' GetLastTimestampForDate and every MAX(timestamp) compare strings, which follow time
            ' order only when values start with a yyyy-MM-dd date. AUTOINCREMENT gives ids that
            ' only increase and are never reused, and UpdateIndexTable relies on that for its id
            ' ranges.
            Dim createTableSql As String = "
                    CREATE TABLE IF NOT EXISTS dati_scada (
                        id INTEGER PRIMARY KEY AUTOINCREMENT,
                        timestamp TEXT NOT NULL,
                        cabina TEXT,
                        temp_ril REAL,
                        umid_ril REAL,
                        temp_set REAL,
                        umid_set REAL,
                        arresto REAL,
                        marcia REAL,
                        filename TEXT
                    )"

            ' The table is created before the index statements below, because they need a table to
            ' attach to.
            Using command As New SqliteCommand(createTableSql, connection)
                command.ExecuteNonQuery()
            End Using

            ' Create indexes for better performance
            Dim indexes() As String = {
                "CREATE INDEX IF NOT EXISTS idx_timestamp ON dati_scada(timestamp)",
                "CREATE INDEX IF NOT EXISTS idx_cabina ON dati_scada(cabina)",
                "CREATE INDEX IF NOT EXISTS idx_cabina_timestamp ON dati_scada(cabina, timestamp)",
                "CREATE INDEX IF NOT EXISTS idx_filename ON dati_scada(filename)"
            }

            ' RecreateIndexes holds the same four statements, so a change to this list should be
            ' repeated there.
            For Each indexSql In indexes
                Using command As New SqliteCommand(indexSql, connection)
                    command.ExecuteNonQuery()
                End Using
            Next

            ' Migrate: remove duplicates before creating unique index
            Try
                ' Check for duplicates (only for non-NULL cabina)
                Dim checkDuplicatesSql As String = "
                        SELECT COUNT(*) 
                        FROM (
                            SELECT timestamp, cabina, COUNT(*) as cnt
                            FROM dati_scada
                            WHERE cabina IS NOT NULL
                            GROUP BY timestamp, cabina
                            HAVING cnt > 1
                        )"
                ' The scalar counts duplicated groups, not rows, so three copies of one
                ' (timestamp, cabina) pair count as 1.
                Using command As New SqliteCommand(checkDuplicatesSql, connection)
                    Dim duplicateCount As Long = CLng(command.ExecuteScalar())
                    If duplicateCount > 0 Then
                        ' Remove duplicates keeping the first record (MIN(id))
                        ' Only for non-NULL cabina (NULL values don't violate UNIQUE constraint)
                        Dim removeDuplicatesSql As String = "
                                DELETE FROM dati_scada
                                WHERE id NOT IN (
                                    SELECT MIN(id)
                                    FROM dati_scada
                                    WHERE cabina IS NOT NULL
                                    GROUP BY timestamp, cabina
                                )
                                AND cabina IS NOT NULL"
                        ' Within each group the row with the smallest id is kept and the others
                        ' are deleted; for example ids 5, 9 and 12 sharing one pair leave only 5.
                        ' This delete has to come before the unique index, because CREATE UNIQUE
                        ' INDEX fails while duplicates exist.
                        Using removeCommand As New SqliteCommand(removeDuplicatesSql, connection)
                            removeCommand.ExecuteNonQuery()
                        End Using
                    End If
                End Using
                
                ' Create unique index for migration (only for non-NULL cabina values)
                ' Note: We allow multiple NULL cabina records
                Dim createUniqueIndexSql As String = "CREATE UNIQUE INDEX IF NOT EXISTS idx_unique_timestamp_cabina ON dati_scada(timestamp, cabina)"
                ' Once this index exists, INSERT OR IGNORE in InsertDataBatch skips a row whose
                ' (timestamp, cabina) is already stored, and that row is counted as ignored.
                Using command As New SqliteCommand(createUniqueIndexSql, connection)
                    command.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                ' If index already exists or other constraint, try without IF NOT EXISTS
                Try
                    ' Second attempt without IF NOT EXISTS. Any error here is swallowed and
                    ' CreateTable carries on. Without the index, INSERT OR IGNORE no longer
                    ' rejects repeated pairs, and InsertDataBatch only logs whether the index is
                    ' present.
                    Dim createUniqueIndexSql As String = "CREATE UNIQUE INDEX idx_unique_timestamp_cabina ON dati_scada(timestamp, cabina)"
                    Using command As New SqliteCommand(createUniqueIndexSql, connection)
                        command.ExecuteNonQuery()
                    End Using
                Catch
                    ' Index already exists or constraint violation - ignore
                End Try
            End Try

            ' Create index table for fast date-based lookups
            Dim createIndexTableSql As String = "
                    CREATE TABLE IF NOT EXISTS indice_date_cabine (
                        data TEXT NOT NULL,
                        cabina TEXT NOT NULL,
                        min_id INTEGER NOT NULL,
                        max_id INTEGER NOT NULL,
                        PRIMARY KEY (data, cabina)
                    )"

            ' Holds one row per calendar day and cabina with the lowest and highest dati_scada id
            ' for that pair. The primary key is what lets INSERT OR REPLACE in UpdateIndexTable
            ' overwrite an existing pair instead of adding a second row.
            Using command As New SqliteCommand(createIndexTableSql, connection)
                command.ExecuteNonQuery()
            End Using

            ' Create indexes on indice_date_cabine for fast queries
            Using command As New SqliteCommand("CREATE INDEX IF NOT EXISTS idx_indice_data ON indice_date_cabine(data)", connection)
                command.ExecuteNonQuery()
            End Using
            ' These indexes, together with the one created just before, serve the cabina and date
            ' filters used by LoadData and GetDistinctDates.
            Using command As New SqliteCommand("CREATE INDEX IF NOT EXISTS idx_indice_cabina ON indice_date_cabine(cabina)", connection)
                command.ExecuteNonQuery()
            End Using
            Using command As New SqliteCommand("CREATE INDEX IF NOT EXISTS idx_indice_data_cabina ON indice_date_cabine(data, cabina)", connection)
                command.ExecuteNonQuery()
            End Using

            ' Populate index table if empty (migration for existing databases)
            EnsureIndexTableIsPopulated()
        End Using
    End Sub

    ''' <summary>
    ''' Inserisce un batch di dati nel database, restituisce (insertedCount, ignoredCount)
    ''' </summary>
    Public Function InsertDataBatch(dataRows As List(Of Dictionary(Of String, Object))) As (insertedCount As Integer, ignoredCount As Integer)
        ' An empty batch returns (0, 0) without opening the database.
        If dataRows.Count = 0 Then Return (0, 0)

        DebugLogger.WriteLog("DatabaseManager.vb:133", "InsertDataBatch: entry", New Dictionary(Of String, Object) From {
            {"batchSize", dataRows.Count}
        }, "debug-session", "run1", "A")

        ' These hold the ids of the first and last rows actually inserted. AUTOINCREMENT ids start
        ' at 1 and grow, so 0 means no row has been inserted, and the pair covers every new row
        ' for UpdateIndexTable.
        Dim firstInsertedId As Long = 0
        Dim lastInsertedId As Long = 0

        Dim insertedCount As Integer = 0
        Dim ignoredCount As Integer = 0

        Using connection As New SqliteConnection($"Data Source={DbPath}")
            connection.Open()

            ' Verify unique index exists
            Dim uniqueIndexExists As Boolean = False
            Try
                ' Looks up the unique index by name in sqlite_master. The result is only logged,
                ' and the insert path runs the same way whether the index exists or not.
                Dim checkIndexSql As String = "SELECT COUNT(*) FROM sqlite_master WHERE type='index' AND name='idx_unique_timestamp_cabina'"
                Using checkCommand As New SqliteCommand(checkIndexSql, connection)
                    uniqueIndexExists = CLng(checkCommand.ExecuteScalar()) > 0
                End Using
            Catch
                ' Index doesn't exist or check failed
            End Try
            
            DebugLogger.WriteLog("DatabaseManager.vb:148", "InsertDataBatch: checking unique index", New Dictionary(Of String, Object) From {
                {"uniqueIndexExists", uniqueIndexExists}
            }, "debug-session", "run1", "G")

            ' Optimize SQLite settings for bulk insert
            Dim optimizeSql As String = "PRAGMA synchronous = OFF; PRAGMA journal_mode = MEMORY;"
            ' Both settings apply to this connection. They are set back to NORMAL and DELETE at
            ' the end of the method, but only when execution gets that far: an exception from the
            ' transaction block skips the restore, although the connection is still closed.
            Using command As New SqliteCommand(optimizeSql, connection)
                command.ExecuteNonQuery()
            End Using

            ' Disable indexes temporarily for faster inserts (optional, can be enabled if needed)
            DisableIndexes(connection)

            ' Start transaction
            Using transaction = connection.BeginTransaction()
                Try
                    ' With OR IGNORE, a row that breaks the unique (timestamp, cabina) index or
                    ' the NOT NULL rule on timestamp returns 0 rows affected instead of throwing.
                    Dim insertSql As String = "
                            INSERT OR IGNORE INTO dati_scada (timestamp, cabina, temp_ril, umid_ril, temp_set, umid_set, arresto, marcia, filename)
                            VALUES (@ts, @cab, @tr, @ur, @tset, @uset, @arr, @marc, @fn)"

                    ' One command serves the whole batch, and its parameters are cleared and added
                    ' again for each row.
                    Using command As New SqliteCommand(insertSql, connection, transaction)
                        Dim rowIndex As Integer = 0
                        For Each rowDict In dataRows
                            rowIndex += 1
                            command.Parameters.Clear()

                            ' timestamp is read with the indexer, so a dictionary without that key
                            ' throws KeyNotFoundException outside the per-row Try. The outer Catch
                            ' then rolls back the whole batch and rethrows.
                            Dim timestampValue = rowDict("timestamp")
                            ' Any other key that is missing becomes DBNull and is stored as NULL.
                            ' A NULL cabina never collides in the unique index.
                            Dim cabinaValue = If(rowDict.ContainsKey("cabina"), rowDict("cabina"), DBNull.Value)
                            command.Parameters.AddWithValue("@ts", timestampValue)
                            command.Parameters.AddWithValue("@cab", cabinaValue)
                            command.Parameters.AddWithValue("@tr", If(rowDict.ContainsKey("temp_ril"), rowDict("temp_ril"), DBNull.Value))
                            command.Parameters.AddWithValue("@ur", If(rowDict.ContainsKey("umid_ril"), rowDict("umid_ril"), DBNull.Value))
                            command.Parameters.AddWithValue("@tset", If(rowDict.ContainsKey("temp_set"), rowDict("temp_set"), DBNull.Value))
                            command.Parameters.AddWithValue("@uset", If(rowDict.ContainsKey("umid_set"), rowDict("umid_set"), DBNull.Value))
                            command.Parameters.AddWithValue("@arr", If(rowDict.ContainsKey("arresto"), rowDict("arresto"), DBNull.Value))
                            command.Parameters.AddWithValue("@marc", If(rowDict.ContainsKey("marcia"), rowDict("marcia"), DBNull.Value))
                            command.Parameters.AddWithValue("@fn", If(rowDict.ContainsKey("filename"), rowDict("filename"), DBNull.Value))

                            ' An error on a single row is logged and swallowed. That row counts as
                            ' neither inserted nor ignored, and the rest of the batch continues
                            ' inside the same transaction.
                            Try
                                Dim rowsAffected As Integer = command.ExecuteNonQuery()
                                
                                DebugLogger.WriteLog("DatabaseManager.vb:179", "InsertDataBatch: row processed", New Dictionary(Of String, Object) From {
                                    {"rowIndex", rowIndex},
                                    {"rowsAffected", rowsAffected},
                                    {"timestamp", If(timestampValue IsNot DBNull.Value, timestampValue.ToString(), "NULL")},
                                    {"cabina", If(cabinaValue IsNot DBNull.Value, cabinaValue.ToString(), "NULL")},
                                    {"cabinaIsNull", cabinaValue Is DBNull.Value}
                                }, "debug-session", "run1", "H")
                                
                                ' A result of 0 means OR IGNORE skipped the row, and 1 means it
                                ' was stored.
                                If rowsAffected > 0 Then
                                    ' Record was actually inserted (not ignored due to duplicate)
                                    insertedCount += 1
                                    ' Get the inserted record ID
                                    Using idCommand As New SqliteCommand("SELECT last_insert_rowid()", connection, transaction)
                                        ' last_insert_rowid() is read on the same connection right
                                        ' after the successful insert, so it returns the id of
                                        ' this row.
                                        Dim insertedId As Long = CLng(idCommand.ExecuteScalar())
                                        
                                        DebugLogger.WriteLog("DatabaseManager.vb:192", "InsertDataBatch: record inserted", New Dictionary(Of String, Object) From {
                                            {"insertedId", insertedId},
                                            {"rowsAffected", rowsAffected},
                                            {"timestamp", If(rowDict.ContainsKey("timestamp"), rowDict("timestamp").ToString(), "NULL")},
                                            {"cabina", If(rowDict.ContainsKey("cabina"), rowDict("cabina").ToString(), "NULL")}
                                        }, "debug-session", "run1", "A")
                                        
                                        ' Only the first successful insert sets the start id, and
                                        ' every successful insert moves the end id; for example,
                                        ' inserted rows with ids 101 through 140 give 101 and 140.
                                        If firstInsertedId = 0 Then
                                            firstInsertedId = insertedId
                                        End If
                                        lastInsertedId = insertedId
                                    End Using
                                Else
                                    ' Record was ignored (duplicate)
                                    ignoredCount += 1
                                End If
                            Catch insertEx As Exception
                                DebugLogger.WriteLog("DatabaseManager.vb:179", "InsertDataBatch: row insert error", New Dictionary(Of String, Object) From {
                                    {"rowIndex", rowIndex},
                                    {"error", insertEx.Message},
                                    {"timestamp", If(timestampValue IsNot DBNull.Value, timestampValue.ToString(), "NULL")},
                                    {"cabina", If(cabinaValue IsNot DBNull.Value, cabinaValue.ToString(), "NULL")}
                                }, "debug-session", "run1", "I")
                            End Try
                        Next
                    End Using

                    ' The commit happens only after the whole loop. Any exception not caught per
                    ' row rolls back every row of the batch and reaches the caller, so no counts
                    ' are returned in that case.
                    transaction.Commit()
                Catch
                    transaction.Rollback()
                    Throw
                End Try
            End Using

            ' Re-enable indexes if they were disabled
            RecreateIndexes(connection)

            DebugLogger.WriteLog("DatabaseManager.vb:221", "InsertDataBatch: before UpdateIndexTable", New Dictionary(Of String, Object) From {
                {"firstInsertedId", firstInsertedId},
                {"lastInsertedId", lastInsertedId},
                {"insertedCount", insertedCount},
                {"ignoredCount", ignoredCount},
                {"willUpdateIndex", firstInsertedId > 0 AndAlso lastInsertedId > 0}
            }, "debug-session", "run1", "A")

            ' Update index table incrementally after bulk insert
            If firstInsertedId > 0 AndAlso lastInsertedId > 0 Then
                Try
                    ' This runs after the commit, on the same connection and without a
                    ' transaction. A failure is logged and swallowed, so the batch stays committed
                    ' while indice_date_cabine may not yet include it until RebuildIndexTable
                    ' runs.
                    UpdateIndexTable(connection, firstInsertedId, lastInsertedId)
                    
                    DebugLogger.WriteLog("DatabaseManager.vb:233", "InsertDataBatch: UpdateIndexTable completed", New Dictionary(Of String, Object) From {
                        {"startId", firstInsertedId},
                        {"endId", lastInsertedId}
                    }, "debug-session", "run1", "A")
                Catch ex As Exception
                    DebugLogger.WriteLog("DatabaseManager.vb:245", "InsertDataBatch: UpdateIndexTable failed", New Dictionary(Of String, Object) From {
                        {"error", ex.Message},
                        {"startId", firstInsertedId},
                        {"endId", lastInsertedId}
                    }, "debug-session", "run1", "E")
                End Try
            End If

            ' Restore normal SQLite settings
            Using command As New SqliteCommand("PRAGMA synchronous = NORMAL; PRAGMA journal_mode = DELETE;", connection)
                command.ExecuteNonQuery()
            End Using
        End Using
        
        ' discrepancy is the number of rows whose insert threw; for example, 50 rows with 45
        ' inserted and 3 ignored gives 2.
        DebugLogger.WriteLog("DatabaseManager.vb:264", "InsertDataBatch: exit", New Dictionary(Of String, Object) From {
            {"insertedCount", insertedCount},
            {"ignoredCount", ignoredCount},
            {"batchSize", dataRows.Count},
            {"totalProcessed", insertedCount + ignoredCount},
            {"discrepancy", dataRows.Count - (insertedCount + ignoredCount)}
        }, "debug-session", "run1", "A")

        Return (insertedCount, ignoredCount)
    End Function

    ''' <summary>
    ''' The body is empty, so the call in InsertDataBatch leaves every index in place during the
    ''' insert.
    ''' </summary>
    Private Sub DisableIndexes(connection As SqliteConnection)
        ' Note: SQLite doesn't support disabling indexes directly,
        ' but we can drop them temporarily and recreate them
        ' For simplicity, we'll keep indexes enabled but use bulk insert optimizations
    End Sub

    ''' <summary>
    ''' Runs the same CREATE INDEX IF NOT EXISTS list as CreateTable. Nothing dropped these indexes,
    ''' so each statement finds its index already there. The unique index is not in this list.
    ''' </summary>
    Private Sub RecreateIndexes(connection As SqliteConnection)
        ' Make sure the standard indexes exist
        Dim indexes() As String = {
            "CREATE INDEX IF NOT EXISTS idx_timestamp ON dati_scada(timestamp)",
            "CREATE INDEX IF NOT EXISTS idx_cabina ON dati_scada(cabina)",
            "CREATE INDEX IF NOT EXISTS idx_cabina_timestamp ON dati_scada(cabina, timestamp)",
            "CREATE INDEX IF NOT EXISTS idx_filename ON dati_scada(filename)"
        }

        For Each indexSql In indexes
            Using command As New SqliteCommand(indexSql, connection)
                command.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Aggiorna incrementalmente la tabella indice_date_cabine per i nuovi record inseriti.
    ''' </summary>
    Private Sub UpdateIndexTable(connection As SqliteConnection, startId As Long, endId As Long)
        ' Expects startId <= endId, both ids of rows from the batch just committed. rangeSize is
        ' endId - startId + 1, so 101..140 gives 40.
        DebugLogger.WriteLog("DatabaseManager.vb:295", "UpdateIndexTable: entry", New Dictionary(Of String, Object) From {
            {"startId", startId},
            {"endId", endId},
            {"rangeSize", endId - startId + 1}
        }, "debug-session", "run1", "B")
        
        ' Strategy: INSERT OR REPLACE for new combinations (data, cabina)
        ' First, insert/replace for all combinations in the range
        Dim insertReplaceSql As String = "
                INSERT OR REPLACE INTO indice_date_cabine (data, cabina, min_id, max_id)
                SELECT
                    DATE(timestamp) as data,
                    cabina,
                    MIN(id) as min_id,
                    MAX(id) as max_id
                FROM dati_scada
                WHERE id >= @startId AND id <= @endId AND cabina IS NOT NULL
                GROUP BY DATE(timestamp), cabina"

        ' Groups only the new ids by DATE(timestamp) and cabina and skips rows whose cabina is
        ' NULL. For a pair already present, REPLACE overwrites both bounds with values from the
        ' new range alone. For example, an existing (min 10, max 50) plus new ids 101..140 on the
        ' same day becomes (101, 140), and the min_id step below brings it back to 10.
        Using command As New SqliteCommand(insertReplaceSql, connection)
            command.Parameters.AddWithValue("@startId", startId)
            command.Parameters.AddWithValue("@endId", endId)
            Dim rowsAffected = command.ExecuteNonQuery()
            
            DebugLogger.WriteLog("DatabaseManager.vb:320", "UpdateIndexTable: INSERT OR REPLACE completed", New Dictionary(Of String, Object) From {
                {"rowsAffected", rowsAffected}
            }, "debug-session", "run1", "B")
        End Using

        ' Then, extend max_id for existing combinations if we added newer records
        Dim updateMaxSql As String = "
                UPDATE indice_date_cabine
                SET max_id = (
                    SELECT MAX(id)
                    FROM dati_scada
                    WHERE DATE(timestamp) = indice_date_cabine.data
                    AND cabina = indice_date_cabine.cabina
                )
                WHERE EXISTS (
                    SELECT 1
                    FROM dati_scada
                    WHERE DATE(timestamp) = indice_date_cabine.data
                    AND cabina = indice_date_cabine.cabina
                    AND id > indice_date_cabine.max_id
                )"

        ' Runs over the whole summary table, not only the new range. For any pair where dati_scada
        ' holds an id above the stored max_id, max_id is reset to the pair's true maximum.
        Using command As New SqliteCommand(updateMaxSql, connection)
            command.ExecuteNonQuery()
        End Using

        ' Update min_id if needed (less common, but possible)
        Dim updateMinSql As String = "
                UPDATE indice_date_cabine
                SET min_id = (
                    SELECT MIN(id)
                    FROM dati_scada
                    WHERE DATE(timestamp) = indice_date_cabine.data
                    AND cabina = indice_date_cabine.cabina
                )
                WHERE EXISTS (
                    SELECT 1
                    FROM dati_scada
                    WHERE DATE(timestamp) = indice_date_cabine.data
                    AND cabina = indice_date_cabine.cabina
                    AND id < indice_date_cabine.min_id
                )"

        ' Same step for the lower bound. After REPLACE, a pair that already had rows from earlier
        ' batches holds the new range's minimum, and this resets it to the smallest id of that day
        ' and cabina.
        Using command As New SqliteCommand(updateMinSql, connection)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Ricostruisce completamente la tabella indice_date_cabine.
    ''' </summary>
    Public Sub RebuildIndexTable()
        ' The delete and the insert run without an explicit transaction, so each statement commits
        ' on its own. A read in between sees an empty summary, and GetDistinctDates would then
        ' fall back to dati_scada.
        Using connection As New SqliteConnection($"Data Source={DbPath}")
            connection.Open()

            ' Delete all existing index records
            Using command As New SqliteCommand("DELETE FROM indice_date_cabine", connection)
                command.ExecuteNonQuery()
            End Using

            ' Rebuild from existing data
            Dim rebuildSql As String = "
                    INSERT INTO indice_date_cabine (data, cabina, min_id, max_id)
                    SELECT
                        DATE(timestamp) as data,
                        cabina,
                        MIN(id) as min_id,
                        MAX(id) as max_id
                    FROM dati_scada
                    WHERE cabina IS NOT NULL
                    GROUP BY DATE(timestamp), cabina"

            ' Uses the same grouping as UpdateIndexTable but over every row with a cabina. A plain
            ' INSERT is enough because the table was just emptied and each (data, cabina) group
            ' appears once.
            Using command As New SqliteCommand(rebuildSql, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Verifica se la tabella indice_date_cabine è vuota e la popola se necessario (migration).
    ''' </summary>
    Public Sub EnsureIndexTableIsPopulated()
        ' Rebuilds only when dati_scada has rows with a cabina and the summary table has none. A
        ' summary that is only partly filled is left as it is. RebuildIndexTable opens its own
        ' connection while this one is still open.
        Using connection As New SqliteConnection($"Data Source={DbPath}")
            connection.Open()

            ' Check if dati_scada has data with cabina
            Dim checkDataSql As String = "SELECT COUNT(*) FROM dati_scada WHERE cabina IS NOT NULL"
            Using command As New SqliteCommand(checkDataSql, connection)
                Dim dataCount As Long = CLng(command.ExecuteScalar())

                If dataCount > 0 Then
                    ' Check if indice_date_cabine is empty
                    Dim checkIndexSql As String = "SELECT COUNT(*) FROM indice_date_cabine"
                    Using indexCommand As New SqliteCommand(checkIndexSql, connection)
                        Dim indexCount As Long = CLng(indexCommand.ExecuteScalar())

                        If indexCount = 0 Then
                            ' Table is empty but data exists - rebuild
                            RebuildIndexTable()
                        End If
                    End Using
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Carica dati con filtri opzionali. Usa la tabella indice_date_cabine per ottimizzare le query quando disponibile.
    ''' </summary>
    Public Function LoadData(cabina As String, startDate As DateTime?, endDate As DateTime?) As DataTable
        ' Returns matching rows ordered by timestamp. Each filter is optional, and with none the
        ' whole table is loaded.
        Dim dataTable As New DataTable()

        ' Try to use index table for faster queries
        Dim useIndex As Boolean = False
        ' The id window read from indice_date_cabine. It is only used when useIndex becomes True.
        Dim minId As Long = 0
        Dim maxId As Long = 0

        Using connection As New SqliteConnection($"Data Source={DbPath}")
            connection.Open()
            
            ' Optimize SQLite for read queries
            Dim optimizeSql As String = "PRAGMA cache_size = -64000; PRAGMA temp_store = MEMORY; PRAGMA mmap_size = 268435456;"
            ' These read settings last only for this connection, which is closed when the method
            ' ends.
            Using command As New SqliteCommand(optimizeSql, connection)
                command.ExecuteNonQuery()
            End Using

            DebugLogger.WriteLog("DatabaseManager.vb:445", "LoadData: entry", New Dictionary(Of String, Object) From {
                {"cabina", If(String.IsNullOrEmpty(cabina), "NULL", cabina)},
                {"startDate", If(startDate.HasValue, startDate.Value.ToString("yyyy-MM-dd"), "NULL")},
                {"endDate", If(endDate.HasValue, endDate.Value.ToString("yyyy-MM-dd"), "NULL")}
            }, "debug-session", "run1", "D")

            ' If filtering by cabina and date range, try using index table
            If Not String.IsNullOrEmpty(cabina) AndAlso startDate.HasValue AndAlso endDate.HasValue Then
                ' The difference counts whole days because the time parts are dropped: two dates 7
                ' days apart use the summary and 8 days apart do not. An end before the start
                ' gives a negative value, which also passes the check.
                Dim daysDiff As Integer = CInt((endDate.Value.Date - startDate.Value.Date).TotalDays)
                If daysDiff <= 7 Then ' Use index for ranges up to 7 days
                    Dim indexQuerySql As String = "
                            SELECT MIN(min_id) as min_id, MAX(max_id) as max_id
                            FROM indice_date_cabine
                            WHERE cabina = @cabina
                            AND data >= @startDate
                            AND data <= @endDate"

                    ' Days are matched as yyyy-MM-dd strings, which sort in date order as text.
                    ' MIN and MAX over the matching days give one window; for example, days
                    ' holding (100, 180) and (400, 520) give 100..520. Other cabine's rows inside
                    ' that window are removed by the cabina filter added below.
                    Using command As New SqliteCommand(indexQuerySql, connection)
                        command.Parameters.AddWithValue("@cabina", cabina)
                        command.Parameters.AddWithValue("@startDate", startDate.Value.ToString("yyyy-MM-dd"))
                        command.Parameters.AddWithValue("@endDate", endDate.Value.ToString("yyyy-MM-dd"))

                        Using reader As SqliteDataReader = command.ExecuteReader()
                            ' An aggregate query always returns one row. When no day matches, both
                            ' columns are NULL, useIndex stays False and the main query runs with
                            ' no id window.
                            If reader.Read() AndAlso Not IsDBNull(reader("min_id")) AndAlso Not IsDBNull(reader("max_id")) Then
                                minId = CLng(reader("min_id"))
                                maxId = CLng(reader("max_id"))
                                useIndex = True
                                
                                DebugLogger.WriteLog("DatabaseManager.vb:477", "LoadData: index used", New Dictionary(Of String, Object) From {
                                    {"minId", minId},
                                    {"maxId", maxId},
                                    {"daysDiff", daysDiff}
                                }, "debug-session", "run1", "D")
                            End If
                        End Using
                    End Using
                End If
            End If

            ' Build main query
            Dim sqlQuery As New System.Text.StringBuilder()
            sqlQuery.Append("SELECT id, timestamp, cabina, temp_ril, umid_ril, temp_set, umid_set, arresto, marcia, filename")
            sqlQuery.Append(" FROM dati_scada")

            Dim whereConditions As New List(Of String)

            ' If using index, add id range condition
            If useIndex Then
                ' The id window is added next to the cabina and timestamp conditions, never in
                ' place of them. It only narrows the scan, and the rows returned match the filters
                ' as long as the summary table covers every row.
                whereConditions.Add("id >= @minId")
                whereConditions.Add("id <= @maxId")
            End If

            ' Costruisci la clausola WHERE dinamicamente basandosi sui filtri forniti
            Using command As New SqliteCommand()
                ' CommandText is set only after every condition has been collected, because
                ' parameters are added while the WHERE list grows.
                command.Connection = connection

                ' Add index parameters if using index
                If useIndex Then
                    command.Parameters.AddWithValue("@minId", minId)
                    command.Parameters.AddWithValue("@maxId", maxId)
                End If

                ' Add filter conditions
                If Not String.IsNullOrEmpty(cabina) Then
                    whereConditions.Add("cabina = @cabina")
                    command.Parameters.AddWithValue("@cabina", cabina)
                End If
                If startDate.HasValue Then
                    whereConditions.Add("timestamp >= @start")
                    ' Timestamps are compared as text against yyyy-MM-dd HH:mm:ss. An endDate
                    ' whose time is 00:00:00 therefore keeps only the readings of that day stamped
                    ' exactly at midnight or earlier.
                    command.Parameters.AddWithValue("@start", startDate.Value.ToString("yyyy-MM-dd HH:mm:ss"))
                End If

                If endDate.HasValue Then
                    whereConditions.Add("timestamp <= @end")
                    command.Parameters.AddWithValue("@end", endDate.Value.ToString("yyyy-MM-dd HH:mm:ss"))
                End If

                ' Aggiungi la clausola WHERE solo se ci sono filtri
                If whereConditions.Count > 0 Then
                    sqlQuery.Append(" WHERE ")
                    sqlQuery.Append(String.Join(" AND ", whereConditions))
                End If

                ' Ordina per timestamp. L'ordinamento sarà molto più veloce se c'è un indice su timestamp.
                sqlQuery.Append(" ORDER BY timestamp")

                command.CommandText = sqlQuery.ToString()

                ' DataTable.Load takes its columns from the reader, so the returned table has the
                ' selected columns in SELECT order.
                Using reader As SqliteDataReader = command.ExecuteReader(CommandBehavior.SequentialAccess)
                    dataTable.Load(reader)
                End Using
            End Using
        End Using

        DebugLogger.WriteLog("DatabaseManager.vb:542", "LoadData: exit", New Dictionary(Of String, Object) From {
            {"rowsCount", dataTable.Rows.Count},
            {"useIndex", useIndex}
        }, "debug-session", "run1", "D")

        Return dataTable
    End Function

    ''' <summary>
    ''' Reads dati_scada directly, so the list is complete even before indice_date_cabine is filled.
    ''' Values are sorted by SQLite text ordering.
    ''' </summary>
    Public Function GetDistinctCabine() As List(Of String)
        Dim cabine As New List(Of String)

        Using connection As New SqliteConnection($"Data Source={DbPath}")
            connection.Open()
            
            ' Optimize SQLite for read queries
            Dim optimizeSql As String = "PRAGMA cache_size = -64000; PRAGMA temp_store = MEMORY;"
            Using command As New SqliteCommand(optimizeSql, connection)
                command.ExecuteNonQuery()
            End Using

            Dim sql As String = "SELECT DISTINCT cabina FROM dati_scada WHERE cabina IS NOT NULL ORDER BY cabina"

            Using command As New SqliteCommand(sql, connection)
                Using reader As SqliteDataReader = command.ExecuteReader(CommandBehavior.SequentialAccess)
                    While reader.Read()
                        cabine.Add(reader("cabina").ToString())
                    End While
                End Using
            End Using
        End Using

        Return cabine
    End Function

    ''' <summary>
    ''' Recupera tutte le date distinte per una cabina specifica.
    ''' Utilizza la tabella indice_date_cabine per performance ottimali.
    ''' Filtra solo le date che hanno almeno 2 righe (min_id != max_id).
    ''' </summary>
    Public Function GetDistinctDates(cabina As String) As List(Of Date)
        ' The summary table decides the result unless it returns nothing. useIndex only records,
        ' for the exit log, which source produced the list.
        Dim dates As New List(Of Date)

        DebugLogger.WriteLog("DatabaseManager.vb:579", "GetDistinctDates: entry", New Dictionary(Of String, Object) From {
            {"cabina", If(String.IsNullOrEmpty(cabina), "NULL", cabina)}
        }, "debug-session", "run1", "C")

        ' Try to use indice_date_cabine first
        Dim useIndex As Boolean = True

        Using connection As New SqliteConnection($"Data Source={DbPath}")
            connection.Open()

            ' Optimize SQLite for read queries
            Dim optimizeSql As String = "PRAGMA cache_size = -64000; PRAGMA temp_store = MEMORY;"
            Using command As New SqliteCommand(optimizeSql, connection)
                command.ExecuteNonQuery()
            End Using

            ' Query indice_date_cabine - filter dates with at least 2 rows (min_id != max_id)
            If Not String.IsNullOrEmpty(cabina) Then
                ' Filter by specific cabina
                Dim indexSql As String = "SELECT DISTINCT data FROM indice_date_cabine WHERE cabina = @cabina AND max_id > min_id ORDER BY data DESC"
                ' max_id > min_id means at least two rows for that day and cabina, because a
                ' single row has equal ids. Results are newest first.
                Using command As New SqliteCommand(indexSql, connection)
                    command.Parameters.AddWithValue("@cabina", cabina)
                    Using reader As SqliteDataReader = command.ExecuteReader(CommandBehavior.SequentialAccess)
                        While reader.Read()
                            Dim dateStr As String = reader("data").ToString()
                            ' Parse the date string (format: YYYY-MM-DD)
                            If DateTime.TryParse(dateStr, Nothing) Then
                                ' A string that fails TryParse is skipped without error. Parse
                                ' then reads the same string again to get the value.
                                dates.Add(DateTime.Parse(dateStr).Date)
                            End If
                        End While
                    End Using
                End Using
            Else
                ' No cabina filter - get all dates
                Dim indexSql As String = "SELECT DISTINCT data FROM indice_date_cabine WHERE max_id > min_id ORDER BY data DESC"
                ' Without a cabina, DISTINCT merges days across cabine, so a day qualifies when
                ' any one cabina has two rows on it.
                Using command As New SqliteCommand(indexSql, connection)
                    Using reader As SqliteDataReader = command.ExecuteReader(CommandBehavior.SequentialAccess)
                        While reader.Read()
                            Dim dateStr As String = reader("data").ToString()
                            If DateTime.TryParse(dateStr, Nothing) Then
                                dates.Add(DateTime.Parse(dateStr).Date)
                            End If
                        End While
                    End Using
                End Using
            End If

            ' If index returned no results, fall back to dati_scada (for backward compatibility)
            If dates.Count = 0 Then
                ' The fallback runs whenever the summary yields no dates, not only when the
                ' summary table is empty. One example is a cabina whose days each hold a single
                ' row.
                useIndex = False
                
                DebugLogger.WriteLog("DatabaseManager.vb:634", "GetDistinctDates: using fallback query", New Dictionary(Of String, Object) From {
                    {"cabina", If(String.IsNullOrEmpty(cabina), "NULL", cabina)}
                }, "debug-session", "run1", "C")
                
                ' Fallback: query dati_scada with GROUP BY (slower but works)
                Dim sql As String = "
                        SELECT DATE(timestamp) as date_only, COUNT(*) as record_count
                        FROM dati_scada"

                ' With no cabina this list stays empty and the count covers every row of the day,
                ' including rows with a NULL cabina. One row in each of two cabine on the same day
                ' then qualifies here, but not in the summary query.
                Dim whereConditions As New List(Of String)

                Using command As New SqliteCommand()
                    command.Connection = connection

                    If Not String.IsNullOrEmpty(cabina) Then
                        whereConditions.Add("cabina = @cabina")
                        command.Parameters.AddWithValue("@cabina", cabina)
                    End If

                    If whereConditions.Count > 0 Then
                        sql &= " WHERE " & String.Join(" AND ", whereConditions)
                    End If

                    ' HAVING COUNT(*) >= 2 stands in for max_id > min_id. Timestamps that DATE()
                    ' cannot read fall into a NULL group, whose empty string fails TryParse and is
                    ' skipped.
                    sql &= " GROUP BY DATE(timestamp) HAVING COUNT(*) >= 2 ORDER BY date_only DESC"

                    command.CommandText = sql

                    Using reader As SqliteDataReader = command.ExecuteReader(CommandBehavior.SequentialAccess)
                        While reader.Read()
                            Dim dateStr As String = reader("date_only").ToString()
                            If DateTime.TryParse(dateStr, Nothing) Then
                                dates.Add(DateTime.Parse(dateStr).Date)
                            End If
                        End While
                    End Using
                End Using
            End If
        End Using

        DebugLogger.WriteLog("DatabaseManager.vb:676", "GetDistinctDates: exit", New Dictionary(Of String, Object) From {
            {"datesCount", dates.Count},
            {"usedIndex", useIndex}
        }, "debug-session", "run1", "C")

        Return dates
    End Function

    ''' <summary>
    ''' Recupera l'ultimo timestamp disponibile per una cabina in una data specifica.
    ''' </summary>
    Public Function GetLastTimestampForDate(cabina As String, targetDate As Date) As DateTime?
        Using connection As New SqliteConnection($"Data Source={DbPath}")
            connection.Open()

            Dim dateStr = targetDate.ToString("yyyy-MM-dd")
            ' Use LIKE instead of DATE() function to utilize index on timestamp
            Dim sql As String = "SELECT MAX(timestamp) as max_ts FROM dati_scada WHERE cabina = @cabina AND timestamp LIKE @datePattern"

            Using command As New SqliteCommand(sql, connection)
                command.Parameters.AddWithValue("@cabina", cabina)
                ' Only targetDate's date becomes the prefix pattern, and its time part is ignored.
                ' MAX over TEXT picks the latest reading only because the stored format sorts in
                ' time order.
                command.Parameters.AddWithValue("@datePattern", dateStr & "%")
                Dim result = command.ExecuteScalar()

                ' MAX over no rows returns a single NULL that arrives as DBNull, so a day without
                ' data returns Nothing. A value that cannot be parsed also ends in Nothing.
                If result IsNot Nothing AndAlso Not IsDBNull(result) Then
                    Dim timestampStr = result.ToString()
                    If DateTime.TryParse(timestampStr, Nothing) Then
                        Return DateTime.Parse(timestampStr)
                    End If
                End If
            End Using
        End Using

        Return Nothing
    End Function

    Public Function GetLastTimestamp(cabina As String) As DateTime?
        Using connection As New SqliteConnection($"Data Source={DbPath}")
            connection.Open()
            
            ' Optimize SQLite for read queries
            Dim optimizeSql As String = "PRAGMA cache_size = -64000; PRAGMA temp_store = MEMORY;"
            Using command As New SqliteCommand(optimizeSql, connection)
                command.ExecuteNonQuery()
            End Using

            ' Use index on (cabina, timestamp) if available (idx_cabina_timestamp)
            Dim sql As String = "SELECT MAX(timestamp) as max_ts FROM dati_scada WHERE cabina = @cabina"

            Using command As New SqliteCommand(sql, connection)
                command.Parameters.AddWithValue("@cabina", cabina)
                ' Result handling is the same as in GetLastTimestampForDate, but it covers every
                ' day stored for the cabina.
                Dim result = command.ExecuteScalar()

                If result IsNot Nothing AndAlso Not IsDBNull(result) Then
                    Dim timestampStr = result.ToString()
                    If DateTime.TryParse(timestampStr, Nothing) Then
                        Return DateTime.Parse(timestampStr)
                    End If
                End If
            End Using
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Runs two separate DELETE statements without a transaction, and the schema and indexes
    ''' remain. AUTOINCREMENT keeps its counter, so new ids continue above the old ones and 0 is
    ''' never a real id in InsertDataBatch.
    ''' </summary>
    Public Sub ClearDatabase()
        Using connection As New SqliteConnection($"Data Source={DbPath}")
            connection.Open()

            ' Clear scada data
            Using command As New SqliteCommand("DELETE FROM dati_scada", connection)
                command.ExecuteNonQuery()
            End Using

            ' Clear index table as well
            Using command As New SqliteCommand("DELETE FROM indice_date_cabine", connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub OptimizeDatabase()
        ' Returns at once when the file is missing, so this method never creates an empty
        ' database.
        If Not System.IO.File.Exists(DbPath) Then Return

        Using connection As New SqliteConnection($"Data Source={DbPath}")
            connection.Open()

            ' Ricostruisci la tabella indice per ottimizzare le query
            RebuildIndexTable()

            ' VACUUM compatta il database rimuovendo spazio libero
            Using command As New SqliteCommand("VACUUM", connection)
                ' RebuildIndexTable has finished on its own connection by this point. VACUUM then
                ' rewrites the file to drop free pages, and ANALYZE below refreshes the statistics
                ' that the query planner uses.
                command.ExecuteNonQuery()
            End Using

            ' ANALYZE ricostruisce le statistiche del database per ottimizzare le query
            Using command As New SqliteCommand("ANALYZE", connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the size of the main database file in bytes as the file system reports it, or 0 when
    ''' the file does not exist. It does not open the database.
    ''' </summary>
    Public Function GetDatabaseSize() As Long
        If System.IO.File.Exists(DbPath) Then
            Dim fileInfo As New System.IO.FileInfo(DbPath)
            Return fileInfo.Length
        End If
        Return 0
    End Function
End Class
End Namespace

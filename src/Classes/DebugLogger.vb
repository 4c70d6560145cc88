Imports System.IO

Namespace Classes
''' <summary>
''' Holds only shared state, so every caller in the process writes to the same log file and sees the
''' same on/off switch; nothing is written until Enabled is set to True, because the flag starts out
''' False.
''' </summary>
Public Class DebugLogger
    Private Shared _enabled As Boolean = False
    ''' <summary>
    ''' Stays Nothing until GetLogPath first resolves it, then keeps that path for the rest of the
    ''' process.
    ''' </summary>
    Private Shared _logPath As String = Nothing

    Public Shared Property Enabled As Boolean
        Get
            Return _enabled
        End Get
        Set(value As Boolean)
            _enabled = value
        End Set
    End Property

    Public Shared Function GetLogPath() As String
        ' The path is worked out lazily and only once; if PathHelper throws, the temp-folder file
        ' becomes the cached path for all later writes and for ClearLog.
        If _logPath Is Nothing Then
            Try
                _logPath = PathHelper.GetApplicationDataPath("debug.log")
            Catch
                ' Fallback su path temporaneo se PathHelper fallisce
                _logPath = Path.Combine(Path.GetTempPath(), "ScadaViewer_debug.log")
            End Try
        End If
        Return _logPath
    End Function

    Public Shared Sub WriteLog(location As String, message As String, Optional data As Dictionary(Of String, Object) = Nothing, Optional sessionId As String = "debug-session", Optional runId As String = "run1", Optional hypothesisId As String = "")
        ' Returns before any path lookup or file access, so calls made while disabled cost almost
        ' nothing.
        If Not _enabled Then Return

        ' Any failure while building or appending the record is swallowed, so logging can never
        ' throw into the caller.
        Try
            Dim logPath = GetLogPath()
            
            ' Crea directory se non esiste
            Dim logDir = Path.GetDirectoryName(logPath)
            If Not String.IsNullOrEmpty(logDir) AndAlso Not Directory.Exists(logDir) Then
                Directory.CreateDirectory(logDir)
            End If

            ' Crea record JSON
            Dim record = New Dictionary(Of String, Object)
            ' Stored as a Long, so the serializer writes it as a bare JSON number of milliseconds
            ' since the Unix epoch.
            record("timestamp") = DateTimeOffset.UtcNow.ToUnixTimeMilliseconds()
            record("location") = location
            record("message") = message
            record("sessionId") = sessionId
            record("runId") = runId
            ' The key is left out entirely when hypothesisId is Nothing or empty, rather than
            ' being written as an empty string.
            If Not String.IsNullOrEmpty(hypothesisId) Then
                record("hypothesisId") = hypothesisId
            End If
            ' The "data" key is always present; a missing or empty dictionary is written as {}.
            If data IsNot Nothing AndAlso data.Count > 0 Then
                record("data") = data
            Else
                record("data") = New Dictionary(Of String, Object)
            End If

            ' Serializza in JSON (usando una serializzazione semplice senza dipendenze esterne)
            Dim jsonLine = SerializeToJson(record)
            ' One JSON object per line, ending in CRLF; because the serializer escapes CR and LF
            ' inside strings, each record stays on a single line.
            File.AppendAllText(logPath, jsonLine & vbCrLf)
        Catch
            ' Ignora errori di scrittura log (non deve bloccare l'applicazione)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the JSON text by hand, one "key":value pair per dictionary entry, in the dictionary's
    ''' enumeration order.
    ''' </summary>
    Private Shared Function SerializeToJson(data As Dictionary(Of String, Object)) As String
        Dim jsonItems = New List(Of String)
        
        For Each kvp In data
            Dim key = kvp.Key
            Dim value = kvp.Value
            Dim jsonValue As String
            
            If value Is Nothing Then
                jsonValue = "null"
            ElseIf TypeOf value Is String Then
                ' Escape stringa JSON
                Dim str = CType(value, String)
                ' Backslashes are doubled first so that the backslashes added by the later
                ' replacements are not doubled again; CRLF is replaced before lone CR or LF, so
                ' "a" & vbCrLf & "b" becomes a\nb rather than a\r\n b.
                str = str.Replace("\", "\\").Replace("""", "\""").Replace(vbCrLf, "\n").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t")
                jsonValue = $"""{str}"""
            ElseIf TypeOf value Is Boolean Then
                jsonValue = If(CType(value, Boolean), "true", "false")
            ElseIf TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Double OrElse TypeOf value Is Decimal OrElse TypeOf value Is Single Then
                ' The invariant culture keeps "." as the decimal separator, so 1.5 is written as
                ' 1.5 even under a culture that uses a comma.
                jsonValue = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
            ElseIf TypeOf value Is Dictionary(Of String, Object) Then
                ' Only Dictionary(Of String, Object) is nested as an object; other dictionary
                ' types fall through to the IEnumerable branch.
                jsonValue = SerializeToJson(CType(value, Dictionary(Of String, Object)))
            ElseIf TypeOf value Is Collections.IEnumerable Then
                Dim list = CType(value, Collections.IEnumerable)
                Dim arrayItems = New List(Of String)
                For Each item In list
                    If item Is Nothing Then
                        arrayItems.Add("null")
                    ElseIf TypeOf item Is String Then
                        Dim str = CType(item, String)
                        str = str.Replace("\", "\\").Replace("""", "\""").Replace(vbCrLf, "\n").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t")
                        arrayItems.Add($"""{str}""")
                    ElseIf TypeOf item Is Boolean Then
                        arrayItems.Add(If(CType(item, Boolean), "true", "false"))
                    ElseIf TypeOf item Is Integer OrElse TypeOf item Is Long OrElse TypeOf item Is Double OrElse TypeOf item Is Decimal OrElse TypeOf item Is Single Then
                        arrayItems.Add(Convert.ToString(item, Globalization.CultureInfo.InvariantCulture))
                    Else
                        Dim str = item.ToString()
                        str = str.Replace("\", "\\").Replace("""", "\""").Replace(vbCrLf, "\n").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t")
                        arrayItems.Add($"""{str}""")
                    End If
                Next
                jsonValue = "[" & String.Join(",", arrayItems) & "]"
            Else
                ' Fallback a stringa
                Dim str = value.ToString()
                str = str.Replace("\", "\\").Replace("""", "\""").Replace(vbCrLf, "\n").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t")
                jsonValue = $"""{str}"""
            End If
            
            jsonItems.Add($"""{key}"":{jsonValue}")
        Next
        
        Return "{" & String.Join(",", jsonItems) & "}"
    End Function

    ''' <summary>
    ''' Works whether or not logging is enabled; the next WriteLog call recreates the file through
    ''' AppendAllText.
    ''' </summary>
    Public Shared Sub ClearLog()
        Try
            Dim logPath = GetLogPath()
            If File.Exists(logPath) Then
                File.Delete(logPath)
            End If
        Catch
            ' Ignora errori
        End Try
    End Sub
End Class
End Namespace

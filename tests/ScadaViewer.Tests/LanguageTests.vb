Imports System.Text.RegularExpressions

Public Class LanguageTests

    ''' <summary>
    ''' Ogni chiave chiesta con GetString nei sorgenti, con il numero di argomenti delle sue chiamate.
    ''' </summary>
    Private Shared Function KeysAskedByTheCode() As Dictionary(Of String, Integer)
        Dim keys As New Dictionary(Of String, Integer)
        For Each file In Directory.GetFiles(Path.Combine(RepositoryRoot(), "src"), "*.vb", SearchOption.AllDirectories)
            Dim text = IO.File.ReadAllText(file)
            ' Captures only keys written as a string literal in the first argument; keys built at
            ' run time are not found.
            For Each m As Match In Regex.Matches(text, "GetString\(""([^""]+)""")
                ' Scanning starts just after the key's closing quote, at depth 0, and each comma
                ' at depth 0 adds one argument. For GetString("k", a, F(b, c)) args is 2, because
                ' the comma inside F is at depth 1.
                Dim args = 0, depth = 0, inString = False, i = m.Index + m.Length
                ' The closing parenthesis of the GetString call brings depth to -1, which ends the
                ' scan.
                While depth >= 0
                    Dim c = text(i)
                    ' Quotes toggle a flag, so parentheses and commas inside string literals are
                    ' not counted.
                    If c = """"c Then inString = Not inString
                    If Not inString Then
                        If c = "("c Then depth += 1
                        If c = ")"c Then depth -= 1
                        If c = ","c AndAlso depth = 0 Then args += 1
                    End If
                    i += 1
                End While
                ' A key called in several places keeps the largest argument count found among its
                ' calls.
                keys(m.Groups(1).Value) = Math.Max(args, If(keys.ContainsKey(m.Groups(1).Value), keys(m.Groups(1).Value), 0))
            Next
        Next
        Return keys
    End Function

    <Theory>
    <InlineData("it")>
    <InlineData("en")>
    <InlineData("fr")>
    Public Sub EachLanguageHoldsEveryKeyAndKeepsEveryArgument(code As String)
        Dim keys = KeysAskedByTheCode()
        Assert.InRange(keys.Count, 150, 1000)
        LanguageManager.LoadLanguage(code)
        Dim document = XDocument.Load(Path.Combine(PathHelper.GetApplicationDirectory(), "Languages", code & ".xml"))
        Dim fileKeys = document.Root.Elements("item").Select(Function(item) item.Attribute("key").Value).ToList()

        For Each entry In keys
            Assert.Contains(entry.Key, fileKeys)
            Dim markers = Enumerable.Range(0, entry.Value).Select(Function(n) CObj($"<arg{n}>")).ToArray()
            ' Markers <arg0>, <arg1>… let the following checks confirm that the text is not the
            ' bare key and that it contains every passed argument.
            Dim text = LanguageManager.GetString(entry.Key, markers)
            Assert.NotEqual(entry.Key, text)
            For Each marker In markers
                Assert.Contains(marker.ToString(), text)
            Next
        Next
    End Sub
End Class

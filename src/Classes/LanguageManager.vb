Imports System.IO
Imports ScadaViewer.Classes

Namespace Classes
''' <summary>
''' Gestore statico multilingua: carica le traduzioni dai file XML in Languages
''' e fornisce accesso centralizzato alle stringhe localizzate.
''' </summary>
Public Class LanguageManager
    Private Shared _translations As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private Shared _fallbackTranslations As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private Shared _currentLanguage As String = "it"

    Public Shared ReadOnly Property CurrentLanguage As String
        Get
            Return _currentLanguage
        End Get
    End Property

    ''' <summary>
    ''' Carica le traduzioni per la lingua specificata.
    ''' </summary>
    ''' <param name="cultureCode">Codice cultura, es. "it", "en", "fr".</param>
    Public Shared Sub LoadLanguage(cultureCode As String)
        If String.IsNullOrWhiteSpace(cultureCode) Then
            cultureCode = "it"
        End If

        Dim normalized = cultureCode.Trim().ToLowerInvariant()
        If normalized <> "it" AndAlso normalized <> "en" AndAlso normalized <> "fr" Then
            normalized = "it"
        End If

        _currentLanguage = normalized

        ' Prepara fallback base (italiano) solo se necessario
        If normalized <> "it" Then
            LoadTranslationsFromFile("it", _fallbackTranslations)
        Else
            _fallbackTranslations.Clear()
        End If

        ' Carica le traduzioni della lingua richiesta
        LoadTranslationsFromFile(normalized, _translations)
    End Sub

    Private Shared Sub LoadTranslationsFromFile(cultureCode As String, targetDict As Dictionary(Of String, String))
        targetDict.Clear()

        Try
            Dim dir = Path.Combine(PathHelper.GetApplicationDirectory(), "Languages")
            Dim filePath = Path.Combine(dir, cultureCode & ".xml")

            If Not File.Exists(filePath) Then
                Return
            End If

            Dim doc = XDocument.Load(filePath)
            Dim root = doc.Root
            If root Is Nothing OrElse root.Name.LocalName <> "translations" Then
                Return
            End If

            For Each item In root.Elements("item")
                Dim keyAttr = item.Attribute("key")
                If keyAttr Is Nothing OrElse String.IsNullOrWhiteSpace(keyAttr.Value) Then
                    Continue For
                End If

                Dim key = keyAttr.Value.Trim()
                Dim value = item.Value
                If Not targetDict.ContainsKey(key) Then
                    targetDict(key) = value
                End If
            Next

        Catch ex As Exception
            DebugLogger.WriteLog("LanguageManager.LoadTranslationsFromFile", "Errore caricamento " & cultureCode & ".xml - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Restituisce la stringa localizzata per una chiave. Se non trovata,
    ''' prova prima il fallback italiano, poi restituisce la chiave stessa.
    ''' </summary>
    ''' <param name="key">Chiave di traduzione, es. "Common.Yes".</param>
    Public Shared Function GetString(key As String) As String
        If String.IsNullOrWhiteSpace(key) Then
            Return String.Empty
        End If

        Dim value As String = Nothing

        If _translations.TryGetValue(key, value) AndAlso value IsNot Nothing Then
            Return value
        End If

        If _fallbackTranslations.TryGetValue(key, value) AndAlso value IsNot Nothing Then
            Return value
        End If

        Return key
    End Function

    ''' <summary>
    ''' Restituisce una stringa localizzata dalla chiave, applicando
    ''' String.Format con gli argomenti forniti.
    ''' </summary>
    ''' <param name="key">Chiave di traduzione contenente eventuali placeholder {0}, {1}, ecc.</param>
    ''' <param name="args">Argomenti da passare a String.Format.</param>
    Public Shared Function GetString(key As String, ParamArray args As Object()) As String
        Dim template = GetString(key)
        If args Is Nothing OrElse args.Length = 0 Then
            Return template
        End If

        Try
            Return String.Format(template, args)
        Catch
            ' In caso di template non compatibile con gli argomenti, restituisci solo il template
            Return template
        End Try
    End Function
End Class
End Namespace

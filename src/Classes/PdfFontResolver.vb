Imports PdfSharp.Fonts

Namespace Classes
Public Class PdfFontResolver
    Implements IFontResolver

    Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
        ' Mappa le font comuni a font di sistema Windows
        Dim resolvedName As String
        Dim lowerFamilyName As String = familyName.ToLower()

        If lowerFamilyName = "arial" OrElse lowerFamilyName.Contains("arial") Then
            resolvedName = "Arial"
        ElseIf lowerFamilyName = "times" OrElse lowerFamilyName.Contains("times") OrElse lowerFamilyName.Contains("times new roman") Then
            resolvedName = "Times New Roman"
        ElseIf lowerFamilyName = "courier" OrElse lowerFamilyName.Contains("courier") Then
            resolvedName = "Courier New"
        Else
            ' Default a Arial per font non riconosciuti
            resolvedName = "Arial"
        End If

        ' Crea il FontResolverInfo con stili diversi
        Return New FontResolverInfo(resolvedName, isBold, isItalic)
    End Function

    Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
        ' Ritorna i byte della font scelta da ResolveTypeface tra quelle installate: il file
        ' Windows o il suo gemello metrico Liberation (pacchetto Debian fonts-liberation)
        Dim candidates As String()
        Select Case faceName
            Case "Times New Roman" : candidates = {"times.ttf", "LiberationSerif-Regular.ttf"}
            Case "Courier New" : candidates = {"cour.ttf", "LiberationMono-Regular.ttf"}
            Case Else : candidates = {"arial.ttf", "LiberationSans-Regular.ttf"}
        End Select

        For Each folder In {Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts"}
            If String.IsNullOrEmpty(folder) OrElse Not IO.Directory.Exists(folder) Then Continue For
            For Each candidate In candidates
                Dim found = IO.Directory.GetFiles(folder, candidate, IO.SearchOption.AllDirectories)
                If found.Length > 0 Then Return IO.File.ReadAllBytes(found(0))
            Next
        Next
        Return Nothing
    End Function

End Class
End Namespace

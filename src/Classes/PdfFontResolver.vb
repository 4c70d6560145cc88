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
        ' Ritorna Nothing per indicare che non abbiamo dati di font da fornire
        Return Nothing
    End Function

End Class
End Namespace

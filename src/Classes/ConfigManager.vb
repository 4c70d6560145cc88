Imports System.IO
Imports System.Xml.Serialization

Namespace Classes
''' <summary>
''' Legge e salva ScadaViewerConfig nel file config.xml accanto al programma.
''' </summary>
Public Class ConfigManager

    Private ReadOnly Property ConfigPath As String
        Get
            Return PathHelper.GetApplicationDataPath("config.xml")
        End Get
    End Property

    ''' <summary>
    ''' Restituisce le impostazioni salvate, o quelle predefinite se config.xml non esiste ancora.
    ''' </summary>
    Public Function LoadConfig() As ScadaViewerConfig
        If Not File.Exists(ConfigPath) Then Return New ScadaViewerConfig()

        Using stream As New FileStream(ConfigPath, FileMode.Open, FileAccess.Read, FileShare.Read)
            Return CType(New XmlSerializer(GetType(ScadaViewerConfig)).Deserialize(stream), ScadaViewerConfig)
        End Using
    End Function

    Public Sub SaveConfig(config As ScadaViewerConfig)
        Using stream As New FileStream(ConfigPath, FileMode.Create, FileAccess.Write, FileShare.None)
            Dim serializer As New XmlSerializer(GetType(ScadaViewerConfig))
            serializer.Serialize(stream, config)
        End Using
    End Sub
End Class
End Namespace

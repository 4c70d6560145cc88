Imports System.Diagnostics
Imports System.IO

''' <summary>
''' Numero di versione e data di compilazione
''' </summary>
Public Module VersionInfo

    ''' <summary>
    ''' Numero di versione del programma
    ''' </summary>
    Public ReadOnly Property ApplicationVersion As String
        Get
            Return Application.ProductVersion
        End Get
    End Property

    ''' <summary>
    ''' Data e ora di compilazione, o dell'ultima modifica dell'eseguibile
    ''' </summary>
    Public ReadOnly Property BuildDateTime As Date
        Get
            Try
                Dim exePath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
                ' Location is empty when the app is published as a single file, so the process's
                ' main module path is used instead.
                If String.IsNullOrEmpty(exePath) Then
                    exePath = Process.GetCurrentProcess().MainModule?.FileName
                End If
                If Not String.IsNullOrEmpty(exePath) AndAlso File.Exists(exePath) Then
                    Return File.GetLastWriteTime(exePath)
                End If
            Catch
            End Try
            ' Any failure or missing file yields the current time, so repeated reads can return
            ' different values.
            Return DateTime.Now
        End Get
    End Property

    ''' <summary>
    ''' Data e ora di compilazione come testo da mostrare
    ''' </summary>
    Public ReadOnly Property BuildDateTimeFormatted As String
        Get
            ' The "/" in the format is replaced by the current culture's date separator.
            Return BuildDateTime.ToString("dd/MM/yyyy HH:mm")
        End Get
    End Property

    ''' <summary>
    ''' Testo completo: numero di versione + data di compilazione
    ''' </summary>
    Public ReadOnly Property FullVersionDisplay As String
        Get
            Return ApplicationVersion & " - " & BuildDateTimeFormatted
        End Get
    End Property

End Module

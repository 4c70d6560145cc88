' Holds the viewer's settings as a tree of plain property classes, with ScadaViewerConfig as the
' root. Each nested settings object is created when its parent is constructed, so none of them
' starts as Nothing. TimeWindow turns a reference date, a unit and a count into a start and end
' time.
Imports Microsoft.Data.Sqlite
Imports System.Windows.Forms.Design
Imports System.Threading
Imports System.Runtime.CompilerServices

#Disable Warning BC42105 ' Return values ignored
#Disable Warning BC42106 ' Return values ignored
#Disable Warning BC42107

Namespace Classes


    Public Class ScadaViewerConfig
        Public Property WindowGeometry As New WindowGeometry()
        Public Property WindowState As New WindowState()
        Public Property InteractionMode As String = "Pan/Sposta"
        Public Property XTicks As Integer = 10
        Public Property LineWidth As Decimal = 1.0D
        Public Property LastView As New LastView()
        Public Property LastSelectedCabina As String
        Public Property LicenseKey As String
        Public Property DarkMode As Boolean = False
        Public Property LiveModeSettings As New LiveModeSettings()
        Public Property DemoModeUsed As Boolean = False
        ' Preferenza lingua
        Public Property Language As String = "it"
        Public Property PrintOutputMode As String = "PDF"

        ' Label personalizzate dell'intestazione (modificabile dall'utente)
        Public Const DefaultArchiveLabelDatabase As String = "Archivio Prima Versione"
        Public Const DefaultArchiveLabelLive As String = "Modalità Live"
        ''' <summary>
        ''' Both labels start from the public constants above, so each default text is written in
        ''' one place.
        ''' </summary>
        Public Property ArchiveLabelDatabase As String = DefaultArchiveLabelDatabase
        Public Property ArchiveLabelLive As String = DefaultArchiveLabelLive
    End Class

    Public Class LiveModeSettings
        Public Property IsLiveMode As Boolean = False
        Public Property LiveFolderPath As String = ""
        Public Property LastLiveFileIndex As Integer = -1
        Public Property LastLiveFileName As String = ""
    End Class

    Public Class WindowGeometry
        Public Property X As Integer
        Public Property Y As Integer
        Public Property Width As Integer
        Public Property Height As Integer
    End Class

    Public Class WindowState
        Public Property IsMaximized As Boolean
        Public Property IsFullscreen As Boolean
        Public Property IsMinimized As Boolean
    End Class

    Public Class LastView
        Public Property TimeRef As String
        Public Property TimeUnit As String
        Public Property TimeValue As Integer
    End Class

    Public Class TimeWindow

        Public Property ReferenceDate As DateTime? = Nothing
        Public Property Unit As String = "Giorni"
        Public Property Value As Integer = 1

        ''' <summary>
        ''' Returns Nothing when there is no reference date. The unit must equal "Giorni" exactly
        ''' (case-sensitive); any other string is treated as hours. With Giorni the start is
        ''' midnight of the reference day and Value is ignored. Otherwise the start is Value hours
        ''' back, so 14:30 with Value 6 gives 08:30.
        ''' </summary>
        Public Function GetStartDate() As DateTime?
            If Not ReferenceDate.HasValue Then Return Nothing
            If Unit = "Giorni" Then
                Return ReferenceDate.Value.Date
            Else
                Return ReferenceDate.Value.AddHours(-Value)
            End If
        End Function
        ''' <summary>
        ''' With Giorni the end is one second before midnight after Value whole days. From day D
        ''' with Value 2, the end is 23:59:59 on D+1. Otherwise the end is the reference time
        ''' itself.
        ''' </summary>
        Public Function GetEndDate() As DateTime?
            If Not ReferenceDate.HasValue Then Return Nothing
            If Unit = "Giorni" Then
                Return ReferenceDate.Value.Date.AddDays(Value).AddSeconds(-1)
            Else
                Return ReferenceDate.Value
            End If
        End Function
    End Class

End Namespace

' Draws a line chart with named curves, vertical guide lines, shaded gap bands and custom X tick
' labels inside a margin-bounded plot area, and lets the mouse pan, zoom and track a crosshair.
' GraphViewport holds the visible world ranges and does all conversion between world and pixel
' coordinates. Every drawing routine and mouse handler goes through it, using a plot rectangle
' freshly computed from the control size. Public methods only change stored collections or
' viewport ranges and then call Invalidate, so the picture is rebuilt in OnPaint in a fixed
' layered order. Mouse handlers share the pan and zoom flags, their anchor points and the
' crosshair position, which OnPaint reads on the next repaint.
Imports System.Drawing.Drawing2D

<System.ComponentModel.DesignerCategory("Code")>
Public Class CustomGraphControl
    Inherits Control

    ' ==================== DATA STRUCTURES ====================

    Public Class CurveData
        Public Property Name As String
        Public Property Points As New List(Of PointF)
        Public Property Color As Color
        Public Property Width As Single = 2.0F
        Public Property IsVisible As Boolean = True
        Public Property LineStyle As DashStyle = DashStyle.Solid
    End Class

    ''' <summary>
    ''' Current visible world ranges plus pixel margins around the plot area; the Initial values are
    ''' the ranges Reset returns to.
    ''' </summary>
    Public Class GraphViewport
        Public Property XMin As Double = 0
        Public Property XMax As Double = 100
        Public Property YMin As Double = -10
        Public Property YMax As Double = 110

        ''' <summary>
        ''' Margins are in pixels; the large bottom margin leaves room for multi-line tick labels
        ''' and the legend drawn below the plot.
        ''' </summary>
        Public Property MarginLeft As Integer = 50
        Public Property MarginRight As Integer = 20
        Public Property MarginTop As Integer = 50
        Public Property MarginBottom As Integer = 120

        Public Property InitialXMin As Double = 0
        Public Property InitialXMax As Double = 100
        Public Property InitialYMin As Double = -10
        Public Property InitialYMax As Double = 110

        ''' <summary>
        ''' Property initializers run before this body, so the Initial values start equal to the
        ''' default ranges; later changes come only through the control's axis properties.
        ''' </summary>
        Public Sub New()
            InitialXMin = XMin
            InitialXMax = XMax
            InitialYMin = YMin
            InitialYMax = YMax
        End Sub

        ''' <summary>
        ''' Example: an 800 by 600 control gives Rectangle(50, 50, 730, 430). A control smaller than
        ''' the margins yields zero or negative size, which callers check before drawing.
        ''' </summary>
        Public Function GetPlotArea(width As Integer, height As Integer) As Rectangle
            Return New Rectangle(MarginLeft, MarginTop,
                               width - MarginLeft - MarginRight,
                               height - MarginTop - MarginBottom)
        End Function

        ''' <summary>
        ''' Maps linearly, flipping Y because screen Y grows downward. Example with X 0..100, Y
        ''' -10..110 and plot (50, 50, 730, 430): world (50, 50) gives X = 50 + 0.5 * 730 = 415 and
        ''' Y = 480 - (60 / 120) * 430 = 265. Returns PointF.Empty, the point (0, 0), for an empty
        ''' plot or a zero-width range instead of an infinite or NaN result.
        ''' </summary>
        Public Function WorldToScreen(worldX As Double, worldY As Double, plotArea As Rectangle) As PointF
            If plotArea.Width <= 0 OrElse plotArea.Height <= 0 Then Return PointF.Empty

            Dim dataWidth = XMax - XMin
            Dim dataHeight = YMax - YMin

            If dataWidth = 0 OrElse dataHeight = 0 Then Return PointF.Empty

            Dim screenX = plotArea.Left + ((worldX - XMin) / dataWidth) * plotArea.Width
            Dim screenY = plotArea.Bottom - ((worldY - YMin) / dataHeight) * plotArea.Height

            Return New PointF(CSng(screenX), CSng(screenY))
        End Function

        ''' <summary>
        ''' Inverse of WorldToScreen; it measures Y down from the plot top against YMax, which
        ''' matches measuring up from the bottom against YMin. Integer operands of / give Double in
        ''' Visual Basic, so nothing is truncated before scaling, and the result is narrowed to
        ''' Single. With a zero data range every pixel maps to XMin or YMax.
        ''' </summary>
        Public Function ScreenToWorld(screenX As Integer, screenY As Integer, plotArea As Rectangle) As PointF
            If plotArea.Width <= 0 OrElse plotArea.Height <= 0 Then Return PointF.Empty

            Dim dataWidth = XMax - XMin
            Dim dataHeight = YMax - YMin

            Dim worldX = XMin + ((screenX - plotArea.Left) / plotArea.Width) * dataWidth
            Dim worldY = YMax - ((screenY - plotArea.Top) / plotArea.Height) * dataHeight

            Return New PointF(CSng(worldX), CSng(worldY))
        End Function

        ''' <summary>
        ''' Restores the ranges last recorded by the control's axis properties; margins are
        ''' untouched.
        ''' </summary>
        Public Sub Reset()
            XMin = InitialXMin
            XMax = InitialXMax
            YMin = InitialYMin
            YMax = InitialYMax
        End Sub
    End Class

    ''' <summary>
    ''' A vertical line at a world X. Its color and style are fixed when it is added, so toggling
    ''' DarkMode later does not recolor existing guides.
    ''' </summary>
    Public Class GuideLine
        Public Property X As Double
        Public Property Color As Color
        Public Property IsVisible As Boolean = True
        Public Property LineStyle As DashStyle = DashStyle.Solid
        Public Property Width As Single = 1.0F
    End Class

    Public Class CustomTick
        Public Property Position As Double
        Public Property Label As String
        Public Property IsVisible As Boolean = True
    End Class

    ''' <summary>
    ''' A shaded band between world X positions XStart and XEnd.
    ''' </summary>
    Public Class GapRegion
        Public Property XStart As Double
        Public Property XEnd As Double
        Public Property Duration As TimeSpan
        Public Property IsVisible As Boolean = True
    End Class

    Public Enum InteractionMode
        Zoom
        Pan
    End Enum

    ''' <summary>
    ''' Carries world coordinates; both are -1 when the cursor has left the plot area or the
    ''' control.
    ''' </summary>
    Public Class CrosshairEventArgs
        Inherits EventArgs
        Public Property X As Double
        Public Property Y As Double
    End Class

    ''' <summary>
    ''' Raised from mouse moves, enter and leave; during a drag it is raised only while the cursor
    ''' is inside the plot area.
    ''' </summary>
    Public Event CrosshairMoved As EventHandler(Of CrosshairEventArgs)
    ''' <summary>
    ''' Raised when the ranges change through ResetView, ZoomToArea, panning, rectangle zoom or the
    ''' wheel; the axis property setters do not raise it.
    ''' </summary>
    Public Event ViewChanged As EventHandler
    Public Event RightMouseClick As EventHandler(Of RightMouseClickEventArgs)

    ''' <summary>
    ''' World position of a right-button press inside the plot area, plus the client pixel position
    ''' it came from.
    ''' </summary>
    Public Class RightMouseClickEventArgs
        Inherits EventArgs
        Public Property X As Double
        Public Property Y As Double
        Public Property ScreenX As Integer
        Public Property ScreenY As Integer
    End Class

    ''' <summary>
    ''' Receives only the world X of the crosshair, and is skipped whenever that X is negative.
    ''' </summary>
    Public Property OnCrosshairMovedCallback As Action(Of Double)

    ''' <summary>
    ''' The single viewport shared by painting and mouse handling.
    ''' </summary>
    Private viewport As New GraphViewport
    ''' <summary>
    ''' Keyed by curve name, so adding a curve with an existing name replaces its data in place.
    ''' </summary>
    Private curves As New Dictionary(Of String, CurveData)
    ''' <summary>
    ''' Three guide families drawn by the same logic but switched on and off separately by the Show
    ''' properties.
    ''' </summary>
    Private dayGuides As New List(Of GuideLine)
    Private hourGuides As New List(Of GuideLine)
    Private fileGuides As New List(Of GuideLine)
    Private gapRegions As New List(Of GapRegion)
    Private customXTicks As New List(Of CustomTick)
    Private isDarkMode As Boolean = False

    ''' <summary>
    ''' -1 marks the crosshair as hidden. OnPaint draws it only when both coordinates are at least
    ''' zero, so a cursor over negative world values shows no crosshair.
    ''' </summary>
    Private crosshairX As Double = -1
    Private crosshairY As Double = -1

    ''' <summary>
    ''' Drag state: each left-button press starts at most one of panning and zooming, and mouse up
    ''' clears both.
    ''' </summary>
    Private isPanning As Boolean = False
    Private panStartPoint As Point
    Private isZooming As Boolean = False
    Private zoomStartPoint As Point
    Private zoomEndPoint As Point

    ''' <summary>
    ''' Theme colors filled by UpdateColors; painting clears with backgroundColor rather than
    ''' BackColor.
    ''' </summary>
    Private gridColor As Color
    Private axisColor As Color
    Private textColor As Color
    Private backgroundColor As Color

    ''' <summary>
    ''' Fonts created in the constructor and released in Dispose.
    ''' </summary>
    Private axisFont As Font
    Private legendFont As Font
    Private titleFont As Font
    Private graphTitle As String = ""

    Public Property ShowDayGuides As Boolean = True
    Public Property ShowHourGuides As Boolean = True
    Public Property ShowFileGuides As Boolean = True
    Public Property ShowGapRegions As Boolean = True

    Private currentInteractionMode As InteractionMode = InteractionMode.Zoom

    ''' <summary>
    ''' Double buffering keeps the full repaint that follows every Invalidate from flickering.
    ''' ResizeRedraw repaints on resize because the plot area depends on the control size.
    ''' </summary>
    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or
                ControlStyles.UserPaint Or
                ControlStyles.DoubleBuffer Or
                ControlStyles.OptimizedDoubleBuffer Or
                ControlStyles.ResizeRedraw, True)

        Me.BackColor = Color.White
        Me.ForeColor = Color.Black

        axisFont = New Font("Arial", 8)
        legendFont = New Font("Arial", 8)
        titleFont = New Font("Arial", 10, FontStyle.Bold)

        ' Must run before the first paint so the theme colors are set.
        UpdateColors()

        ' The control handles its own mouse events through these handlers rather than through the
        ' On* overrides.
        AddHandler MouseDown, AddressOf OnMouseDownHandler
        AddHandler MouseMove, AddressOf OnMouseMoveHandler
        AddHandler MouseUp, AddressOf OnMouseUpHandler
        AddHandler MouseWheel, AddressOf OnMouseWheelHandler
        AddHandler MouseLeave, AddressOf OnMouseLeaveHandler
        AddHandler MouseEnter, AddressOf OnMouseEnterHandler
    End Sub

    ''' <summary>
    ''' Only a real change recomputes colors and repaints.
    ''' </summary>
    Public Property DarkMode As Boolean
        Get
            Return isDarkMode
        End Get
        Set(value As Boolean)
            If isDarkMode <> value Then
                isDarkMode = value
                UpdateColors()
                Invalidate()
            End If
        End Set
    End Property

    Public Property Title As String
        Get
            Return graphTitle
        End Get
        Set(value As String)
            graphTitle = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Each axis setter also stores the value as the Initial bound, so ResetView returns to it; the
    ''' getters report the current, possibly panned or zoomed, bounds.
    ''' </summary>
    Public Property YAxisMin As Double
        Get
            Return viewport.YMin
        End Get
        Set(value As Double)
            viewport.YMin = value
            viewport.InitialYMin = value
            Invalidate()
        End Set
    End Property

    Public Property YAxisMax As Double
        Get
            Return viewport.YMax
        End Get
        Set(value As Double)
            viewport.YMax = value
            viewport.InitialYMax = value
            Invalidate()
        End Set
    End Property

    Public Property XAxisMin As Double
        Get
            Return viewport.XMin
        End Get
        Set(value As Double)
            viewport.XMin = value
            viewport.InitialXMin = value
            Invalidate()
        End Set
    End Property

    Public Property XAxisMax As Double
        Get
            Return viewport.XMax
        End Get
        Set(value As Double)
            viewport.XMax = value
            viewport.InitialXMax = value
            Invalidate()
        End Set
    End Property

    Public Property GraphInteractionMode As InteractionMode
        Get
            Return currentInteractionMode
        End Get
        Set(value As InteractionMode)
            currentInteractionMode = value
        End Set
    End Property

    ''' <summary>
    ''' Only the theme colors change here. Guide colors are chosen when each guide is added, and the
    ''' gap and crosshair colors are picked at draw time.
    ''' </summary>
    Private Sub UpdateColors()
        If isDarkMode Then
            backgroundColor = Color.FromArgb(25, 25, 25)
            gridColor = Color.FromArgb(60, 60, 60)
            axisColor = Color.FromArgb(200, 200, 200)
            textColor = Color.FromArgb(200, 200, 200)
        Else
            backgroundColor = Color.White
            gridColor = Color.FromArgb(230, 230, 230)
            axisColor = Color.Black
            textColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Pairs values up to the shorter array and ignores extra entries in the longer one; both
    ''' arrays must be non-null because their Length is read. Points whose Y is NaN or infinite are
    ''' dropped, while X is not checked here. A reused curve keeps its IsVisible setting.
    ''' </summary>
    Public Sub AddCurve(name As String, xValues As Double(), yValues As Double(), color As Color,
                        Optional width As Single = 2.0F, Optional lineStyle As DashStyle = DashStyle.Solid)
        Dim curve As CurveData
        If curves.ContainsKey(name) Then
            curve = curves(name)
            curve.Points.Clear()
        Else
            curve = New CurveData With {.Name = name}
            curves(name) = curve
        End If

        curve.Color = color
        curve.Width = width
        curve.LineStyle = lineStyle

        For i = 0 To Math.Min(xValues.Length, yValues.Length) - 1
            If Not Double.IsNaN(yValues(i)) AndAlso Not Double.IsInfinity(yValues(i)) Then
                curve.Points.Add(New PointF(CSng(xValues(i)), CSng(yValues(i))))
            End If
        Next

        ' Sorting by X is required, because DrawCurves scans from each end for the first and last
        ' points inside the viewport and joins points in list order. OrderBy is stable, so points
        ' with equal X keep their input order.
        curve.Points = curve.Points.OrderBy(Function(p) p.X).ToList()
        Invalidate()
    End Sub

    Public Sub RemoveCurve(name As String)
        If curves.ContainsKey(name) Then
            curves.Remove(name)
            Invalidate()
        End If
    End Sub

    Public Sub ClearCurves()
        curves.Clear()
        Invalidate()
    End Sub

    Public Sub SetCurveVisibility(name As String, visible As Boolean)
        If curves.ContainsKey(name) Then
            curves(name).IsVisible = visible
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored object itself, so changes made through it appear only after something
    ''' else triggers a repaint.
    ''' </summary>
    Public Function GetCurve(name As String) As CurveData
        If curves.ContainsKey(name) Then
            Return curves(name)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the dictionary's live key collection, which reflects later adds and removes.
    ''' </summary>
    Public Function GetCurveNames() As IEnumerable(Of String)
        Return curves.Keys
    End Function

    ''' <summary>
    ''' Each Add*Guide call appends, so adding the same X twice draws two overlapping lines.
    ''' </summary>
    Public Sub AddDayGuide(x As Double)
        Dim guide = New GuideLine()
        guide.X = x
        guide.Color = If(isDarkMode, Color.FromArgb(255, 150, 100), Color.FromArgb(255, 107, 53))
        guide.LineStyle = DashStyle.Solid
        guide.Width = 1.0F
        dayGuides.Add(guide)
        Invalidate()
    End Sub

    Public Sub AddHourGuide(x As Double)
        Dim guide = New GuideLine()
        guide.X = x
        guide.Color = If(isDarkMode, Color.FromArgb(100, 150, 200), Color.FromArgb(100, 150, 255))
        guide.LineStyle = DashStyle.Dot
        guide.Width = 1.0F
        hourGuides.Add(guide)
        Invalidate()
    End Sub

    Public Sub AddFileGuide(x As Double)
        Dim guide = New GuideLine()
        guide.X = x
        guide.Color = If(isDarkMode, Color.FromArgb(150, 100, 200), Color.FromArgb(150, 50, 200))
        guide.LineStyle = DashStyle.Dash
        guide.Width = 2.0F
        fileGuides.Add(guide)
        Invalidate()
    End Sub

    ''' <summary>
    ''' If XStart is greater than XEnd, DrawGapRegions still draws the band, but only 1 pixel wide
    ''' at XStart, because its width is clamped to at least one.
    ''' </summary>
    Public Sub AddGapRegion(xStart As Double, xEnd As Double, duration As TimeSpan)
        Dim gap = New GapRegion With {
            .XStart = xStart,
            .XEnd = xEnd,
            .Duration = duration
        }
        gapRegions.Add(gap)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Clears guides and gap regions together; curves and custom ticks are kept.
    ''' </summary>
    Public Sub ClearGuides()
        dayGuides.Clear()
        hourGuides.Clear()
        fileGuides.Clear()
        gapRegions.Clear()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Always clears first, so a null array on either side leaves no ticks. Positions and labels
    ''' are paired up to the shorter array.
    ''' </summary>
    Public Sub SetCustomXTicks(tickPositions() As Double, tickLabels() As String)
        customXTicks.Clear()
        If tickPositions IsNot Nothing AndAlso tickLabels IsNot Nothing Then
            For i = 0 To Math.Min(tickPositions.Length, tickLabels.Length) - 1
                Dim tick = New CustomTick With {
                    .Position = tickPositions(i),
                    .Label = tickLabels(i)
                }
                customXTicks.Add(tick)
            Next
        End If
        Invalidate()
    End Sub

    Public Sub ClearCustomXTicks()
        customXTicks.Clear()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Restores the ranges stored by the axis properties and notifies listeners before repainting.
    ''' </summary>
    Public Sub ResetView()
        viewport.Reset()
        RaiseEvent ViewChanged(Me, EventArgs.Empty)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Sets the visible ranges without touching the Initial values, so ResetView undoes it. Ranges
    ''' are stored as given; with a zero range WorldToScreen returns the empty point, and the grid
    ''' and the axis labels are skipped.
    ''' </summary>
    Public Sub ZoomToArea(xMin As Double, xMax As Double, yMin As Double, yMax As Double)
        viewport.XMin = xMin
        viewport.XMax = xMax
        viewport.YMin = yMin
        viewport.YMax = yMax

        RaiseEvent ViewChanged(Me, EventArgs.Empty)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Layer order matters: gap bands are filled with an opaque color after curves and guides, so
    ''' they cover any line passing through them. Axes, crosshair, zoom rectangle, legend and tick
    ''' labels come last and stay on top.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        g.InterpolationMode = InterpolationMode.HighQualityBicubic

        ' Clearing with the theme color rather than BackColor is what makes DarkMode take effect.
        g.Clear(backgroundColor)

        Dim plotArea = viewport.GetPlotArea(Me.Width, Me.Height)
        ' Only the background is drawn when the control is too small to hold the margins.
        If plotArea.Width <= 0 OrElse plotArea.Height <= 0 Then Return

        If Not String.IsNullOrEmpty(graphTitle) Then
            DrawTitle(g, plotArea)
        End If

        DrawGrid(g, plotArea)
        DrawCurves(g, plotArea)
        DrawGuides(g, plotArea)
        DrawGapRegions(g, plotArea)
        DrawAxes(g, plotArea)

        If crosshairX >= 0 AndAlso crosshairY >= 0 Then
            DrawCrosshair(g, plotArea, crosshairX, crosshairY)
        End If

        If isZooming Then
            DrawZoomRectangle(g, zoomStartPoint, zoomEndPoint)
        End If

        DrawLegend(g, plotArea)

        DrawCustomXTicks(g, plotArea)
    End Sub

    Private Sub DrawTitle(g As Graphics, plotArea As Rectangle)
        Using textBrush As New SolidBrush(textColor)
            ' The title is centered over the plot area in a 30-pixel band starting 10 pixels from
            ' the top, inside the top margin.
            Dim titleRect As New RectangleF(plotArea.Left, 10, plotArea.Width, 30)
            Using sf As New StringFormat With {
                .Alignment = StringAlignment.Center,
                .LineAlignment = StringAlignment.Center
            }
                g.DrawString(graphTitle, titleFont, textBrush, titleRect, sf)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Draws 11 lines each way at every tenth of the current range, so the grid moves with the data
    ''' under pan and zoom instead of sitting at round values.
    ''' </summary>
    Private Sub DrawGrid(g As Graphics, plotArea As Rectangle)
        Using gridPen As New Pen(gridColor, 1)
            Dim xRange = viewport.XMax - viewport.XMin
            If xRange > 0 Then
                Dim xStep = xRange / 10
                For i = 0 To 10
                    Dim worldX = viewport.XMin + i * xStep
                    Dim screenPos = viewport.WorldToScreen(worldX, viewport.YMin, plotArea)
                    ' Every grid X lies within the range, so this bounds check only guards against
                    ' rounding.
                    If screenPos.X >= plotArea.Left AndAlso screenPos.X <= plotArea.Right Then
                        g.DrawLine(gridPen, screenPos.X, CSng(plotArea.Top), screenPos.X, CSng(plotArea.Bottom))
                    End If
                Next
            End If

            Dim yRange = viewport.YMax - viewport.YMin
            If yRange > 0 Then
                Dim yStep = yRange / 10
                For i = 0 To 10
                    Dim worldY = viewport.YMin + i * yStep
                    Dim screenPos = viewport.WorldToScreen(viewport.XMin, worldY, plotArea)
                    If screenPos.Y >= plotArea.Top AndAlso screenPos.Y <= plotArea.Bottom Then
                        g.DrawLine(gridPen, CSng(plotArea.Left), screenPos.Y, CSng(plotArea.Right), screenPos.Y)
                    End If
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Each band is trimmed to the visible X range. A band narrower than one pixel on screen is
    ''' widened to one so it stays visible.
    ''' </summary>
    Private Sub DrawGapRegions(g As Graphics, plotArea As Rectangle)
        If Not ShowGapRegions Then Return

        Dim gapColor = If(isDarkMode, Color.FromArgb(255, 80, 80, 80), Color.FromArgb(255, 200, 200, 200))

        Using gapBrush As New SolidBrush(gapColor)
            For Each gap In gapRegions
                If Not gap.IsVisible Then Continue For

                If gap.XEnd < viewport.XMin OrElse gap.XStart > viewport.XMax Then
                    Continue For
                End If

                Dim startScreenPos = viewport.WorldToScreen(Math.Max(gap.XStart, viewport.XMin),
                                                            viewport.YMin, plotArea)
                Dim endScreenPos = viewport.WorldToScreen(Math.Min(gap.XEnd, viewport.XMax),
                                                          viewport.YMin, plotArea)

                Dim width = Math.Max(1.0F, endScreenPos.X - startScreenPos.X)
                Dim rectF = New RectangleF(startScreenPos.X, CSng(plotArea.Top), width, CSng(plotArea.Height))

                g.FillRectangle(gapBrush, rectF)

                ' The dashed border uses a semi-transparent gray, unlike the opaque fill.
                Using borderPen As New Pen(If(isDarkMode,
                                            Color.FromArgb(200, 120, 120, 120),
                                            Color.FromArgb(180, 150, 150, 150)), 1.5F)
                    borderPen.DashStyle = DashStyle.Dash
                    g.DrawRectangle(borderPen, rectF.X, rectF.Y, rectF.Width, rectF.Height)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' All three families use the same logic: guides outside the visible X range are skipped, and
    ''' the rest span the full plot height.
    ''' </summary>
    Private Sub DrawGuides(g As Graphics, plotArea As Rectangle)
        If ShowDayGuides Then
            For Each guide In dayGuides
                If Not guide.IsVisible Then Continue For
                If guide.X < viewport.XMin OrElse guide.X > viewport.XMax Then Continue For

                Dim screenPos = viewport.WorldToScreen(guide.X, viewport.YMin, plotArea)
                Using guidePen As New Pen(guide.Color, guide.Width)
                    guidePen.DashStyle = guide.LineStyle
                    g.DrawLine(guidePen, screenPos.X, CSng(plotArea.Top), screenPos.X, CSng(plotArea.Bottom))
                End Using
            Next
        End If

        If ShowHourGuides Then
            For Each guide In hourGuides
                If Not guide.IsVisible Then Continue For
                If guide.X < viewport.XMin OrElse guide.X > viewport.XMax Then Continue For
                Dim screenPos = viewport.WorldToScreen(guide.X, viewport.YMin, plotArea)
                Using guidePen As New Pen(guide.Color, guide.Width)
                    guidePen.DashStyle = guide.LineStyle
                    g.DrawLine(guidePen, screenPos.X, CSng(plotArea.Top), screenPos.X, CSng(plotArea.Bottom))
                End Using
            Next
        End If

        If ShowFileGuides Then
            For Each guide In fileGuides
                If Not guide.IsVisible Then Continue For
                If guide.X < viewport.XMin OrElse guide.X > viewport.XMax Then Continue For
                Dim screenPos = viewport.WorldToScreen(guide.X, viewport.YMin, plotArea)
                Using guidePen As New Pen(guide.Color, guide.Width)
                    guidePen.DashStyle = guide.LineStyle
                    g.DrawLine(guidePen, screenPos.X, CSng(plotArea.Top), screenPos.X, CSng(plotArea.Bottom))
                End Using
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only the Y axis gets numeric labels: six values at fifths of the range, rounded to whole
    ''' numbers. Example: Y -10..110 gives -10, 14, 38, 62, 86 and 110. X labels come only from
    ''' custom ticks.
    ''' </summary>
    Private Sub DrawAxes(g As Graphics, plotArea As Rectangle)
        Using axisPen As New Pen(axisColor, 2)
            g.DrawLine(axisPen, plotArea.Left, plotArea.Bottom, plotArea.Right, plotArea.Bottom)
            g.DrawLine(axisPen, plotArea.Left, plotArea.Top, plotArea.Left, plotArea.Bottom)
        End Using

        Using textBrush As New SolidBrush(textColor)
            Dim yRange = viewport.YMax - viewport.YMin
            If yRange > 0 Then
                Dim yStep = yRange / 5
                For i = 0 To 5
                    Dim worldY = viewport.YMin + i * yStep
                    Dim screenPos = viewport.WorldToScreen(viewport.XMin, worldY, plotArea)
                    Dim labelText = worldY.ToString("F0")
                    Dim labelSize = g.MeasureString(labelText, axisFont)
                    ' Labels end 5 pixels left of the axis and are vertically centered on their
                    ' value.
                    g.DrawString(labelText, axisFont, textBrush,
                               plotArea.Left - labelSize.Width - 5,
                               screenPos.Y - labelSize.Height / 2)
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Hidden curves and curves with fewer than two points are skipped, because DrawLines needs at
    ''' least two points.
    ''' </summary>
    Private Sub DrawCurves(g As Graphics, plotArea As Rectangle)
        For Each kvp In curves
            Dim curve = kvp.Value
            If Not curve.IsVisible OrElse curve.Points.Count < 2 Then Continue For

            Using curvePen As New Pen(curve.Color, curve.Width)
                curvePen.DashStyle = curve.LineStyle

                ' Create list of screen points with proper data range
                Dim screenPoints As New List(Of PointF)()

                ' Add some margin points outside viewport to ensure we draw across entire area
                Dim startIdx As Integer = -1
                ' startIdx becomes the point just before the first one at or past XMin, so the
                ' line runs in from the left edge. Example: X values 0, 10, 20, 30 with XMin 15
                ' give startIdx 1, the point at X = 10. If no point reaches XMin, startIdx stays
                ' -1 and is reset to 0 below, so the whole curve is drawn.
                For i As Integer = 0 To curve.Points.Count - 1
                    If curve.Points(i).X >= viewport.XMin Then
                        startIdx = If(i > 0, i - 1, i)
                        Exit For
                    End If
                Next

                If startIdx < 0 Then startIdx = 0

                Dim endIdx As Integer = curve.Points.Count - 1
                ' Mirror search from the end: endIdx is the point just after the last one at or
                ' before XMax. With X values 0, 10, 20, 30 and XMax 25 it is 3. If no point is at
                ' or before XMax, endIdx stays at the last index.
                For i As Integer = curve.Points.Count - 1 To 0 Step -1
                    If curve.Points(i).X <= viewport.XMax Then
                        endIdx = If(i < curve.Points.Count - 1, i + 1, i)
                        Exit For
                    End If
                Next

                ' A bound only; the search never yields an index past the end.
                If endIdx >= curve.Points.Count Then endIdx = curve.Points.Count - 1

                ' Draw all points from startIdx to endIdx without filtering by screen coordinates
                For i = startIdx To endIdx
                    Dim worldPt = curve.Points(i)

                    ' Calculate screen position (no clipping)
                    If Not Single.IsNaN(worldPt.X) AndAlso Not Single.IsNaN(worldPt.Y) AndAlso
                       Not Single.IsInfinity(worldPt.X) AndAlso Not Single.IsInfinity(worldPt.Y) Then

                        ' WorldToScreen can return the empty point when the plot or data range is
                        ' degenerate; the checks below catch only non-finite results.
                        Dim screenPos = viewport.WorldToScreen(worldPt.X, worldPt.Y, plotArea)

                        If Not Single.IsNaN(screenPos.X) AndAlso Not Single.IsNaN(screenPos.Y) AndAlso
                           Not Single.IsInfinity(screenPos.X) AndAlso Not Single.IsInfinity(screenPos.Y) Then

                            ' Clamp Y to prevent extreme values, but keep X unclipped for horizontal continuity
                            Dim clampedY As Single = screenPos.Y
                            ' The 500-pixel limit keeps coordinates of far off-screen points
                            ' bounded, while segments crossing the plot still enter from beyond
                            ' its edges.
                            If clampedY < plotArea.Top - 500 Then clampedY = plotArea.Top - 500
                            If clampedY > plotArea.Bottom + 500 Then clampedY = plotArea.Bottom + 500

                            ' Don't clamp X - let the full data range flow across
                            Dim clampedX As Single = screenPos.X

                            ' Only clamp if extremely far off-screen
                            If clampedX < plotArea.Left - 500 Then clampedX = plotArea.Left - 500
                            If clampedX > plotArea.Right + 500 Then clampedX = plotArea.Right + 500

                            screenPoints.Add(New PointF(clampedX, clampedY))
                        End If
                    End If
                Next

                ' Draw the connected line
                If screenPoints.Count >= 2 Then
                    ' Points are joined in index order, which is X order because AddCurve sorts
                    ' them.
                    g.DrawLines(curvePen, screenPoints.ToArray())
                End If
            End Using
        Next
    End Sub

    ''' <summary>
    ''' The crosshair is hidden when its stored position falls outside the current ranges, which can
    ''' happen after the view changes without a mouse move.
    ''' </summary>
    Private Sub DrawCrosshair(g As Graphics, plotArea As Rectangle, x As Double, y As Double)
        If x < viewport.XMin OrElse x > viewport.XMax Then Return
        If y < viewport.YMin OrElse y > viewport.YMax Then Return

        Dim screenPos = viewport.WorldToScreen(x, y, plotArea)
        Dim crosshairColor = If(isDarkMode, Color.FromArgb(200, 200, 200), Color.Black)

        Using crosshairPen As New Pen(crosshairColor, 1)
            crosshairPen.DashStyle = DashStyle.Dash
            g.DrawLine(crosshairPen, screenPos.X, CSng(plotArea.Top), screenPos.X, CSng(plotArea.Bottom))
            g.DrawLine(crosshairPen, CSng(plotArea.Left), screenPos.Y, CSng(plotArea.Right), screenPos.Y)
        End Using
    End Sub

    ''' <summary>
    ''' Normalizes the drag so it works in any direction; the pen is blue in both themes.
    ''' </summary>
    Private Sub DrawZoomRectangle(g As Graphics, startPoint As Point, endPoint As Point)
        Dim rect As New Rectangle(
            Math.Min(startPoint.X, endPoint.X),
            Math.Min(startPoint.Y, endPoint.Y),
            Math.Abs(endPoint.X - startPoint.X),
            Math.Abs(endPoint.Y - startPoint.Y)
        )

        Using zoomPen As New Pen(Color.Blue, 1)
            zoomPen.DashStyle = DashStyle.Dash
            g.DrawRectangle(zoomPen, rect)
        End Using
    End Sub

    ''' <summary>
    ''' The legend sits below the tick labels, so its offset comes from the tallest visible in-range
    ''' tick label. With ticks set but none in range the offset is 0; with no ticks at all it
    ''' reserves two axis-font lines plus 8. Visible curves share the plot width equally, in
    ''' dictionary order.
    ''' </summary>
    Private Sub DrawLegend(g As Graphics, plotArea As Rectangle)
        Dim visibleCurves = curves.Values.Where(Function(c) c.IsVisible).ToList()
        If visibleCurves.Count = 0 Then Return

        ' Calculate maximum height of custom X tick labels
        Dim maxTickLabelHeight As Single = 0
        If customXTicks.Count > 0 Then
            For Each tick In customXTicks
                If tick.IsVisible AndAlso tick.Position >= viewport.XMin AndAlso tick.Position <= viewport.XMax Then
                    ' Splits on CR LF only, as DrawCustomXTicks does, so both count the same
                    ' lines.
                    Dim lines = tick.Label.Split(New String() {vbCrLf}, StringSplitOptions.None)
                    Dim totalHeight = lines.Length * axisFont.Height + 8
                    If totalHeight > maxTickLabelHeight Then
                        maxTickLabelHeight = totalHeight
                    End If
                End If
            Next
        Else
            ' Default offset for legend if no custom ticks
            maxTickLabelHeight = axisFont.Height * 2 + 8
        End If

        Dim legendY As Integer = plotArea.Bottom + CInt(maxTickLabelHeight) + 15
        Dim legendX As Integer = plotArea.Left
        ' Example: a 730-pixel plot with 2 curves gives itemWidth 365 and lineWidth CInt(54.75) =
        ' 55, and the sample line starts 155 pixels into the item so it is centered; the name is
        ' centered under it.
        Dim itemWidth As Integer = CInt(plotArea.Width / Math.Max(visibleCurves.Count, 1))
        Using textBrush As New SolidBrush(textColor)
            For i = 0 To visibleCurves.Count - 1
                Dim curve = visibleCurves(i)
                Dim itemX As Integer = legendX + i * itemWidth

                Using curvePen As New Pen(curve.Color, curve.Width)
                    Dim lineWidth As Integer = CInt(itemWidth * 0.15)
                    Dim lineX As Integer = itemX + (itemWidth - lineWidth) \ 2
                    g.DrawLine(curvePen, lineX, legendY, lineX + lineWidth, legendY)
                End Using

                Dim textX As Integer = itemX + itemWidth \ 2
                Dim textSize = g.MeasureString(curve.Name, legendFont)
                g.DrawString(curve.Name, legendFont, textBrush, textX - textSize.Width / 2, legendY + 5)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Each in-range tick draws a 5-pixel mark below the axis and its label centered under that
    ''' mark, one row per CR LF piece, starting 8 pixels below the plot bottom.
    ''' </summary>
    Private Sub DrawCustomXTicks(g As Graphics, plotArea As Rectangle)
        If customXTicks.Count = 0 Then Return

        Using textBrush As New SolidBrush(textColor)
            For Each tick In customXTicks
                If Not tick.IsVisible Then Continue For
                If tick.Position < viewport.XMin OrElse tick.Position > viewport.XMax Then Continue For

                Dim screenPos = viewport.WorldToScreen(tick.Position, viewport.YMin, plotArea)

                Using tickPen As New Pen(axisColor, 1)
                    g.DrawLine(tickPen, screenPos.X, CSng(plotArea.Bottom), screenPos.X, CSng(plotArea.Bottom + 5))
                End Using

                ' Handle multiline labels
                Dim lines = tick.Label.Split(New String() {vbCrLf}, StringSplitOptions.None)
                Dim lineHeight As Single = axisFont.Height
                Dim startY As Single = plotArea.Bottom + 8

                For i = 0 To lines.Length - 1
                    Dim labelSize = g.MeasureString(lines(i), axisFont)
                    g.DrawString(lines(i), axisFont, textBrush, screenPos.X - labelSize.Width / 2, startY + (i * lineHeight))
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Presses outside the plot area are ignored. Left alone starts a pan. Left with exactly
    ''' Control held and no other modifier starts rectangle zoom. Right raises RightMouseClick with
    ''' world coordinates.
    ''' </summary>
    Private Sub OnMouseDownHandler(sender As Object, e As MouseEventArgs)
        Dim plotArea = viewport.GetPlotArea(Me.Width, Me.Height)
        If plotArea.Contains(e.Location) Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If Control.ModifierKeys = Keys.Control Then
                    isZooming = True
                    zoomStartPoint = e.Location
                    zoomEndPoint = e.Location
                Else
                    isPanning = True
                    panStartPoint = e.Location
                End If
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                Dim worldPos = viewport.ScreenToWorld(e.X, e.Y, plotArea)
                Dim args = New RightMouseClickEventArgs() With {
                    .X = worldPos.X,
                    .Y = worldPos.Y,
                    .ScreenX = e.X,
                    .ScreenY = e.Y
                }
                RaiseEvent RightMouseClick(Me, args)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The plot area is recomputed on each move, so a resize between moves is picked up.
    ''' </summary>
    Private Sub OnMouseMoveHandler(sender As Object, e As MouseEventArgs)
        Dim plotArea = viewport.GetPlotArea(Me.Width, Me.Height)

        If isPanning Then
            ' Pans X only, by the movement since the last event, because panStartPoint moves to
            ' the current point each time. Example: 50 pixels right on a 730-pixel plot showing
            ' 100 units shifts both bounds by about -6.85, so the data follows the cursor.
            Dim deltaX = e.X - panStartPoint.X
            Dim xRange = viewport.XMax - viewport.XMin
            Dim deltaXWorld = -deltaX / plotArea.Width * xRange

            viewport.XMin += deltaXWorld
            viewport.XMax += deltaXWorld

            panStartPoint = e.Location
            RaiseEvent ViewChanged(Me, EventArgs.Empty)

            ' Trigger crosshair during pan
            If plotArea.Contains(e.Location) Then
                Dim worldPos = viewport.ScreenToWorld(e.X, e.Y, plotArea)
                crosshairX = worldPos.X
                crosshairY = worldPos.Y

                Dim args = New CrosshairEventArgs() With {.X = worldPos.X, .Y = worldPos.Y}
                ' The callback gets only non-negative X values; the event always gets both
                ' coordinates.
                If OnCrosshairMovedCallback IsNot Nothing AndAlso worldPos.X >= 0 Then
                    OnCrosshairMovedCallback.Invoke(worldPos.X)
                End If
                RaiseEvent CrosshairMoved(Me, args)
            End If
            Invalidate()
        ElseIf isZooming Then
            ' Only the end point moves here; the rectangle is applied on mouse up.
            zoomEndPoint = e.Location

            ' Trigger crosshair during zoom
            If plotArea.Contains(e.Location) Then
                Dim worldPos = viewport.ScreenToWorld(e.X, e.Y, plotArea)
                crosshairX = worldPos.X
                crosshairY = worldPos.Y

                Dim args = New CrosshairEventArgs() With {.X = worldPos.X, .Y = worldPos.Y}
                If OnCrosshairMovedCallback IsNot Nothing AndAlso worldPos.X >= 0 Then
                    OnCrosshairMovedCallback.Invoke(worldPos.X)
                End If
                RaiseEvent CrosshairMoved(Me, args)
            End If
            Invalidate()
        Else
            If plotArea.Contains(e.Location) Then
                Dim worldPos = viewport.ScreenToWorld(e.X, e.Y, plotArea)
                crosshairX = worldPos.X
                crosshairY = worldPos.Y

                Dim args = New CrosshairEventArgs() With {.X = worldPos.X, .Y = worldPos.Y}
                If OnCrosshairMovedCallback IsNot Nothing AndAlso worldPos.X >= 0 Then
                    ' In this branch any exception from the callback is swallowed; in the pan,
                    ' zoom and enter branches it propagates.
                    Try
                        OnCrosshairMovedCallback.Invoke(worldPos.X)
                    Catch ex As Exception

                    End Try
                End If
                RaiseEvent CrosshairMoved(Me, args)
                Invalidate()
            Else
                ' Leaving the plot area resets the crosshair to the hidden -1 marker and reports
                ' -1, -1 without calling the callback.
                crosshairX = -1
                crosshairY = -1

                Dim args = New CrosshairEventArgs() With {.X = -1, .Y = -1}
                RaiseEvent CrosshairMoved(Me, args)
                Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The zoom applies only when both corners lie in the plot area and the rectangle has some
    ''' width. It changes X only and leaves Y as it was. isPanning is cleared for any button.
    ''' </summary>
    Private Sub OnMouseUpHandler(sender As Object, e As MouseEventArgs)
        If isZooming Then
            Dim plotArea = viewport.GetPlotArea(Me.Width, Me.Height)

            If plotArea.Contains(zoomStartPoint) AndAlso plotArea.Contains(zoomEndPoint) Then
                Dim startWorld = viewport.ScreenToWorld(zoomStartPoint.X, zoomStartPoint.Y, plotArea)
                Dim endWorld = viewport.ScreenToWorld(zoomEndPoint.X, zoomEndPoint.Y, plotArea)

                Dim xMin = Math.Min(startWorld.X, endWorld.X)
                Dim xMax = Math.Max(startWorld.X, endWorld.X)

                If xMax > xMin Then
                    viewport.XMin = xMin
                    viewport.XMax = xMax
                    RaiseEvent ViewChanged(Me, EventArgs.Empty)
                End If
            End If

            isZooming = False
            Invalidate()
        End If

        isPanning = False
    End Sub

    ''' <summary>
    ''' Zooms X around the cursor so the world X under it stays put. Example: X 0..100, cursor at
    ''' 50, wheel up with factor 1.1: the range becomes 90.91, XMin = 50 - 50 / 1.1 = 4.55 and XMax
    ''' = 95.45. Wheel down divides by 0.9, so one step in and one step out gives a range of 101.01
    ''' rather than 100.
    ''' </summary>
    Private Sub OnMouseWheelHandler(sender As Object, e As MouseEventArgs)
        Dim plotArea = viewport.GetPlotArea(Me.Width, Me.Height)
        If plotArea.Contains(e.Location) Then
            Dim worldPos = viewport.ScreenToWorld(e.X, e.Y, plotArea)

            Dim zoomFactor As Double = If(e.Delta > 0, 1.1, 0.9)

            Dim xRange = viewport.XMax - viewport.XMin
            Dim newXRange = xRange / zoomFactor

            ' XMin must be set first because XMax is computed from the new XMin.
            viewport.XMin = worldPos.X - (worldPos.X - viewport.XMin) / zoomFactor
            viewport.XMax = viewport.XMin + newXRange
            RaiseEvent ViewChanged(Me, EventArgs.Empty)
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Always hides the crosshair and reports -1, -1, even during a drag.
    ''' </summary>
    Private Sub OnMouseLeaveHandler(sender As Object, e As EventArgs)
        crosshairX = -1
        crosshairY = -1

        Dim args = New CrosshairEventArgs() With {.X = -1, .Y = -1}
        RaiseEvent CrosshairMoved(Me, args)
        Invalidate()
    End Sub

    Private Sub OnMouseEnterHandler(sender As Object, e As EventArgs)
        ' MousePosition is in screen coordinates, so it is converted to client coordinates before
        ' the plot-area test.
        Dim screenPos = Me.PointToClient(Control.MousePosition)
        Dim plotArea = viewport.GetPlotArea(Me.Width, Me.Height)

        If plotArea.Contains(screenPos) Then
            Dim worldPos = viewport.ScreenToWorld(screenPos.X, screenPos.Y, plotArea)
            crosshairX = worldPos.X
            crosshairY = worldPos.Y

            Dim args = New CrosshairEventArgs() With {.X = worldPos.X, .Y = worldPos.Y}
            If OnCrosshairMovedCallback IsNot Nothing AndAlso worldPos.X >= 0 Then
                OnCrosshairMovedCallback.Invoke(worldPos.X)
            End If
            RaiseEvent CrosshairMoved(Me, args)
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Releases the three fonts the control created; pens and brushes are disposed where they are
    ''' made.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            If axisFont IsNot Nothing Then axisFont.Dispose()
            If legendFont IsNot Nothing Then legendFont.Dispose()
            If titleFont IsNot Nothing Then titleFont.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class

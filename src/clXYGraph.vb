#If CONFIG = "Windows" Then
Imports System.Drawing.Drawing2D
''' <summary>
''' Klasse zur Darstellung eines XY-Diagramms
''' </summary>
''' <remarks></remarks>
Public Class clXYGraph
    Private lLayoutRect As Rectangle
    ''' <summary>
    ''' Grid area in control pixels. Layout sets it and copies it into every axis, and the axes
    ''' derive their scales from it.
    ''' </summary>
    Public lGridRect As Rectangle
    Private lLegendRect As Rectangle
    Private lTitleRect As Rectangle
    Private lAxisFont As Font
    Private lTitleFont As Font
    ''' <summary>
    ''' Zeichenstift zum Zeichnen des Gitterrahmens
    ''' </summary>
    ''' <remarks></remarks>
    Public GridFramePen As New Pen(Color.DarkGray, 1)
    ''' <summary>
    ''' Farbe der Schriftzeichen im Diagramm
    ''' </summary>
    ''' <remarks></remarks>
    Public GraphTextBrush As New SolidBrush(Color.Black)
    ''' <summary>
    ''' Referenz auf das Windows-Control, auf welchem gezeichnet werden soll
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents DrawingSheet As Control
    ''' <summary>
    ''' Count of used slots. The arrays are sized with ReDim 0 To count, which leaves one extra
    ''' Nothing element at the end, so loops must use these counts rather than the array length.
    ''' </summary>
    Private NumYAxis As Integer
    Private NumCurves As Integer
    Private NumYCursors As Integer
    ''' <summary>
    ''' alle Y-Cursoren im Diagramm
    ''' </summary>
    ''' <remarks></remarks>
    Public YCursors() As clYCursor
    ''' <summary>
    ''' Wert True zeichnet das Diagramm und verarbeitet Mouse-Click-Ereignisse, false nicht
    ''' </summary>
    ''' <remarks></remarks>
    Public Visible As Boolean = False
    ''' <summary>
    ''' Haupttitel
    ''' </summary>
    ''' <remarks></remarks>
    Public MainTitle As String
    ''' <summary>
    ''' Untertitel
    ''' </summary>
    ''' <remarks></remarks>
    Public SubTitle As String
    ''' <summary>
    ''' X-Achse des Diagramms
    ''' </summary>
    ''' <remarks></remarks>
    Public XAxis As clGraphXaxis
    ''' <summary>
    ''' Y-Achse des Diagramms
    ''' </summary>
    ''' <remarks></remarks>
    Public YAxis() As clGraphYaxis
    ''' <summary>
    ''' alle Kurven des Diagramms
    ''' </summary>
    ''' <remarks></remarks>
    Public Curves() As clGraphCurve
    ''' <summary>
    ''' Zeichenstift für die Gitterlinien
    ''' </summary>
    ''' <remarks></remarks>
    Public GridPen As Pen

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="DrawingSheet">Windows-Control, in welchem das Diagramm gezeichnet wird</param>
    ''' <param name="lr">Position und Größe des Diagramms innerhalb des Controls</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DrawingSheet As Control, ByVal lr As Rectangle)
        Me.DrawingSheet = DrawingSheet
        NumYAxis = 0 : NumCurves = 0 : NumYCursors = 0
        GridPen = New Pen(Color.LightGray, 1)
        ' Default time axis from 0 to 1 s with 5 divisions until InitXAxis replaces it. It must
        ' exist before Layout, which writes its grid rect.
        XAxis = New clGraphXaxis(0, 1, 5, "s", "Time")
        Layout(lr)
    End Sub

    ''' <summary>
    ''' Fügt eine Y-Achse hinzu
    ''' </summary>
    ''' <param name="MinVal">Minimalwert der Achse</param>
    ''' <param name="MaxVal">Maximalwert der Achse</param>
    ''' <param name="NumDivs">Anzahl der Ticks auf der Achse</param>
    ''' <param name="UnitStr">Einheit der Achse</param>
    ''' <param name="LabelStr">Beschriftung der Achse</param>
    ''' <returns>Index der Achse im Array YAchse. Wird für den Aufruf von AddCurve benötigt, um die Kurve der richtigen Achse zuzuordnen.</returns>
    ''' <remarks></remarks>
    Public Function AddYAxis(ByVal MinVal As Single, ByVal MaxVal As Single, ByVal NumDivs As Integer, ByVal UnitStr As String, ByVal LabelStr As String) As Integer
        NumYAxis += 1
        ReDim Preserve YAxis(0 To NumYAxis)
        YAxis(NumYAxis - 1) = New clGraphYaxis
        YAxis(NumYAxis - 1).LabelStr = LabelStr
        YAxis(NumYAxis - 1).MinVal = MinVal
        YAxis(NumYAxis - 1).MaxVal = MaxVal
        YAxis(NumYAxis - 1).NumMainDivs = NumDivs
        YAxis(NumYAxis - 1).GridRect = lGridRect
        YAxis(NumYAxis - 1).AxisBotLeft = New Point(lGridRect.Left, lGridRect.Bottom)
        YAxis(NumYAxis - 1).AxFont = lAxisFont
        ' Only the first Y axis draws horizontal grid lines.
        If NumYAxis = 1 Then 'erste Y-Achse, zeichne Gitternetz
            YAxis(NumYAxis - 1).ShowGrid = True
        Else    ' weitere Y-Achse, verschiebe links und zeichne kein Gitter
            ' Shifts the axis baseline left of the previous axis's baseline by its AxisRect width
            ' of 3.5 font heights. With a font height of 12 px that is 42 px per axis.
            YAxis(NumYAxis - 1).AxisBotLeft.X = YAxis(NumYAxis - 2).AxisBotLeft.X - YAxis(NumYAxis - 2).AxisRect.Width
            YAxis(NumYAxis - 1).ShowGrid = False
        End If
        YAxis(NumYAxis - 1).UnitStr = UnitStr
        Return NumYAxis - 1
    End Function

    ''' <summary>
    ''' Fügt eine Kurve hinzu
    ''' </summary>
    ''' <param name="AxisIndex">Index der Y-Achse, mit welcher die Kurve verknüpft werden soll</param>
    ''' <param name="CurvePen">Zeichenstift zum Zeichnen der Kurve</param>
    ''' <param name="CurveName">Name der Kurve</param>
    ''' <returns>Index der Kurve im Array Curves</returns>
    ''' <remarks></remarks>
    Public Function AddCurve(ByVal AxisIndex As Integer, ByVal CurvePen As Pen, ByVal CurveName As String) As Integer
        ' Returns -1 if the axis index does not exist yet, so Y axes must be added before their
        ' curves.
        If AxisIndex >= NumYAxis Then Return -1
        NumCurves += 1
        ReDim Preserve Curves(0 To NumCurves)
        Curves(NumCurves - 1) = New clGraphCurve
        Curves(NumCurves - 1).CurvePen = CurvePen
        Curves(NumCurves - 1).CurveName = CurveName
        ' Stores the current XAxis object. InitXAxis creates a new one, so call it before adding
        ' curves and cursors, or they keep the old axis.
        Curves(NumCurves - 1).XAxis = XAxis
        Curves(NumCurves - 1).YAxis = YAxis(AxisIndex)
        Return NumCurves - 1
    End Function

    ''' <summary>
    ''' Fügen einen Y-Cursor hinzu
    ''' </summary>
    ''' <param name="AxisIndex">Index der Y-Achse, auf welche sich der Cursor bezieht</param>
    ''' <param name="Yvalue">Y-Wert des Cursors</param>
    ''' <returns>Index des Cursors im Array YCursors</returns>
    ''' <remarks></remarks>
    Public Function AddYCursor(ByVal AxisIndex As Integer, ByVal Yvalue As Single)
        If AxisIndex >= NumYAxis Then Return -1
        NumYCursors += 1
        ReDim Preserve YCursors(0 To NumYCursors)
        YCursors(NumYCursors - 1) = New clYCursor(XAxis, YAxis(AxisIndex))
        YCursors(NumYCursors - 1).Pen = New Pen(Color.Orange)
        YCursors(NumYCursors - 1).Y = Yvalue
        Return NumYCursors - 1
    End Function

    ''' <summary>
    ''' Berechnet die Position und Größe für die einzelnen Bereiche des Diagramms
    ''' </summary>
    ''' <param name="LayoutRect">Position und Größe des Diagramms innerhalb des Control</param>
    ''' <remarks></remarks>
    Public Sub Layout(ByVal LayoutRect As Rectangle)
        Dim gr As Rectangle
        Dim lr, tr As Rectangle
        Dim aFont, taFont As Font

        ' Fixed pixel margins around the grid. Example: LayoutRect (0, 0, 600, 400) gives grid
        ' (70, 25, 510, 320), legend at y = 375 and title at y = 0, both 30 px high.
        gr = New Rectangle(LayoutRect.Left + 70, LayoutRect.Top + 25, LayoutRect.Width - 90, LayoutRect.Height - 80)
        lr = New Rectangle(gr.Left, gr.Bottom + 30, gr.Width, 30)
        tr = New Rectangle(gr.Left, LayoutRect.Top, gr.Width, 30)
        ' Font sizes are given in pixels, like the margins above. The fonts of the previous
        ' layout are replaced in every axis below, so they are released here.
        If lAxisFont IsNot Nothing Then lAxisFont.Dispose()
        If lTitleFont IsNot Nothing Then lTitleFont.Dispose()
        aFont = New Font("arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
        taFont = New Font("arial", 16, FontStyle.Bold, GraphicsUnit.Pixel)
        Layout(LayoutRect, gr, lr, tr, aFont, taFont)
    End Sub

    ''' <summary>
    ''' Berechnet die Position und Größe für die einzelnen Bereiche des Diagramms
    ''' </summary>
    ''' <param name="LayoutRect">Position und Größe des Diagramms innerhalb des Control</param>
    ''' <param name="GridRect">Position und Größe des Diagrammgitter</param>
    ''' <param name="LegendRect">Position und Größe der Diagrammlegende</param>
    ''' <param name="TitleRect">Position und Größe des Diagrammtitels</param>
    ''' <param name="AxisFont">Schriftart zum Beschriften der Achsen</param>
    ''' <param name="TitleFont">Schriftart zum Beschriften des Titels</param>
    ''' <remarks></remarks>
    Public Sub Layout(ByVal LayoutRect As Rectangle, ByVal GridRect As Rectangle, ByVal LegendRect As Rectangle, ByVal TitleRect As Rectangle, ByVal AxisFont As Font, ByVal TitleFont As Font)
        Dim i As Integer
        lLayoutRect = LayoutRect
        lGridRect = GridRect
        lLegendRect = LegendRect
        lTitleRect = TitleRect
        lAxisFont = AxisFont
        lTitleFont = TitleFont
        XAxis.GridRect = lGridRect
        XAxis.AxFont = lAxisFont
        ' Recomputes every Y axis position the same way AddYAxis does, so the layout can be
        ' reapplied after a resize.
        For i = 0 To NumYAxis - 1
            YAxis(i).GridRect = lGridRect
            YAxis(i).AxFont = lAxisFont
            YAxis(i).AxisBotLeft = New Point(lGridRect.Left, lGridRect.Bottom)
            If i > 0 Then
                YAxis(i).AxisBotLeft.X = YAxis(i - 1).AxisBotLeft.X - YAxis(i - 1).AxisRect.Width
            End If
        Next
    End Sub

    ''' <summary>
    ''' initialisiert die X-Achse
    ''' </summary>
    ''' <param name="Min">Minimalwert der Achse</param>
    ''' <param name="Max">Maximalwert der  Achse</param>
    ''' <param name="NumDivisions">Anzahl Ticks auf der Achse</param>
    ''' <param name="Unit">Einheit der Achse</param>
    ''' <param name="Label">Beschriftung der Achse</param>
    ''' <remarks></remarks>
    Public Sub InitXAxis(ByVal Min As Single, ByVal Max As Single, ByVal NumDivisions As Integer, ByVal Unit As String, ByVal Label As String)
        ' Reapplies the stored layout so the new axis gets the grid rect and font. Curves and
        ' cursors added earlier still reference the replaced axis.
        XAxis = New clGraphXaxis(Min, Max, NumDivisions, Unit, Label)
        Layout(lLayoutRect)
    End Sub

    ''' <summary>
    ''' Zeichnet das Diagramm mit allen seinen Bestandteilen
    ''' </summary>
    ''' <param name="grf">Referenz auf das Zeichenobjekt</param>
    ''' <remarks></remarks>
    Public Sub Draw(ByVal grf As Graphics)
        Dim i As Integer
        Dim tstr As String
        Dim sz As SizeF

        ' Visible starts as False, so nothing is drawn until the caller sets it.
        If Not Visible Then Exit Sub

        If MainTitle <> "" Then
            tstr = MainTitle
            sz = grf.MeasureString(tstr, lTitleFont)
            grf.DrawString(tstr, lTitleFont, GraphTextBrush, lTitleRect.Left, lTitleRect.Top)
        End If

        If SubTitle <> "" Then
            tstr = SubTitle
            ' Placed 1.2 title heights below the title top. Without a main title sz stays zero and
            ' the subtitle starts at the title top.
            grf.DrawString(tstr, lAxisFont, GraphTextBrush, lTitleRect.Left, lTitleRect.Top + sz.Height * 1.2)
        End If

        ' Order matters: grid lines and axes first, then the frame, then curves and cursors drawn
        ' over them.
        XAxis.Draw(grf)
        For i = 0 To NumYAxis - 1
            YAxis(i).Draw(grf)
        Next i

        grf.DrawRectangle(GridFramePen, lGridRect)

        For i = 0 To NumCurves - 1
            Curves(i).Draw(grf)
        Next
        For i = 0 To NumYCursors - 1
            YCursors(i).Draw(grf)
        Next
    End Sub

    ''' <summary>
    ''' Anzeigen eines Dislogs zu Einstellung der Grenzen bei einem Mausklick innerhalb des Diagramms
    ''' </summary>
    ''' <param name="mousepos">Position des Mauszeigers innerhalb des Controls</param>
    ''' <remarks></remarks>
    Public Sub GraphClick(ByVal mousepos As Point)
        Dim i As Integer
        ' The X axis area lies below the grid, the Y axis areas to its left. Nothing here repaints
        ' after the dialog, so new limits only show once the control is redrawn.
        If Not Visible Then Exit Sub
        If XAxis.AxisRect.Contains(mousepos) Then
            XAxis.ShowSettingsDialog()
        Else
            For i = 0 To NumYAxis - 1
                If YAxis(i).AxisRect.Contains(mousepos) Then
                    YAxis(i).ShowSettingsDialog()
                End If
            Next
        End If
    End Sub

End Class
#End If

#If CONFIG = "Windows" Then
Imports System.Drawing.Drawing2D

''' <summary>
''' Klasse zum Zeichnen der X-Achse eines XY-Diagramms
''' </summary>
''' <remarks></remarks>
Public Class clGraphXaxis
    Private lMinVal As Single = 0
    Private lMaxVal As Single = 1
    Private lGridRect As Rectangle
    Private xscale As Single
    Private tmx As New Matrix
    ''' <summary>
    ''' One dialog instance per axis, reused on every click.
    ''' </summary>
    Private SettingsDialog As New fAxisSettings
    ''' <summary>
    ''' Beschriftung der Achse
    ''' </summary>
    ''' <remarks></remarks>
    Public LabelStr As String = ""
    ''' <summary>
    ''' Einheit der Achse
    ''' </summary>
    ''' <remarks></remarks>
    Public UnitStr As String = ""
    ''' <summary>
    ''' Format der Zahlen auf der Achse
    ''' </summary>
    ''' <remarks></remarks>
    Public TickFormatString As String = "0.0"
    ''' <summary>
    ''' Zeichenstift zum Zeichnen des Gitters
    ''' </summary>
    ''' <remarks></remarks>
    Public GridPen As Pen
    ''' <summary>
    ''' Zeichenstift zum Zeichnen der Achse
    ''' </summary>
    ''' <remarks></remarks>
    Public AxPen As Pen
    ''' <summary>
    ''' Schriftart zum Beschriften der Achse
    ''' </summary>
    ''' <remarks></remarks>
    Public AxFont As Font
    ''' <summary>
    ''' Farbe der Schriftzeichen der Achse
    ''' </summary>
    ''' <remarks></remarks>
    Public AxBrush As Brush
    ''' <summary>
    ''' Wert True zeichnet Gitterlinien, false nicht.
    ''' </summary>
    ''' <remarks></remarks>
    Public ShowGrid As Boolean
    ''' <summary>
    ''' Anzahl der Ticks auf der X-Achse
    ''' </summary>
    ''' <remarks></remarks>
    Public NumMainDivs As Integer
    ''' <summary>
    ''' Grenze für die automatische Berechnung der Anzahl der Ticks, wenn NumDivisions = -1 ist. Es wird der kleinste Teiler der Differenz (max-min)
    ''' kleiner als AutoDivsLimit berechnet.
    ''' </summary>
    ''' <remarks></remarks>
    Public AutoDivsLimit As Integer

    ''' <summary>
    ''' Konstruktor 
    ''' </summary>
    ''' <param name="minvalue">Minimalwert der Achse</param>
    ''' <param name="maxvalue">Maximalwert der  Achse</param>
    ''' <param name="NumDivisions">Anzahl Ticks auf der Achse</param>
    ''' <param name="unit">Einheit der Achse</param>
    ''' <param name="Label">Beschriftung der Achse</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal minvalue As Single, ByVal maxvalue As Single, ByVal NumDivisions As Integer, ByVal unit As String, ByVal Label As String)
        Dim i As Integer
        Dim DivWidth As Double
        lMinVal = minvalue
        ' Goes through the property setter after lMinVal is set, so the scale uses both new
        ' limits. lGridRect is still empty here, so xscale stays 0 until GridRect is assigned.
        MaxVal = maxvalue
        UnitStr = unit
        LabelStr = Label

        ShowGrid = True

        GridPen = New Pen(Color.LightGray)
        AxPen = New Pen(Color.Black)
        AxBrush = New SolidBrush(Color.Black)
        AxFont = New Font("Arial", 10)

        AutoDivsLimit = 12
        ' A value of -1 picks the largest count from AutoDivsLimit down to 1 that splits the range
        ' into whole-number steps, e.g. 0 to 30 gives 10. If none fits, as with a range of 0.5,
        ' NumMainDivs stays -1 and Draw shows no ticks.
        If NumDivisions = -1 Then
            For i = AutoDivsLimit To 1 Step -1
                DivWidth = (maxvalue - minvalue) / i
                If (DivWidth - Int(DivWidth)) < 0.00001 Then
                    NumDivisions = i
                    Exit For
                End If
            Next
        End If
        NumMainDivs = NumDivisions

    End Sub

    ''' <summary>
    ''' Minimalwert der Achse
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MinVal As Object
        Get
            Return lMinVal
        End Get
        Set(ByVal Value As Object)
            lMinVal = Value
            ' Each limit setter recomputes the scale. Equal limits give an infinite or NaN scale
            ' rather than an exception.
            xscale = lGridRect.Width / (lMaxVal - lMinVal)
        End Set
    End Property

    ''' <summary>
    '''  Maximalwert der Achse
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MaxVal As Object
        Get
            Return lMaxVal
        End Get
        Set(ByVal Value As Object)
            lMaxVal = Value
            xscale = lGridRect.Width / (lMaxVal - lMinVal)
        End Set
    End Property

    ''' <summary> 
    ''' Position und Größe des Diagramminnenbereiches, in des Grafikkoordinaten 
    ''' </summary>
    ''' <value></value> 
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property GridRect As Rectangle
        Get
            Return lGridRect
        End Get
        Set(ByVal Value As Rectangle)
            lGridRect = Value
            xscale = lGridRect.Width / (lMaxVal - lMinVal)
        End Set
    End Property

    ''' <summary>
    ''' Position und Größe der Achse innerhalb der Grafik 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AxisRect As Rectangle
        Get
            ' Click area for GraphClick: the full grid width below the grid, three font heights
            ' tall.
            AxisRect = New Rectangle(lGridRect.X, lGridRect.Bottom, lGridRect.Width, AxFont.Height * 3)
        End Get
    End Property

    ''' <summary>
    ''' Transformit einen X-Wert in das Pixelkooordinatensystem
    ''' </summary>
    ''' <param name="Xphy"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Xpx(ByVal Xphy As Double) As Integer
        ' Example: grid left 70, width 510 and range 0 to 10 give xscale 51 and Xpx(4) = 274.
        Return lGridRect.Left + xscale * (Xphy - lMinVal)
    End Function

    ''' <summary>
    ''' Erzeugt eine Transformationsmatrix von Drawingkoordinaten nach Pixelkoordinaten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TransformMatrix() As Matrix
        ' Returns the same matrix object on every call, so callers must clone it before changing
        ' it.
        tmx.Reset()
        tmx.Translate(Xpx(0), 0)
        ' Scale is prepended, so x is scaled first and then shifted by Xpx(0).
        tmx.Scale(xscale, 1)
        Return tmx
    End Function

    ''' <summary>
    ''' Zeichnert die X-Achse 
    ''' </summary>
    ''' <param name="grf"></param>
    ''' <remarks></remarks>
    Public Sub Draw(ByVal grf As Graphics)
        Dim i As Integer
        Dim tstr As String
        Dim sz As SizeF
        Dim TickWidth As Single
        Dim ut As Single
        Dim xval As Double
        Dim ix As Integer
        Dim ls As String

        If ShowGrid Then
            ' Only interior divisions get grid lines, since the grid frame covers both ends.
            For i = 1 To NumMainDivs - 1
                xval = MinVal + i * (MaxVal - MinVal) / NumMainDivs
                ix = Xpx(xval)
                grf.DrawLine(GridPen, ix, lGridRect.Top, ix, lGridRect.Bottom)
            Next
        End If

        TickWidth = AxFont.Height 
        ut = TickWidth * 0.5

        ' Draws NumMainDivs + 1 labelled ticks including both limits. The settings dialog keeps
        ' NumMainDivs at 1 or more, which this division needs.
        For i = 0 To NumMainDivs
            xval = lMinVal + (i * (lMaxVal - lMinVal)) / (NumMainDivs)
            ix = Xpx(xval)
            ls = Format(xval, TickFormatString)
            grf.DrawLine(AxPen, ix, lGridRect.Bottom, ix, lGridRect.Bottom + ut)

            sz = grf.MeasureString(ls, AxFont)
            ' Each label is centred on its tick, three quarters of a font height below the grid.
            ' The axis title sits two font heights below, inside AxisRect.
            grf.DrawString(ls, AxFont, AxBrush, ix - (sz.Width / 2), lGridRect.Bottom + ut * 1.5)
        Next
        tstr = LabelStr & "  [" & UnitStr & "]"
        sz = grf.MeasureString(tstr, AxFont)
        grf.DrawString(tstr, AxFont, AxBrush, lGridRect.Left + (lGridRect.Width / 2) - (sz.Width / 2), lGridRect.Bottom + (TickWidth * 2))
    End Sub

    ''' <summary>
    ''' Zeichene einen Einstellungsdialog nach Mausklick
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowSettingsDialog()
        SettingsDialog.TextBox1.Text = MinVal
        SettingsDialog.TextBox2.Text = MaxVal
        SettingsDialog.TextBox3.Text = NumMainDivs
        Dim mn, mx As Single
        Dim nd As Integer
        ' The numbers are read in the current culture. Text that does not read as a number, or
        ' fewer than one division, leaves all values unchanged, as Cancel does.
        If SettingsDialog.ShowDialog() = DialogResult.OK AndAlso Single.TryParse(SettingsDialog.TextBox1.Text, mn) AndAlso
           Single.TryParse(SettingsDialog.TextBox2.Text, mx) AndAlso Integer.TryParse(SettingsDialog.TextBox3.Text, nd) AndAlso nd > 0 Then
            MinVal = mn
            MaxVal = mx
            NumMainDivs = nd
        End If
    End Sub

End Class
#End If

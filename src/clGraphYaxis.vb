#If CONFIG = "Windows" Then
Imports System.Drawing.Drawing2D

''' <summary>
''' Klasse zum Zeichnen der Y-Achse eines XY-Diagramms
''' </summary>
''' <remarks></remarks>

Public Class clGraphYaxis
    Private lMinVal As Double = 0
    Private lMaxVal As Double = 1
    ''' <summary>
    ''' Wert true zeichnet Gitterlinien, false keine
    ''' </summary>
    ''' <remarks></remarks>
    Public ShowGrid As Boolean = True
    ''' <summary>
    ''' Zeichenstift zum Zeichnen der Gitterlinien
    ''' </summary>
    ''' <remarks></remarks>
    Public GridPen As New Pen(Color.LightGray)
    ''' <summary>
    ''' Format der Zahlendarstellung auf der Achse
    ''' </summary>
    ''' <remarks></remarks>
    Public TickFormatString As String = "0"
    ''' <summary>
    ''' Anzahl der Hauptticks auf der Y-Achse
    ''' </summary>
    ''' <remarks></remarks>
    Public NumMainDivs As Integer = 2
    ''' <summary>
    ''' Anzahl der Nebenticks auf der Y-Achse in jedem Haupttickabschnitt.
    ''' Z.B. NumMainDivs = 2, NumSubDivs = 3: Dreiteilung 
    ''' in jedem der beiden Halbbereiche. </summary>
    ''' <remarks></remarks>
    Public NumSubDivs As Integer = 0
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
    Private lGridRect As Rectangle
    ''' <summary>
    ''' Basislinie der Axe
    ''' </summary>
    ''' <remarks></remarks>
    Public AxisBotLeft As Point
    ''' <summary>
    ''' Farbe der Zeichnungsobjekte der Axe
    ''' </summary>
    ''' <remarks></remarks>
    Public AxisColor As Color = Color.Blue
    ''' <summary>
    ''' Strichstärke der Zeichnungsobjekte der Axe
    ''' </summary>
    ''' <remarks></remarks>
    Public AxisLineWidth As Integer = 1
    ''' <summary>
    ''' Zeichenstift zum Zeichnen der Achse
    ''' </summary>
    ''' <remarks></remarks>
    Public AxPen As Pen = New Pen(Color.Black)
    ''' <summary>
    ''' Schriftart zum Beschriften der Achse
    ''' </summary>
    ''' <remarks></remarks>
    Public AxFont As New Font("arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
    ''' <summary>
    ''' Farbe der Schriftzeichen auf der Achse
    ''' </summary>
    ''' <remarks></remarks>
    Public AxBrush As New SolidBrush(Color.Black)
    Private PenAxis As Pen
    Private yscale As Double
    Private tmx As New Matrix
    ''' <summary>
    ''' Rotation matrix for the vertical labels, rebuilt in every Draw.
    ''' </summary>
    Private amx As New Matrix
    Private SettingsDialog As New fAxisSettings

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
            ' As on the X axis, each setter recomputes the scale, and equal limits give an
            ' infinite or NaN scale.
            yscale = lGridRect.Height / (lMaxVal - lMinVal)
        End Set
    End Property

    ''' <summary>
    ''' Maxiamalwert der Achse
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
            yscale = lGridRect.Height / (lMaxVal - lMinVal)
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
            yscale = lGridRect.Height / (lMaxVal - lMinVal)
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
            ' Hit area left of the grid, 3.5 font heights wide and as tall as the grid. It depends
            ' only on the grid rect, not on AxisBotLeft, and its width sets the shift of the next
            ' axis.
            AxisRect = New Rectangle(lGridRect.Left - (AxFont.Height * 3.5), lGridRect.Top, (AxFont.Height * 3.5), lGridRect.Height)
        End Get
    End Property

    ''' <summary>
    ''' Transformit einen Y-Wert in das Pixelkooordinatensystem
    ''' </summary>
    ''' <param name="Yphy"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Ypx(ByVal Yphy As Double) As Integer
        ' Pixel rows grow downward, so values are subtracted from the grid bottom. Example: bottom
        ' 345, height 320 and range 0 to 100 give yscale 3.2 and Ypx(25) = 265.
        Return lGridRect.Bottom - (yscale * (Yphy - lMinVal))
    End Function

    ''' <summary>
    ''' Erzeugt eine Transformationsmatrix von Drawingkoordinaten nach Pixelkoordinaten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TransformMatrix() As Matrix
        tmx.Reset()
        tmx.Translate(0, Ypx(0))
        ' The negative scale flips y so larger values go up.
        tmx.Scale(1, -CSng(yscale))
        Return tmx
    End Function

    ''' <summary>
    ''' Zeichnet die Y-Achse 
    ''' </summary>
    ''' <param name="grf">Referenz auf das Grafikobjekt auf welchem gezeichnet werden soll</param>
    ''' <remarks></remarks>
    Public Sub Draw(ByVal grf As Graphics)
        Dim i, k As Integer
        Dim TickWidth As Single
        Dim ut As Single
        Dim yval, ysubval As Double
        Dim iy, isub As Integer
        Dim ls, tstr As String
        Dim rotmx As GraphicsContainer
        Dim sz As SizeF


        TickWidth = AxFont.Height
        ut = TickWidth * 0.5

        If ShowGrid Then
            ' Grid lines span the grid whatever AxisBotLeft is. Only the tick marks and the axis
            ' line follow the shifted baseline.
            For i = 1 To NumMainDivs - 1
                yval = MinVal + i * (MaxVal - MinVal) / NumMainDivs
                iy = Ypx(yval)
                grf.DrawLine(GridPen, lGridRect.Left, iy, lGridRect.Right, iy)
            Next
        End If
        grf.DrawLine(AxPen, AxisBotLeft.X, Ypx(lMinVal), AxisBotLeft.X, Ypx(lMaxVal))

        'Rotiert Textausrichtung um 90°
        amx.Reset()

        ' With this matrix a text point (u, v) lands at (AxisBotLeft.X + v, AxisBotLeft.Y - u). So
        ' u runs up the axis from its bottom, and negative v moves left of it.
        amx.Rotate(-90)
        amx.Translate(AxisBotLeft.X, AxisBotLeft.Y, MatrixOrder.Append)

        For i = 0 To NumMainDivs
            yval = lMinVal + (i * (lMaxVal - lMinVal)) / (NumMainDivs)
            iy = Ypx(yval)
            ls = Format(yval, TickFormatString)
            grf.DrawLine(AxPen, AxisBotLeft.X - ut, iy, AxisBotLeft.X, iy)
            If i < NumMainDivs Then
                ' A NumSubDivs of 0 or 1 draws no minor ticks, while 3 draws two per main section.
                ' They are skipped after the last main tick.
                For k = 1 To NumSubDivs - 1
                    ysubval = yval + k * (lMaxVal - lMinVal) / NumMainDivs / NumSubDivs
                    isub = Ypx(ysubval)
                    grf.DrawLine(GridPen, AxisBotLeft.X - ut, isub, AxisBotLeft.X, isub)
                    If ShowGrid Then grf.DrawLine(GridPen, lGridRect.Left, isub, lGridRect.Right, isub)
                Next
            End If

            ' The container confines the rotated transform, and EndContainer restores the previous
            ' state for the next line drawing.
            rotmx = grf.BeginContainer()
            grf.Transform = amx
            sz = grf.MeasureString(ls, AxFont)
            grf.DrawString(ls, AxFont, AxBrush, (AxisBotLeft.Y - iy) - (sz.Width / 2), CSng(-1.75 * TickWidth))
            grf.EndContainer(rotmx)
        Next

        rotmx = grf.BeginContainer()
        tstr = LabelStr & "  [" & UnitStr & "]"
        grf.Transform = amx
        sz = grf.MeasureString(tstr, AxFont)
        ' The axis title is centred along the grid height, 3.25 font heights left of the axis
        ' line, outside the tick labels at 1.75.
        grf.DrawString(tstr, AxFont, AxBrush, CSng((lGridRect.Height / 2) - (sz.Width / 2)), CSng(-3.25 * TickWidth))
        grf.EndContainer(rotmx)
    End Sub

    ''' <summary>
    ''' Zeichne einen Einstellungsdialog nach Mausklick
    ''' </summary>
    ''' <remarks></remarks>

    Public Sub ShowSettingsDialog()
        SettingsDialog.TextBox1.Text = MinVal
        SettingsDialog.TextBox2.Text = MaxVal
        SettingsDialog.TextBox3.Text = NumMainDivs
        Dim mn, mx As Single
        Dim nd As Integer
        ' Same rules as the X axis dialog: current-culture parsing, and no change on Cancel, on
        ' unreadable text or on fewer than one division.
        If SettingsDialog.ShowDialog() = DialogResult.OK AndAlso Single.TryParse(SettingsDialog.TextBox1.Text, mn) AndAlso
           Single.TryParse(SettingsDialog.TextBox2.Text, mx) AndAlso Integer.TryParse(SettingsDialog.TextBox3.Text, nd) AndAlso nd > 0 Then
            MinVal = mn
            MaxVal = mx
            NumMainDivs = nd
        End If
    End Sub


End Class
#End If

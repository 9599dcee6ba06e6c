#If CONFIG = "Windows" Then
Imports System.Drawing.Drawing2D

''' <summary>
''' Klasse zum Zeichnen einer Kurve auf einem XY-Diagramm
''' </summary>
''' <remarks></remarks>
Public Class clGraphCurve
    ''' <summary>
    ''' Zeichenstift zum Zeichnen der Kurve
    ''' </summary>
    ''' <remarks></remarks>
    Public CurvePen As Pen
    ''' <summary>
    ''' Name der Kurve
    ''' </summary>
    ''' <remarks></remarks>
    Public CurveName As String
    ''' <summary>
    ''' Array mit den zu zeichnenden Datenpunkten
    ''' </summary>
    ''' <remarks></remarks>
    Public DataPoints() As PointF

    ''' <summary>
    ''' X-Achse, mit welcher die Kurve verknüpft wird
    ''' </summary>
    ''' <remarks></remarks>
    Public XAxis As clGraphXaxis
    ''' <summary>
    ''' Achse, mit welcher die Kurve verknüpft wird
    ''' </summary>
    ''' <remarks></remarks>
    Public YAxis As clGraphYaxis
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()

    End Sub

    Private ViewPoints() As PointF 'Analogumsetzung der zu zeichnenden Datenpunkte auf den darstellbaren Wertebereich des GraphicsContainer
    Private m As New Matrix() 'Transformationsmatrix zur Visualisierung des Diagramms im BildSchirm.

    ''' <summary>
    ''' Zeichnet die Kurve mit allen Datenpunkten aus dem Array DataPoints
    ''' </summary>
    ''' <param name="grf">Referenz auf das Zeichenobjekt</param>
    ''' <remarks></remarks>
    Public Sub Draw(ByVal grf As Graphics)
        Dim i As Integer

        ' A curve without data draws nothing.
        If Not DataPoints Is Nothing Then
            For i = 0 To DataPoints.Length - 1

            Next

            ' Clone is needed because TransformMatrix returns the axis's own reused matrix, which
            ' Multiply would otherwise change. The combined matrix maps (x, y) to (Xpx(0) + xscale
            ' * x, Ypx(0) - yscale * y).
            If m IsNot Nothing Then m.Dispose()
            m = XAxis.TransformMatrix().Clone()
            m.Multiply(YAxis.TransformMatrix())

            TestDraw(grf)
        Else
        End If

    End Sub


    Private Sub TestDraw(ByVal grf As Graphics)
        Dim i As Integer
        Dim temp As New PointF
        Dim p1 As New PointF

        temp.Y = Single.NaN
        p1.Y = Single.NaN

        Dim pa(1) As PointF

        ' Fewer than two points draw nothing, since segments start at the second point.
        If DataPoints.Length = 0 Then Exit Sub

        temp = DataPoints(0)
        For i = 1 To DataPoints.Length - 1
            p1 = DataPoints(i)
            ' A NaN Y value leaves a gap, because both segments touching it are skipped.
            If Not Single.IsNaN(temp.Y) And Not Single.IsNaN(p1.Y) Then
                pa(0) = temp
                pa(1) = p1
                m.TransformPoints(pa)
                grf.DrawLines(CurvePen, pa)
            End If
            temp = p1
        Next
    End Sub



End Class
#End If

#If CONFIG = "Windows" Then
Imports System.Drawing.Drawing2D

''' <summary>
''' Klasse zum Zeichnen eines Y-Cursors in einem XY-Diagramm
''' </summary>
''' <remarks></remarks>
Public Class clYCursor

    ''' <summary>
    ''' Y-Wert des Cursors
    ''' </summary>
    ''' <remarks></remarks>
    Public Y As Single
    ''' <summary>
    ''' Zeichenstift zum Zeichnen des Cursors
    ''' </summary>
    ''' <remarks></remarks>
    Public Pen As Pen
    ''' <summary>
    ''' Referenz auf das der Cursor zugeordnete Y-Achsenobjekt
    ''' </summary>
    ''' <remarks></remarks>
    Private YAxis As clGraphYaxis
    ''' <summary>
    ''' Referenz auf das Abszissen-Achsenobjekt
    ''' </summary>
    ''' <remarks></remarks>
    Private xAxis As clGraphXaxis
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="XAxis">Abszissenachse, auf welche sich der Cursor bezieht</param>
    ''' <param name="YAxis">Ordinatenachse, auf welche sich der Cursor bezieht</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal XAxis As clGraphXaxis, ByVal YAxis As clGraphYaxis)
        ' Keeps references to the axis objects, so later limit changes on them move the cursor.
        Me.YAxis = YAxis
        Me.xAxis = XAxis
    End Sub

    ''' <summary>
    ''' Zeichnet den Y-Cursor im Diagramm 
    ''' </summary>
    ''' <param name="grf">Referenz auf das Zeichenobjekt</param>
    ''' <remarks></remarks>
    Public Sub Draw(ByVal grf As Graphics)
        ' Horizontal line across the grid width. A Y outside its axis range maps to a row outside
        ' the grid.
        grf.DrawLine(Pen, xAxis.AxisRect.Left, YAxis.Ypx(Y), xAxis.AxisRect.Right, YAxis.Ypx(Y))
    End Sub
End Class
#End If

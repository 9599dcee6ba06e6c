Imports TiltView

''' <summary>
''' The XY graph of the logger readouts: its axes, their layout and their settings dialog.
''' </summary>
Public Class GraphTests

    Private Shared Function NewGraph() As clXYGraph
        Return New clXYGraph(New PictureBox With {.Size = New Size(600, 400)}, New Rectangle(0, 0, 600, 400))
    End Function

    ''' <summary>
    ''' Clicks on a point of the graph and, in the axis settings dialog this opens, types the
    ''' values and clicks OK.
    ''' </summary>
    Private Shared Sub ClickAxis(ByVal g As clXYGraph, ByVal At As Point, ByVal Min As String, ByVal Max As String, ByVal Divisions As String)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim d As fAxisSettings = Application.OpenForms.OfType(Of fAxisSettings)().FirstOrDefault(Function(f) f.Visible)
                               If d Is Nothing Then Return
                               t.Stop()
                               d.TextBox1.Text = Min
                               d.TextBox2.Text = Max
                               d.TextBox3.Text = Divisions
                               d.BeginInvoke(Sub() d.OK_Button.PerformClick())
                           End Sub
        t.Start()
        g.GraphClick(At)
        t.Dispose()
    End Sub

    <Fact>
    Public Sub AxisDialogTakesOnlyValuesTheAxisCanDraw()
        Dim g As clXYGraph = NewGraph()
        g.Visible = True
        Dim below As New Point(g.XAxis.AxisRect.X + 10, g.XAxis.AxisRect.Y + 5)
        ClickAxis(g, below, "abc", "20", "4")
        ClickAxis(g, below, "0", "20", "0")
        Assert.Equal({0.0, 1.0}, {CDbl(g.XAxis.MinVal), CDbl(g.XAxis.MaxVal)})
        Assert.Equal(5, g.XAxis.NumMainDivs)
        Using b As New Bitmap(600, 400), grf As Graphics = Graphics.FromImage(b)
            g.Draw(grf)
        End Using
        ClickAxis(g, below, "0", "20", "4")
        Assert.Equal(20.0, CDbl(g.XAxis.MaxVal))
        Assert.Equal(4, g.XAxis.NumMainDivs)
    End Sub

    <Fact>
    Public Sub EachFurtherYAxisStandsLeftOfTheOneBefore()
        Dim g As clXYGraph = NewGraph()
        For i As Integer = 1 To 3
            g.AddYAxis(0, 100, 5, "", "")
        Next
        For Each layout As String In {"added", "laid out again"}
            Assert.True(g.YAxis(1).AxisBotLeft.X < g.YAxis(0).AxisBotLeft.X, layout)
            Assert.True(g.YAxis(2).AxisBotLeft.X < g.YAxis(1).AxisBotLeft.X, layout)
            g.InitXAxis(-4, 0, -1, "h", "Time")
        Next
    End Sub

    ''' <summary>
    ''' The label of the lower main tick stands at that tick (the axis bottom), also when minor
    ''' ticks divide the section above it. Only the labels are black here.
    ''' </summary>
    <Fact>
    Public Sub YAxisLabelsStandAtTheirMainTicks()
        Dim ax As New clGraphYaxis With {.GridRect = New Rectangle(100, 10, 300, 400), .AxisBotLeft = New Point(100, 410),
                                         .NumMainDivs = 1, .NumSubDivs = 2, .ShowGrid = False, .AxPen = Pens.White}
        Using b As New Bitmap(500, 500), grf As Graphics = Graphics.FromImage(b)
            grf.Clear(Color.White)
            ax.Draw(grf)
            ' Tick labels lie 1.75 font heights left of the axis, the axis title further left.
            Dim x0 As Integer = 100 - CInt(1.75 * ax.AxFont.Height)
            Dim black = Function(yFrom As Integer, yTo As Integer) Enumerable.Range(yFrom, yTo - yFrom).Any(
                Function(y) Enumerable.Range(x0, ax.AxFont.Height).Any(Function(x) b.GetPixel(x, y).R < 128))
            Assert.True(black(390, 430))
            Assert.False(black(150, 270))
        End Using
    End Sub

End Class

Imports TiltView

Public Class LoggerTests

    ''' <summary>
    ''' Acts as the user while "Temp/Humi" runs its modal dialogs: closes message boxes, and saves
    ''' each logger's readout once it is complete (for the 1404 once it shows live values).
    ''' </summary>
    Private Class User
        Public Messages As New List(Of String)
        Public Live As String = ""
        Public Graphed As Boolean
        Public SpanPickableInReadout As Boolean = True
        Private WithEvents Tick As New Timer With {.Interval = 200, .Enabled = True}
        Private Main As fTVmain
        Private Done As New List(Of String)
        Private Deadline As Date = Now.AddMinutes(2)

        Public Sub New(ByVal Main As fTVmain)
            Me.Main = Main
        End Sub

        Private Function Dialog(Of T As Form)(ByVal Name As String) As T
            Return DirectCast(GetType(fTVmain).GetField(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Main), T)
        End Function

        Private Sub Act() Handles Tick.Tick
            SimBusRun.CloseMessageBoxes(Messages)
            Dim l1 = Dialog(Of fLoggerDisplay)("LoggerDisplay")
            Dim l4 = Dialog(Of fLogger04Display)("Logger04Display")
            If l1.Visible AndAlso Done.Contains("activate " & l1.GetType().Name) AndAlso l1.Button1.Enabled AndAlso Once("save 1401H") Then
                Graphed = l1.PictureBox1.Visible
                l1.BeginInvoke(Sub() l1.Button1.PerformClick())
            End If
            If l4.Visible AndAlso Done.Contains("activate " & l4.GetType().Name) AndAlso l4.Button1.Enabled AndAlso l4.TextBox4.Text <> "" Then
                If Once("pick the span again 1404") Then
                    ' A second readout of the same span; no other span may be picked while it runs.
                    l4.BeginInvoke(Sub()
                                       l4.ComboBox1.SelectedIndex = -1
                                       l4.ComboBox1.Text = l4.DefaultReadTime
                                       SpanPickableInReadout = l4.ComboBox1.Enabled
                                   End Sub)
                ElseIf Once("save 1404") Then
                    Live = l4.TextBox4.Text & "/" & l4.TextBox5.Text
                    l4.BeginInvoke(Sub() l4.Button1.PerformClick())
                End If
            End If
            ' A readout or save that never ends fails the test instead of hanging it.
            For Each f As Form In {l1, l4}
                If f.Visible AndAlso Now > Deadline Then f.BeginInvoke(Sub() f.Close())
            Next
            ' Without a window manager no window gets activated; the user's click on it does.
            For Each f As Form In {l1, l4}
                If f.Visible AndAlso Once("activate " & f.GetType().Name) Then f.BeginInvoke(Sub() GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty}))
            Next
        End Sub

        Private Function Once(ByVal Action As String) As Boolean
            If Done.Contains(Action) Then Return False
            Done.Add(Action)
            Return True
        End Function

        Public Sub [Stop]()
            Tick.Stop()
        End Sub
    End Class

    Private Shared Function Rows(ByVal CsvFile As String) As String()
        Return File.ReadAllLines(CsvFile).Skip(5).ToArray()
    End Function

    <Theory>
    <InlineData("1")>
    <InlineData("2")>
    Public Sub TempHumiReadsOutSavesAndShowsLiveValues(ByVal Generation As String)
        ' The locations hold a character that file names must not: it is saved as "$".
        Using bus As New SimBusRun("UDP", Function(t) t.Replace("GENERATION=1", "GENERATION=" & Generation).Replace("LOCATION=ROOM", "LOCATION=RO/OM").Replace("LOCATION=HALL", "LOCATION=HA/LL"))
            Dim user As New User(bus.Main)
            bus.Main.ToolBarButton2.Pushed = True
            Dim t0 As Date = Now
            bus.CallMain("ToolBar1_ButtonClick", bus.Main.ToolBar1, New ToolBarButtonClickEventArgs(bus.Main.ToolBarButton2))
            user.Stop()
            Assert.Equal({"Files successfully written.", "Files successfully written."}, user.Messages.ToArray())
            Assert.True(user.Graphed)
            Assert.False(user.SpanPickableInReadout)

            ' 1401H: 4 h at one record a minute, newest first; T = -38.4 + 0.0392 * raw,
            ' RH = (T - 25) * (0.01 + 0.00008 * h) - 4 + 0.648 * h - 0.00072 * h^2.
            Dim h() As String = Rows(Path.Combine(bus.RootDir, "TEST", "11RO$OM.csv"))
            Assert.Equal(241, h.Length)
            Assert.EndsWith(";24.3;43.2;", h(240))
            Assert.EndsWith(";25.1;44.3;", h(140))
            Assert.EndsWith(";23.5;42.1;", h(40))
            Assert.True(Math.Abs((Date.Parse(h(240).Substring(0, 19)) - t0).TotalSeconds) < 60)

            ' 1404: T = (raw - 3600) / 80, RH = raw / 2; the newest record is 20 s old.
            Dim l() As String = Rows(Path.Combine(bus.RootDir, "TEST", "11HA$LL.csv"))
            Assert.Equal(241, l.Length)
            Assert.StartsWith(";25.0;45.0;", l(240).Substring(19))
            Assert.StartsWith(";26.0;46.0;", l(0).Substring(19))
            Dim newest As Date = Date.Parse(l(240).Substring(0, 19))
            Assert.True(Math.Abs((newest - t0.AddSeconds(-20)).TotalSeconds) < 60)
            Assert.Equal(newest.AddMinutes(-240), Date.Parse(l(0).Substring(0, 19)))
            Assert.True(File.Exists(Path.Combine(bus.RootDir, "TEST", "TEST.001")))

            ' Live values: T 25.0 and the Pt1000 on Aux1 at 20.0 C.
            Assert.Equal("25.0/" & If(Generation = "1", "20.0", "249.1"), user.Live)
        End Using
    End Sub

    ''' <summary>
    ''' The offset and scale found by the two-point calibration of a Pt1000 on an aux input make the
    ''' 1404's own conversion read both reference temperatures back.
    ''' </summary>
    <Fact>
    Public Sub Pt1000TwoPointCalibrationReadsItsReferencesBack()
        Dim logger As New clIXRARIX1404("5"c, Nothing)
        Dim offset, scale As Integer
        logger.Pt1000TwoPointCalibration(20.0F, 23600, 30.0F, 24450, offset, scale)
        Assert.InRange(logger.Pt1000Celsius(23600, offset, scale), 19.9F, 20.1F)
        Assert.InRange(logger.Pt1000Celsius(24450, offset, scale), 29.9F, 30.1F)
    End Sub

End Class

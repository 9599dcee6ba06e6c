Imports TiltView

Public Class TiltTests

    Private Shared Function Bubbles(ByVal bus As SimBusRun) As fTiltBubble()
        Return bus.Main.OwnedForms.OfType(Of fTiltBubble)().Where(Function(b) b.Visible).ToArray()
    End Function

    Private Shared Function Shown(ByVal b As fTiltBubble, ByVal Name As String) As String
        Return CStr(GetType(fTiltBubble).GetField(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(b))
    End Function

    Private Shared Sub ClickTiltButton(ByVal bus As SimBusRun, ByVal Pushed As Boolean)
        bus.Main.ToolBarButton1.Pushed = Pushed
        bus.CallMain("ToolBar1_ButtonClick", bus.Main.ToolBar1, New ToolBarButtonClickEventArgs(bus.Main.ToolBarButton1))
    End Sub

    ' Sends a DuPos GetValues frame and returns the reply of two tilt sensors.
    Private Shared Function GetValues(ByVal client As Net.Sockets.TcpClient) As Byte()
        client.GetStream().Write(New Byte() {0, 5, 0, 4, 0}, 0, 5)
        Dim reply(21) As Byte
        Dim n As Integer = 0
        Assert.True(SimBusRun.WaitFor(Function()
                                          If client.Available > 0 Then n += client.GetStream().Read(reply, n, reply.Length - n)
                                          Return n >= 22
                                      End Function))
        Return reply
    End Function

    <Fact>
    Public Sub MeasureTiltShowsRecordsAndServesTheComputedTilts()
        Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRARIX", "TiltView"))
        Using bus As New SimBusRun("UDP", Function(t) t.Replace("RAW=-25 40 400", "RAW=-31 52 -32"))
            bus.Main.Settings.PutItem("TILT", "CSVRECORDER", "ON")
            bus.Main.DuPos.StartServer()
            Assert.True(bus.Main.DuPos.IsTVserverRunning)
            Dim client As New Net.Sockets.TcpClient("localhost", bus.Main.DuPos.TvserverPort)

            ClickTiltButton(bus, True)
            Dim b() As fTiltBubble = Bubbles(bus)
            Assert.Equal(2, b.Length)
            Assert.True(SimBusRun.WaitFor(Function() Shown(b(0), "TiltXstr") <> "0.0°", 5000))
            Assert.Equal("5.2°", Shown(b(0), "TiltXstr"))   ' 1401AT :++L: X = B/10, Y = -A/10, T = T/16
            Assert.Equal("3.1°", Shown(b(0), "TiltYstr"))
            Assert.Equal("-2.0°C", b(0).StatusBar1.Panels(0).Text)
            Assert.Equal("1401AT3456", b(0).StatusBar1.Panels(3).Text)
            Assert.Equal("-0.7°", Shown(b(1), "TiltXstr"))  ' 1402 ++L: X = B/10, Y = A/10, T = T/10
            Assert.Equal("1.2°", Shown(b(1), "TiltYstr"))
            Assert.Equal("23.5°C", b(1).StatusBar1.Panels(0).Text)
            Assert.Equal("1.0°", b(1).StatusBar1.Panels(2).Text)

            ' A DuPos client asks for the current values: two singles (X, Y) for each tilt sensor.
            Dim reply() As Byte = GetValues(client)
            Assert.Equal(255, reply(0))
            Assert.Equal(4, reply(3))
            Assert.Equal(5.2F, BitConverter.ToSingle(reply, 6))
            Assert.Equal(3.1F, BitConverter.ToSingle(reply, 10))
            Assert.Equal(-0.7F, BitConverter.ToSingle(reply, 14))
            ' The client goes and comes back; the server serves its new connection.
            client.Close()
            client = New Net.Sockets.TcpClient("localhost", bus.Main.DuPos.TvserverPort)
            Assert.Equal(5.2F, BitConverter.ToSingle(GetValues(client), 6))

            ' The viewpoint picture of one bubble flips all of them.
            b(0).PictureBox1.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(b(0).PictureBox1, {EventArgs.Empty})
            Assert.False(b(1).IsViewFromDriverside)

            b(1).Left = 333
            ClickTiltButton(bus, False)
            Assert.Empty(Bubbles(bus))
            client.Close()
            bus.Main.DuPos.Close()
            Dim csv() As String = File.ReadAllLines(Path.Combine(bus.RootDir, "TiltRecorder", "FRONT.csv"))
            Assert.Equal("FRONT;;;", csv(0))
            Assert.EndsWith(";5.2;3.1;", csv(2))
            Dim cfg As String = File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRARIX", "TiltView", "TiltView.cfg"))
            Assert.Contains("REAR=", cfg)
            Assert.Contains(",333", cfg)
        End Using
    End Sub

    ''' <summary>
    ''' Zeroing a 1401AT undoes its measurement: the offsets it adds are its raw tilts A and B in
    ''' sensor units, for level and stitch mounts whose axis signs differ.
    ''' </summary>
    <Fact>
    Public Sub ZeroCalibrationOf1401ATOffsetsItsRawTilts()
        Using bus As New SimBusRun()
            bus.Main.TvScanSensors()
            Dim s = DirectCast(clIXRARIX1400Core.ScannedSensors(0).Sensor, clIXRARIX1401AT)
            s.ReadTedsFromSensor()
            For Each mount As String In {":+-L", ":-+S"}
                Dim x, y, t As Single
                s.Teds1401AT.MountStr = mount
                s.Teds1401AT.CalOfsA = 0
                s.Teds1401AT.CalOfsB = 0
                s.TiltMeasurement(x, y, t)
                s.CalibrateTiltZeroOffset(x, y)
                ' RAW A = -25 and B = 40 tenths of a degree: 636 * sin(-2.5°) = -27.7, 636 * sin(4.0°) = 44.4.
                Assert.Equal({-28, 44}, {s.Teds1401AT.CalOfsA, s.Teds1401AT.CalOfsB})
            Next
        End Using
    End Sub

End Class

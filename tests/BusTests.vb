Imports TiltView

''' <summary>
''' Each test starts a simulated bus on a data file, scans or queries through the run's bus
''' interface, and checks what the main window and clIXRARIX1400Core report.
''' </summary>
Public Class BusTests

    <Fact>
    Public Sub ScanOverUdpListsTheSensorsOfTheDataFile()
        Using bus As New SimBusRun()
            bus.Main.TvScanSensors()
            Dim s = clIXRARIX1400Core.ScannedSensors
            ' The data file holds five sensors, and the scan keeps their order.
            Assert.Equal(5, clIXRARIX1400Core.NumSensors.Total)
            Assert.Equal({"1401AT", "1402", "1403", "1401H", "1404"}, s.Select(Function(x) x.TypeString).ToArray())
            Assert.Equal({"3456", "10234", "5678", "7890", "11234"}, s.Select(Function(x) x.Serial).ToArray())
            Assert.Equal("1AI20", s(1).Sensor.FirmwareRevision)
            Assert.Equal("5 Sensors total.", bus.Main.StatusBar1.Panels(0).Text)
            Assert.Equal({"3456", "10234", "5678", "7890", "11234"}, bus.Main.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
            ' Both tilt types show as Tilt, the 1403 as Belt, and the 1401H and 1404 as Temp/Humi.
            Assert.Equal({"Tilt", "Tilt", "Belt", "Temp/Humi", "Temp/Humi"}, bus.Main.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray())
        End Using
    End Sub

    <Theory>
    <InlineData("IXRARIX1407")>
    <InlineData("IXRARIX1409")>
    Public Sub ScanOverIxrarixInterfacesSelectsTheBusLine(ByVal Port As String)
        Using bus As New SimBusRun(Port, Function(t) t.Replace("TYPE=1403" & vbLf, "TYPE=1403" & vbLf & "LINE=2" & vbLf))
            bus.Main.TvScanSensors()
            Assert.Equal({"1401AT", "1402", "1401H", "1404"}, clIXRARIX1400Core.ScannedSensors.Select(Function(x) x.TypeString).ToArray())
            bus.Main.RadioButton2.Checked = True
            bus.Main.TvScanSensors()
            Assert.Equal("5678", clIXRARIX1400Core.ScannedSensors.Single().Serial)
            bus.Main.RadioButton1.Checked = True
        End Using
    End Sub

    ' The bus stand-in as the bus library of PORT=DLL, on the test's data file.
    Private Shared Sub OpenBusLibrary(ByVal bus As SimBusRun)
        bus.Bif.Close()
        Dim library As String = GetType(BusSim.BusCmdInterface).Assembly.Location
        ' The trailing slash makes the startup path count as a folder; without it MakeRelativeUri
        ' would treat its last part as a file name.
        Dim rel As String = New Uri(Application.StartupPath & "/").MakeRelativeUri(New Uri(library)).ToString()
        bus.Bif.Open("DLL", rel, bus.DataFile)
    End Sub

    <Fact>
    Public Sub ScanThroughABusLibraryLoadedAsDll()
        Using bus As New SimBusRun()
            OpenBusLibrary(bus)
            bus.Main.TvScanSensors()
            Assert.Equal(5, clIXRARIX1400Core.NumSensors.Total)
            ' The second scan finds the changed serial, so the library reads the data file again
            ' for each scan.
            bus.ChangeData("SERIAL=5678", "SERIAL=5679")
            bus.Main.TvScanSensors()
            Assert.Equal("5679", clIXRARIX1400Core.ScannedSensors(2).Serial)
        End Using
    End Sub

    ''' <summary>
    ''' The bus stand-in stops, and an interface that takes the frames but never answers stands in
    ''' its place. The query runs on a thread of its own, so that a hang fails the test.
    ''' </summary>
    Private Shared Function QueryOnSilentInterface(ByVal Port As String) As Object
        Using bus As New SimBusRun(Port)
            bus.Server.Close()
            ' This socket takes whatever frames reach loopback port 13312 and answers none of
            ' them.
            Using silent As New Net.Sockets.UdpClient(New Net.IPEndPoint(Net.IPAddress.Loopback, 13312))
                Dim result As Object = Nothing
                Dim t As New Threading.Thread(Sub()
                                                  ' The answer starts as "?", so an empty result shows
                                                  ' that the query itself set it.
                                                  Dim answer As String = "?"
                                                  Try
                                                      bus.Bif.Query("#1i", answer, 200)
                                                      result = answer
                                                  Catch ex As Exception
                                                      result = ex
                                                  End Try
                                              End Sub)
                ' A background thread that never returns cannot keep the test process alive after
                ' Join gives up.
                t.IsBackground = True
                t.Start()
                Assert.True(t.Join(15000), "the query did not return")
                ' The result is either the answer string or the exception the query threw.
                Return result
            End Using
        End Using
    End Function

    <Fact>
    Public Sub QueryOverIxrarix1409WithoutAnswerGivesAnEmptyAnswer()
        Assert.Equal("", QueryOnSilentInterface("IXRARIX1409"))
    End Sub

    <Fact>
    Public Sub QueryOverIxrarix1407WithoutAnswerReportsTheError()
        Dim result As Object = QueryOnSilentInterface("IXRARIX1407")
        ' On the 1407 the missing answer is thrown as an error rather than returned as an empty
        ' answer.
        Assert.IsType(Of CommPortException)(result)
        Assert.Contains("No answer", DirectCast(result, Exception).Message)
    End Sub

    <Fact>
    Public Sub FailedQueryOfABusLibraryLeavesTheBusFreeForTheNext()
        Using bus As New SimBusRun()
            OpenBusLibrary(bus)
            Dim answer As String = ""
            ' The library fails while its data file is gone.
            File.Move(bus.DataFile, bus.DataFile & ".away")
            ' Any exception type passes; the test only needs the query to fail.
            Assert.ThrowsAny(Of Exception)(Sub() bus.Bif.Query("#1i", answer))
            File.Move(bus.DataFile & ".away", bus.DataFile)
            bus.Bif.Query("#1i", answer)
            ' The query after the file is back must succeed, which shows the failed one left the
            ' bus free; the answer is the first sensor's type and serial.
            Assert.Equal("1401AT3456", answer)
        End Using
    End Sub

End Class

Imports TiltView

Public Class SetupTests

    ''' <summary>
    ''' Clicks the sensor in the list (EditTedsRequest) and lets the user act in its setup dialog.
    ''' </summary>
    Private Shared Sub Edit(ByVal bus As SimBusRun, ByVal Index As Integer, ByVal User As Action(Of Form))
        ' done makes the user action run for one dialog only. Afterwards it proves that a setup
        ' dialog appeared at all.
        Dim done As Boolean = False
        ' An exception thrown inside the dialog's message loop, such as a failed Assert, is kept
        ' here. The dialog is then closed so EditTedsRequest can return, and the exception is
        ' thrown again on the test's side.
        Dim failure As Exception = Nothing
        Dim t As New Timer With {.Interval = 200}
        ' The dialog is modal, so EditTedsRequest blocks while it is open. This timer polls every
        ' 200 ms from inside that loop for a visible fTedsSetup.
        AddHandler t.Tick, Sub()
                               Dim f As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) TypeOf x Is fTedsSetup AndAlso x.Visible)
                               If f Is Nothing OrElse done Then Return
                               done = True
                               t.Stop()
                               ' BeginInvoke lets the tick handler finish before the user action
                               ' clicks buttons that may close the dialog.
                               f.BeginInvoke(Sub()
                                                 Try
                                                     User(f)
                                                 Catch ex As Exception
                                                     failure = ex
                                                     f.Close()
                                                 End Try
                                             End Sub)
                           End Sub
        t.Start()
        bus.Main.EditTedsRequest(Index)
        ' Stops the timer even when no dialog appeared, so it cannot fire later. Assert.True(done)
        ' then fails.
        t.Stop()
        Assert.True(done)
        If failure IsNot Nothing Then Throw failure
    End Sub

    Private Shared Sub Click(ByVal f As Form, ByVal Name As String)
        ' The control must be a direct child of the form, because Controls(Name) does not search
        ' nested containers.
        DirectCast(f.Controls(Name), Button).PerformClick()
    End Sub

    Private Shared Sub SetText(ByVal f As Form, ByVal Name As String, ByVal Text As String)
        f.Controls(Name).Text = Text
    End Sub

    ''' <summary>
    ''' Scans again and reads the sensor's TEDS anew, as the next job does.
    ''' </summary>
    Private Shared Function ReadBack(Of T As clIXRARIX1400Sensor)(ByVal bus As SimBusRun, ByVal Index As Integer) As T
        ' Rescanning first gives a sensor object from the latest scan, and ReadTedsFromSensor
        ' reloads its TEDS from the bus. The checks therefore see what the dialog wrote to the
        ' sensor.
        bus.Main.TvScanSensors()
        ' The cast throws if the sensor at Index is not of type T.
        Dim s = DirectCast(clIXRARIX1400Core.ScannedSensors(Index).Sensor, T)
        s.ReadTedsFromSensor()
        Return s
    End Function

    <Fact>
    Public Sub TiltSetupWritesWhatTheUserChanged()
        Using bus As New SimBusRun()
            ' The scan must come first so that EditTedsRequest(0) finds a sensor at index 0.
            bus.Main.TvScanSensors()
            Edit(bus, 0, Sub(f)
                             SetText(f, "TextBox3", "DOOR")
                             SetText(f, "TextBox5", "1.5")
                             SetText(f, "TextBox7", "3.5")
                             Click(f, "OK_Button")
                         End Sub)
            Dim s = ReadBack(Of clIXRARIX1401AT)(bus, 0)
            Assert.Equal("DOOR", s.BaseTeds.Location)
            Assert.Equal(1.5F, s.TiltTeds.CenterX)
            Assert.Equal(3.5F, s.TiltTeds.LevelTol)
            ' MountStr is not edited in the dialog, so it keeps the value read from the sensor.
            Assert.Equal(":++L", s.Teds1401AT.MountStr)
        End Using
    End Sub

    <Fact>
    Public Sub TiltSetupRestoresABackupWithANegativeOffset()
        ' Changes is applied to the copy of the data file before the server starts, so this sensor
        ' begins with a negative offset.
        Using bus As New SimBusRun("UDP", Function(t) t.Replace("CALOFSA=0", "CALOFSA=-5"))
            bus.Main.TvScanSensors()
            Dim messages As New List(Of String)
            ' A second timer closes any message box that the backup or restore shows and keeps its
            ' text. Assert.Empty then proves that none appeared.
            Dim user As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler user.Tick, Sub() SimBusRun.CloseMessageBoxes(messages)
            Edit(bus, 0, Sub(f)
                             SetText(f, "TextBox9", Path.Combine(bus.RootDir, "backup"))
                             ' Button1 writes the backup to the folder in TextBox9, and Button2
                             ' reads it back into the dialog.
                             Click(f, "Button1")
                             Click(f, "Button2")
                             Click(f, "OK_Button")
                             ' If OK did not close the dialog, closing it here lets
                             ' EditTedsRequest return so the checks below still run.
                             If f.DialogResult <> DialogResult.OK Then f.Close()
                         End Sub)
            user.Dispose()
            Assert.Empty(messages)
            ' The value -5 surviving backup, restore and write shows that negative offsets make
            ' the round trip.
            Assert.Equal(-5, ReadBack(Of clIXRARIX1401AT)(bus, 0).Teds1401AT.CalOfsA)
        End Using
    End Sub

    <Fact>
    Public Sub BeltSetupWritesWhatTheUserChanged()
        Using bus As New SimBusRun()
            bus.Main.TvScanSensors()
            Edit(bus, 2, Sub(f)
                             SetText(f, "TextBox4", "B7")
                             SetText(f, "TextBox7", "3200")
                             Click(f, "OK_Button")
                         End Sub)
            Dim s = ReadBack(Of clIXRARIX1403)(bus, 2)
            Assert.True(s.IsTedsValid)      ' the checksum the program wrote fits
            Assert.Equal("B7", s.BaseTeds.UserStr)
            Assert.Equal(3200, s.Teds1403.ScaleNewton)
            ' ScaleVolt is not edited, so it keeps the value from the data file.
            Assert.Equal(20000, s.Teds1403.ScaleVolt)
        End Using
    End Sub

    <Fact>
    Public Sub LoggerSetupWritesIntervalInHoursAnEmptyLocationAndResetsUptime()
        Using bus As New SimBusRun()
            bus.Main.TvScanSensors()
            Edit(bus, 3, Sub(f)
                             SetText(f, "TextBox3", "")
                             SetText(f, "TextBox5", "2")
                             ' Choosing hours recomputes TextBox7 from the value 2 before OK is
                             ' clicked.
                             DirectCast(f.Controls("ComboBox1"), ComboBox).SelectedIndex = clIXRARIX1401H.eLogIntervalUnits.hours
                             Assert.Equal("5440.0", f.Controls("TextBox7").Text)    ' 2720 records of 2 h
                             ' Button3 is the click after which Uptime reads 0 below.
                             Click(f, "Button3")
                             Click(f, "OK_Button")
                         End Sub)
            Dim s = ReadBack(Of clIXRARIX1401H)(bus, 3)
            Assert.Equal(2, s.Teds1401H.LogIntervalValue)
            Assert.Equal(clIXRARIX1401H.eLogIntervalUnits.hours, s.Teds1401H.LogIntervalUnit)
            ' An empty text is written as an empty location and is not skipped.
            Assert.Equal("", s.BaseTeds.Location)
            Assert.Equal(0, s.Teds1401H.Uptime)     ' reset after a battery change; the data file says 12 days
        End Using
    End Sub

    <Fact>
    Public Sub Logger1404SetupBacksUpRestoresAndCancels()
        Using bus As New SimBusRun()
            bus.Main.TvScanSensors()
            Dim folder As String = Path.Combine(bus.RootDir, "backup")
            Edit(bus, 4, Sub(f)
                             Assert.Equal("1AI20 / 1", f.Controls("TextBox11").Text)
                             ' The backup is taken before any edit, so it holds the sensor's
                             ' original TEDS, which the later restores bring back.
                             SetText(f, "TextBox9", folder)
                             Click(f, "Button1")
                             SetText(f, "TextBox5", "PIPE")
                             ' Unchecking item 1 leaves only Tempr in LogSensors after the write.
                             DirectCast(f.Controls("CheckedListBox1"), CheckedListBox).SetItemChecked(1, False)
                             SetText(f, "TextBox10", "10")
                             Click(f, "OK_Button")
                         End Sub)
            Dim s = ReadBack(Of clIXRARIX1404)(bus, 4)
            Assert.Equal("PIPE", s.Teds1404.LocationAux1)
            Assert.Equal(clIXRARIXLogger.eLogSensor.Tempr, s.LoggerTeds.LogSensors)
            Assert.Equal(10, s.LoggerTeds.LogIntervalValue)

            ' Restoring the backup shows the old TEDS; Cancel writes nothing.
            Edit(bus, 4, Sub(f)
                             Click(f, "Button2")
                             Assert.Equal("PT1000", f.Controls("TextBox5").Text)
                             Click(f, "Cancel_Button")
                         End Sub)
            ' The restore followed by Cancel left the sensor as the first edit wrote it.
            Assert.Equal("PIPE", ReadBack(Of clIXRARIX1404)(bus, 4).Teds1404.LocationAux1)

            ' Restore followed by OK writes the backed-up values, so the original interval of 1
            ' and both log sensors return.
            Edit(bus, 4, Sub(f)
                             Click(f, "Button2")
                             Click(f, "OK_Button")
                         End Sub)
            s = ReadBack(Of clIXRARIX1404)(bus, 4)
            Assert.Equal("PT1000", s.Teds1404.LocationAux1)
            Assert.Equal(1, s.LoggerTeds.LogIntervalValue)
            Assert.Equal(clIXRARIXLogger.eLogSensor.Tempr Or clIXRARIXLogger.eLogSensor.Humi, s.LoggerTeds.LogSensors)
        End Using
    End Sub

End Class

' Runs a modal dialog that reads the stored data out of a logger object, shows progress, can plot
' the data, exports it to files and then shows live readings. ShowDialog stores the logger and the
' plot flag, and the first Activated event does the one-time setup: layout, sensor info, the
' calibration warning, the readout format and the poll timer. Picking a time span in ComboBox1
' starts a readout, and progress comes back through the Logger.ReadoutProgress event, which
' updates the progress bar and the graph. A successful readout enables export through Button1 and
' sets IsOnlineDisplayEnabled, which lets the 4-second timer show live values in TextBox4 and
' TextBox5.
Option Explicit On
Option Strict On

Public Class fLogger04Display
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ShowDialog resets this flag, so the setup in the Activated handler runs once each time the
    ''' dialog is shown, not each time the form is reactivated.
    ''' </summary>
    Dim IsDialogInitialized As Boolean = False
    Dim AbortReadout As Boolean = False
    Dim mIsQuicklookEnabled As Boolean
    ''' <summary>
    ''' Declared WithEvents so that Logger_ReadoutProgress receives the ReadoutProgress events while
    ''' a readout runs.
    ''' </summary>
    Private WithEvents Logger As clIXRARIX1404

    ''' <summary>
    ''' Target bitmap for the graph, created in Activated at PictureBox1's size and set as
    ''' PictureBox1.Image; every Graph.Draw call draws into it.
    ''' </summary>
    Dim PictureboxImage As Bitmap

    Dim Graph As clXYGraph
    Dim PenBlack As New Pen(Color.Black)
    Dim PenBlue As New Pen(Color.Blue, 2)
    Dim PenLightBlue As New Pen(Color.SkyBlue, 2)
    Dim PenDarkBlue As New Pen(Color.DarkBlue, 2)
    Dim PenViolet As New Pen(Color.Violet, 1.5F)
    Dim PenRed As New Pen(Color.Red, 1.5F)

    '>> Graph object IDs
    Dim TemprAx As Integer
    Dim HumiAx As Integer
    Dim TemprCurve As Integer
    Dim HumiCurve As Integer
    Dim Aux1Curve As Integer
    Dim Aux2Curve As Integer
    Dim Aux3Curve As Integer
    Dim Aux4Curve As Integer
    ''' <summary>
    ''' Indexes into Graph.YCursors, returned by AddYCursor in GraphDisplayInit and moved by
    ''' ComboBox2's limit presets.
    ''' </summary>
    Dim MinLimitCursor As Integer
    Dim MaxLimitCursor As Integer

    Public RootDir As String
    Public TestNameTemplate As String
    Public DefaultReadTime As String

    ''' <summary>
    ''' Ticks every 4000 ms from Activated onward, but the handler does nothing until
    ''' IsOnlineDisplayEnabled is set.
    ''' </summary>
    Private WithEvents OnlineDisplayTimer As New Timer
    ''' <summary>
    ''' False while a readout is running, so live polling does not run at the same time as the
    ''' readout; set to True again when the readout succeeds or fails.
    ''' </summary>
    Private IsOnlineDisplayEnabled As Boolean = False
    ''' <summary>
    ''' Count of consecutive ticks whose reading was NaN, one count per textbox; one bad tick is
    ''' ignored, and two or more turn the box gold.
    ''' </summary>
    Dim CountFailsTb4 As Integer = 0
    Dim CountFailsTb5 As Integer = 0

    ''' <summary>
    ''' Stores the logger and the plot flag before the form is shown, and clears IsDialogInitialized
    ''' so that the Activated handler performs the setup for this showing.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window, ByVal Logger As clIXRARIX1404, ByVal IsQuicklookEnabled As Boolean) As System.Windows.Forms.DialogResult
        Me.Logger = Logger
        mIsQuicklookEnabled = IsQuicklookEnabled
        IsDialogInitialized = False
        Return MyBase.ShowDialog(owner)
    End Function

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Setting DialogResult closes the modal dialog; the logger is told to abort first, and the
        ' Closing handler sets the same flag again.
        Logger.AbortReadout = True
        DialogResult = DialogResult.Abort
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If ComboBox1.SelectedItem Is Nothing Then Exit Sub

        Dim TimeSpanSeconds As Integer
        Dim NrValuesPerChannel As Integer

        ' Live polling stops here and is turned back on by the Success or Failed status in
        ' Logger_ReadoutProgress.
        IsOnlineDisplayEnabled = False

        Try
            ' If parsing throws, TimeSpanSeconds stays 0 and that value is still passed to
            ' BeginReadoutData below.
            TimeSpanSeconds = Logger.ParseSecondsFromString(CStr(ComboBox1.SelectedItem))
            NrValuesPerChannel = CInt(TimeSpanSeconds / Logger.LogIntervalSeconds) + 1
        Catch ex As Exception
            NrValuesPerChannel = 32
        End Try

        ' No other span can be picked until this readout has ended.
        ComboBox1.Enabled = False
        Button1.Enabled = False
        AbortReadout = False
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True

        Cursor = Cursors.WaitCursor

        If mIsQuicklookEnabled Then
            ' The item text is split at its first space into number and unit, e.g. "6 h" gives the
            ' span 6 and the x-axis unit "h"; the unit later chooses the X scaling in
            ' GraphDisplayProgress.
            Dim timeInfo() As String = CStr(ComboBox1.SelectedItem).Split(" "c)
            GraphDisplayInit(Logger.LoggerTeds.LogSensors, Single.Parse(timeInfo(0)), timeInfo(1))
        End If

        ' Generation 2 loggers are read with the G2scaled method; this matches the format value 2
        ' set in Activated.
        If Logger.Generation = 2 Then
            Logger.BeginReadoutData(Logger.LoggerTeds.LogSensors, TimeSpanSeconds, clIXRARIXLogger.eReadoutMethod.G2scaled)
        Else
            Logger.BeginReadoutData(Logger.LoggerTeds.LogSensors, TimeSpanSeconds, clIXRARIXLogger.eReadoutMethod.standard)
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Try
            fTVmain.TestName = TextBox3.Text
            ' The CSV file is written first, but only a True result from WriteDataToIso shows the
            ' success message and closes the dialog with OK; an exception from either call keeps
            ' the dialog open.
            Logger.WriteDataToCsv(RootDir, TextBox3.Text, TextBox1.Text & TextBox2.Text)
            If Logger.WriteDataToIso(RootDir, TextBox3.Text, TextBox1.Text & TextBox2.Text) Then
                MsgBox("Files successfully written.", MsgBoxStyle.Information, "File export")
                DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            MsgBox("Files could not be written.", MsgBoxStyle.Critical, "File export")
        End Try
    End Sub

    Private Sub fLoggerDisplay_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        ' The Activated event fires again whenever the form regains focus, so this guard keeps the
        ' logger setup from running again.
        If Not IsDialogInitialized Then
            IsDialogInitialized = True

            ComboBox1.Enabled = False
            Button1.Enabled = False
            TextBox3.Text = TestNameTemplate

            IsOnlineDisplayEnabled = False

            If mIsQuicklookEnabled = True Then
                PictureBox1.Visible = True
                ' The form's height is cut to end 28 pixels below the lowest visible control: the
                ' picture box when plotting, otherwise the progress bar.
                Me.Height = PictureBox1.Top + PictureBox1.Height + 28

                ' The bitmap is rebuilt for each showing, and the previous one is disposed before
                ' it is replaced.
                If PictureboxImage IsNot Nothing Then PictureboxImage.Dispose()
                PictureboxImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                PictureBox1.Image = PictureboxImage
            Else
                PictureBox1.Visible = False
                Me.Height = ProgressBar1.Top + ProgressBar1.Height + 28
            End If

            Refresh()

            ' Must run before the reads of BaseTeds and LoggerTeds below, which use the sensor
            ' information loaded here.
            Logger.ReadTedsFromSensor()

            Label1.Text = Logger.BaseTeds.Location
            Me.Text = "Temperature & Humidity"
            If Logger.BaseTeds.UserStr <> "" Then
                Me.Text = Me.Text & "  [" & Logger.BaseTeds.UserStr & "]"
            End If

            Refresh()

            ' Adding DefaultReadTime when it is missing makes sure the text set into ComboBox1 at
            ' the end of setup names an existing item.
            If ComboBox1.FindStringExact(DefaultReadTime) = -1 Then ComboBox1.Items.Add(DefaultReadTime)

            '-----------------------------------------------------
            '>> CALIBRATION DATE NOTICE
            '-----------------------------------------------------
            Dim RecalNeeded As String = ""
            Dim CalibrationWarningInterval As Integer = 1

            Dim CalWarningSetting As String = ""
            ' The setting "2" gives a two-year interval; "0", "1", the default and any other value
            ' give one year.
            CalWarningSetting = fTVmain.Settings.GetItem("TEMP/HUMI", "CALWARNINTERVAL", "1")
            If CalWarningSetting = "0" Then
                CalibrationWarningInterval = 1
            ElseIf CalWarningSetting = "1" Then
                CalibrationWarningInterval = 1
            ElseIf CalWarningSetting = "2" Then
                CalibrationWarningInterval = 2
            End If

            ' Example: a calibration 13 months old triggers the warning with an interval of 1, but
            ' not with an interval of 2.
            If Logger.BaseTeds.CalDate.AddYears(CalibrationWarningInterval) < Now Then
                RecalNeeded = RecalNeeded & Logger.BaseTeds.CalDate.ToString("yyyy-MM-dd") & "  IXRARIX1404" & Logger.BaseTeds.Serial & "  " & Logger.BaseTeds.Location & ControlChars.NewLine
            End If


            If RecalNeeded <> "" Then
                MsgBox("These Sensors should be recalibrated:" & ControlChars.NewLine & ControlChars.NewLine & RecalNeeded & ControlChars.NewLine & "(Date shown is date of last calibration)", MsgBoxStyle.Exclamation, "Calibration Date Warning")
            End If

            If Logger.Generation = 2 Then
                ' Reads are set up for every available channel; the second argument is 2 for
                ' Generation 2 and 0 otherwise, matching the readout method chosen in ComboBox1's
                ' handler.
                Logger.SetReadoutSensorsAndFormat(CByte(Logger.LoggerTeds.ChannelsAvail), 2)
            Else
                Logger.SetReadoutSensorsAndFormat(CByte(Logger.LoggerTeds.ChannelsAvail), 0)
            End If

            OnlineDisplayTimer.Interval = 4000
            OnlineDisplayTimer.Start()
            IsOnlineDisplayEnabled = False
            TextBox4.Text = ""
            AbortReadout = False

            ' The index is cleared first, and the handler exits while SelectedItem is Nothing.
            ComboBox1.SelectedIndex = -1
            ComboBox1.Text = DefaultReadTime
            ' Selecting the first limit preset calls ComboBox2's handler, which returns at once if
            ' no graph has been built yet.
            ComboBox2.SelectedIndex = 0

        End If
    End Sub

    Private Sub Logger_ReadoutProgress(ByVal Status As clIXRARIX1400Bif.eBifStatus, ByVal PercentCompleted As Integer, ByVal SensorsInProgress As clIXRARIXLogger.eLogSensor) Handles Logger.ReadoutProgress
        Select Case Status
            Case clIXRARIX1400Bif.eBifStatus.pending
                ProgressBar1.Minimum = 0
                ProgressBar1.Maximum = 100
                ' The percent value is capped at the bar's maximum, because a value above Maximum
                ' would make the ProgressBar throw.
                If PercentCompleted <= ProgressBar1.Maximum Then
                    ProgressBar1.Value = PercentCompleted
                Else
                    ProgressBar1.Value = ProgressBar1.Maximum
                End If
                If mIsQuicklookEnabled = True Then
                    GraphDisplayProgress(SensorsInProgress)
                End If
            Case clIXRARIX1400Bif.eBifStatus.success
                'Typically, last message from logger is 100%
                ProgressBar1.Value = ProgressBar1.Maximum
                If mIsQuicklookEnabled = True Then
                    GraphDisplayProgress(SensorsInProgress)
                End If
                ' Success hides the bar, restores the controls and the cursor, and re-enables live
                ' polling; export becomes possible only from this point.
                ProgressBar1.Visible = False
                ComboBox1.Enabled = True
                Button1.Enabled = True
                IsOnlineDisplayEnabled = True
                Cursor = Cursors.Default
            ' On failure, export stays disabled and the dialog closes with Abort once the message
            ' has been dismissed.
            Case clIXRARIX1400Bif.eBifStatus.failed
                ProgressBar1.Visible = False
                ComboBox1.Enabled = True
                Button1.Enabled = False
                MsgBox("Logger readout failed.", MsgBoxStyle.Critical, "Error")
                Cursor = Cursors.Default
                IsOnlineDisplayEnabled = True
                DialogResult = DialogResult.Abort
                Me.Close()
            Case Else
                'Should be something important, but we won't worry about it

        End Select
    End Sub

    Private Sub GraphDisplayInit(ByVal SensorMask As Integer, ByVal TimeSpan As Single, ByVal TimeUnit As String)
        Dim GraphRect As Rectangle
        ' A 30-pixel margin is kept on the left, and the plot area is 40 pixels narrower than the
        ' picture box.
        GraphRect = New Rectangle(30, 0, PictureBox1.Width - 40, PictureBox1.Height)
        Graph = New clXYGraph(PictureBox1, GraphRect)
        ' The X axis runs from minus the chosen span up to 0, so the newest sample appears at the
        ' right edge.
        Graph.InitXAxis(-TimeSpan, 0, -1, TimeUnit, "Time")
        ' One temperature axis, from 15 to 35 °C, is shared by the main temperature curve and all
        ' four auxiliary curves, so it is created when any of those bits is set.
        If (SensorMask And (clIXRARIXLogger.eLogSensor.Tempr Or clIXRARIXLogger.eLogSensor.Aux1 Or clIXRARIXLogger.eLogSensor.Aux2 Or clIXRARIXLogger.eLogSensor.Aux3 Or clIXRARIXLogger.eLogSensor.Aux4)) <> 0 Then
            TemprAx = Graph.AddYAxis(15, 35, 5, "°C", "Temperature")
            Graph.YAxis(TemprAx).NumSubDivs = 4
            Graph.YAxis(TemprAx).AxBrush = New SolidBrush(Color.Blue)
        End If
        If (SensorMask And clIXRARIXLogger.eLogSensor.Humi) <> 0 Then
            HumiAx = Graph.AddYAxis(0, 100, 5, "%rH", "Humidity")
            Graph.YAxis(HumiAx).NumSubDivs = 4
            HumiCurve = Graph.AddCurve(HumiAx, PenBlack, "Humidity")
        End If

        ' Each curve ID stays valid only if its sensor bit was set; GraphDisplayProgress updates
        ' only the curves whose bits are reported in progress.
        If (SensorMask And clIXRARIXLogger.eLogSensor.Tempr) <> 0 Then TemprCurve = Graph.AddCurve(TemprAx, PenBlue, "Temperature")
        If (SensorMask And clIXRARIXLogger.eLogSensor.Aux1) <> 0 Then Aux1Curve = Graph.AddCurve(TemprAx, PenLightBlue, "Aux1Tempr")
        If (SensorMask And clIXRARIXLogger.eLogSensor.Aux2) <> 0 Then Aux2Curve = Graph.AddCurve(TemprAx, PenDarkBlue, "Aux2Tempr")
        If (SensorMask And clIXRARIXLogger.eLogSensor.Aux3) <> 0 Then Aux3Curve = Graph.AddCurve(TemprAx, PenViolet, "Aux3Tempr")
        If (SensorMask And clIXRARIXLogger.eLogSensor.Aux4) <> 0 Then Aux4Curve = Graph.AddCurve(TemprAx, PenRed, "Aux4Tempr")

        ' Both limit cursors are placed on the temperature axis at 0 and 100, the same values the
        ' "none" preset sets.
        MinLimitCursor = CInt(Graph.AddYCursor(TemprAx, 0))
        MaxLimitCursor = CInt(Graph.AddYCursor(TemprAx, 100))

        ' The bitmap is cleared first, since the new graph can differ from the one drawn for an
        ' earlier readout.
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(PictureBox1.Image)
            g.Clear(System.Drawing.Color.WhiteSmoke)
            Graph.Visible = True
            Graph.Draw(g)
        End Using
        TextBox4.Text = ""
        TextBox5.Text = ""

        Refresh()
    End Sub

    Private Sub GraphDisplayProgress(ByVal SensorsInProgress As clIXRARIXLogger.eLogSensor)

        Dim SampleIdx As Integer

        Dim NrTemprSamples As Integer
        Dim IntervalUnitMultiplicator As Double
        ' Turns a sample step into x-axis units; e.g. a 60 s log interval gives 1.0 for "min" and
        ' 60/3600 ≈ 0.0167 for "h". For any other unit string the multiplier stays 0, which puts
        ' every point at X = 0.
        If Graph.XAxis.UnitStr = "min" Then
            IntervalUnitMultiplicator = CDbl(Logger.LogIntervalSeconds) / 60.0
        ElseIf Graph.XAxis.UnitStr = "h" Then
            IntervalUnitMultiplicator = CDbl(Logger.LogIntervalSeconds) / 3600.0
        ElseIf Graph.XAxis.UnitStr = "d" Then
            IntervalUnitMultiplicator = CDbl(Logger.LogIntervalSeconds) / 86400.0
        ElseIf Graph.XAxis.UnitStr = "s" Then
            IntervalUnitMultiplicator = CDbl(Logger.LogIntervalSeconds)
        End If

        If (SensorsInProgress And clIXRARIXLogger.eLogSensor.Tempr) <> 0 Then
            ' Fills the array from the newest sample (ValidEndIdx) backwards. The newest point
            ' goes to the last slot with X = 0. Both valid indices count, as in the exports.
            NrTemprSamples = Logger.Tempr.ValidEndIdx - Logger.Tempr.ValidStartIdx + 1
            ' Example: ValidStartIdx 10 and ValidEndIdx 14 give 5 points; sample 14 goes to slot 4
            ' at X = 0, and sample 10 goes to slot 0 at X = -4 steps.
            ReDim Graph.Curves(TemprCurve).DataPoints(NrTemprSamples - 1)
            For SampleIdx = 0 To NrTemprSamples - 1
                Graph.Curves(TemprCurve).DataPoints(NrTemprSamples - 1 - SampleIdx).X = CSng((-SampleIdx) * IntervalUnitMultiplicator)
                Graph.Curves(TemprCurve).DataPoints(NrTemprSamples - 1 - SampleIdx).Y = Logger.Tempr.Value(Logger.Tempr.ValidEndIdx - SampleIdx)
            Next
        End If
        ' Humidity and the four auxiliary channels repeat the same backward fill, each with its
        ' own valid range and curve ID; the counter variable is reused for all of them.
        If (SensorsInProgress And clIXRARIXLogger.eLogSensor.Humi) <> 0 Then
            NrTemprSamples = Logger.Humi.ValidEndIdx - Logger.Humi.ValidStartIdx + 1
            ReDim Graph.Curves(HumiCurve).DataPoints(NrTemprSamples - 1)
            For SampleIdx = 0 To NrTemprSamples - 1
                Graph.Curves(HumiCurve).DataPoints(NrTemprSamples - 1 - SampleIdx).X = CSng((-SampleIdx) * IntervalUnitMultiplicator)
                Graph.Curves(HumiCurve).DataPoints(NrTemprSamples - 1 - SampleIdx).Y = Logger.Humi.Value(Logger.Humi.ValidEndIdx - SampleIdx)
            Next
        End If
        If (SensorsInProgress And clIXRARIXLogger.eLogSensor.Aux1) <> 0 Then
            NrTemprSamples = Logger.AuxTempr1.ValidEndIdx - Logger.AuxTempr1.ValidStartIdx + 1
            ReDim Graph.Curves(Aux1Curve).DataPoints(NrTemprSamples - 1)
            For SampleIdx = 0 To NrTemprSamples - 1
                Graph.Curves(Aux1Curve).DataPoints(NrTemprSamples - 1 - SampleIdx).X = CSng((-SampleIdx) * IntervalUnitMultiplicator)
                Graph.Curves(Aux1Curve).DataPoints(NrTemprSamples - 1 - SampleIdx).Y = Logger.AuxTempr1.Value(Logger.AuxTempr1.ValidEndIdx - SampleIdx)
            Next
        End If
        If (SensorsInProgress And clIXRARIXLogger.eLogSensor.Aux2) <> 0 Then
            NrTemprSamples = Logger.AuxTempr2.ValidEndIdx - Logger.AuxTempr2.ValidStartIdx + 1
            ReDim Graph.Curves(Aux2Curve).DataPoints(NrTemprSamples - 1)
            For SampleIdx = 0 To NrTemprSamples - 1
                Graph.Curves(Aux2Curve).DataPoints(NrTemprSamples - 1 - SampleIdx).X = CSng((-SampleIdx) * IntervalUnitMultiplicator)
                Graph.Curves(Aux2Curve).DataPoints(NrTemprSamples - 1 - SampleIdx).Y = Logger.AuxTempr2.Value(Logger.AuxTempr2.ValidEndIdx - SampleIdx)
            Next
        End If
        If (SensorsInProgress And clIXRARIXLogger.eLogSensor.Aux3) <> 0 Then
            NrTemprSamples = Logger.AuxTempr3.ValidEndIdx - Logger.AuxTempr3.ValidStartIdx + 1
            ReDim Graph.Curves(Aux3Curve).DataPoints(NrTemprSamples - 1)
            For SampleIdx = 0 To NrTemprSamples - 1
                Graph.Curves(Aux3Curve).DataPoints(NrTemprSamples - 1 - SampleIdx).X = CSng((-SampleIdx) * IntervalUnitMultiplicator)
                Graph.Curves(Aux3Curve).DataPoints(NrTemprSamples - 1 - SampleIdx).Y = Logger.AuxTempr3.Value(Logger.AuxTempr3.ValidEndIdx - SampleIdx)
            Next
        End If
        If (SensorsInProgress And clIXRARIXLogger.eLogSensor.Aux4) <> 0 Then
            NrTemprSamples = Logger.AuxTempr4.ValidEndIdx - Logger.AuxTempr4.ValidStartIdx + 1
            ReDim Graph.Curves(Aux4Curve).DataPoints(NrTemprSamples - 1)
            For SampleIdx = 0 To NrTemprSamples - 1
                Graph.Curves(Aux4Curve).DataPoints(NrTemprSamples - 1 - SampleIdx).X = CSng((-SampleIdx) * IntervalUnitMultiplicator)
                Graph.Curves(Aux4Curve).DataPoints(NrTemprSamples - 1 - SampleIdx).Y = Logger.AuxTempr4.Value(Logger.AuxTempr4.ValidEndIdx - SampleIdx)
            Next
        End If

        ' The bitmap is not cleared here: the curves are redrawn over the existing image, and
        ' Refresh then shows the result.
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(PictureBox1.Image)
            Graph.Draw(g)
        End Using

        Refresh()
    End Sub

    Private Sub fLoggerDisplay_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The abort flag is set again on any close, including the window's close button, and the
        ' timer stops so no more ticks read from the logger.
        Logger.AbortReadout = True
        OnlineDisplayTimer.Stop()
    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        If ComboBox2.SelectedItem Is Nothing Then Exit Sub
        ' The graph exists only after a quicklook readout has started, so preset changes made
        ' before that have no effect.
        If Graph Is Nothing Then Exit Sub

        ' Each named preset sets a lower and upper temperature limit in °C; names that are not
        ' listed leave the cursors where they are.
        Select Case CStr(ComboBox2.SelectedItem)
            Case "none"
                Graph.YCursors(MinLimitCursor).Y = 0
                Graph.YCursors(MaxLimitCursor).Y = 100
            Case "ECER94"
                Graph.YCursors(MinLimitCursor).Y = 19
                Graph.YCursors(MaxLimitCursor).Y = 22
            Case "ECER95"
                Graph.YCursors(MinLimitCursor).Y = 18
                Graph.YCursors(MaxLimitCursor).Y = 26
            Case "EuroNCAP"
                Graph.YCursors(MinLimitCursor).Y = 19
                Graph.YCursors(MaxLimitCursor).Y = 22
            Case "FMVSS208"
                Graph.YCursors(MinLimitCursor).Y = 20.6F
                Graph.YCursors(MaxLimitCursor).Y = 22.2F
            Case "FMVSS214"
                Graph.YCursors(MinLimitCursor).Y = 18.9F
                Graph.YCursors(MaxLimitCursor).Y = 25.5F
            Case "IIHS"
                Graph.YCursors(MinLimitCursor).Y = 20.6F
                Graph.YCursors(MaxLimitCursor).Y = 22.2F
            Case "Trias47"
                Graph.YCursors(MinLimitCursor).Y = 20
                Graph.YCursors(MaxLimitCursor).Y = 23
            Case "Trias63"
                Graph.YCursors(MinLimitCursor).Y = 16
                Graph.YCursors(MaxLimitCursor).Y = 24
            Case Else

        End Select

        ' A full clear and redraw is needed, because moved cursors would otherwise leave their old
        ' lines on the bitmap.
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(PictureBox1.Image)
            g.Clear(System.Drawing.Color.WhiteSmoke)
            Graph.Draw(g)
        End Using

        Refresh()
    End Sub

    Private Sub OnlineDisplayTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlineDisplayTimer.Tick

        ' The timer runs from setup onward, but polling starts only after a readout has ended.
        If IsOnlineDisplayEnabled = False Then Exit Sub

        Dim BitField As Byte
        ' For TEDS revision "A" only the logged channels among the available ones are read; for
        ' other revisions every available channel is read.
        If Logger.Teds1404.TedsRevision = "A"c Then
            BitField = CByte(Logger.LoggerTeds.ChannelsAvail And Logger.LoggerTeds.LogSensors)
        Else
            BitField = CByte(Logger.LoggerTeds.ChannelsAvail)
        End If

        Dim CurrentMeasurement() As Single

        ' The result array is laid out differently depending on whether the Tempr channel is
        ' present: without it, TextBox4 shows element 2 and TextBox5 element 3 (gated by the Aux2
        ' bit); with it, TextBox4 shows element 0 and TextBox5 element 2 (gated by the Aux1 bit).
        If (Logger.LoggerTeds.ChannelsAvail And clIXRARIXLogger.eLogSensor.Tempr) = 0 Then
            CurrentMeasurement = Logger.ReadMeasurement(BitField)

            If Single.IsNaN(CurrentMeasurement(2)) Then
                CountFailsTb4 += 1
            Else
                CountFailsTb4 = 0
            End If

            ' A single NaN leaves the previous text and colour in place; a second NaN in a row
            ' blanks the box and turns it gold, and any valid reading resets the count.
            If CountFailsTb4 = 0 Then
                TextBox4.BackColor = SystemColors.ControlLightLight
                TextBox4.Text = CurrentMeasurement(2).ToString("F1")
            ElseIf CountFailsTb4 = 1 Then

            Else
                TextBox4.BackColor = Color.Gold
                TextBox4.Text = ""
            End If

            ' When the channel is not in BitField, the box is blanked and disabled, and its
            ' failure count is left unchanged.
            If (BitField And clIXRARIXLogger.eLogSensor.Aux2) = 0 Then
                TextBox5.Text = ""
                TextBox5.BackColor = SystemColors.Control
                TextBox5.Enabled = False
            Else
                TextBox5.Enabled = True
                TextBox5.BackColor = SystemColors.ControlLightLight

                If Single.IsNaN(CurrentMeasurement(3)) Then
                    CountFailsTb5 += 1
                Else
                    CountFailsTb5 = 0
                End If

                If CountFailsTb5 = 0 Then
                    TextBox5.BackColor = SystemColors.ControlLightLight
                    TextBox5.Text = CurrentMeasurement(3).ToString("F1")
                ElseIf CountFailsTb5 = 1 Then

                Else
                    TextBox5.BackColor = Color.Gold
                    TextBox5.Text = ""
                End If
            End If
        Else
            ' Same read as the branch above; here the Tempr channel is present.
            CurrentMeasurement = Logger.ReadMeasurement(BitField)

            If Single.IsNaN(CurrentMeasurement(0)) Then
                CountFailsTb4 += 1
            Else
                CountFailsTb4 = 0
            End If

            If CountFailsTb4 = 0 Then
                TextBox4.BackColor = SystemColors.ControlLightLight
                TextBox4.Text = CurrentMeasurement(0).ToString("F1")
            ElseIf CountFailsTb4 = 1 Then

            Else
                TextBox4.BackColor = Color.Gold
                TextBox4.Text = ""
            End If


            ' The same one-tick grace applies to TextBox5 here, this time gated by the Aux1 bit.
            If (BitField And clIXRARIXLogger.eLogSensor.Aux1) = 0 Then
                TextBox5.Text = ""
                TextBox5.BackColor = SystemColors.Control
                TextBox5.Enabled = False
            Else
                TextBox5.Enabled = True
                TextBox5.BackColor = SystemColors.ControlLightLight

                If Single.IsNaN(CurrentMeasurement(2)) Then
                    CountFailsTb5 += 1
                Else
                    CountFailsTb5 = 0
                End If

                If CountFailsTb5 = 0 Then
                    TextBox5.BackColor = SystemColors.ControlLightLight
                    TextBox5.Text = CurrentMeasurement(2).ToString("F1")
                ElseIf CountFailsTb5 = 1 Then

                Else
                    TextBox5.BackColor = Color.Gold
                    TextBox5.Text = ""
                End If
            End If
        End If

    End Sub

End Class

' Reads logged temperature and humidity data from a logger, optionally plots it while it arrives,
' and exports it to CSV and ISO files. The ShowDialog overload stores the logger and the quicklook
' flag. The first Activated event reads the sensor TEDS, warns about overdue calibration and
' presets the readout span. Picking a span in ComboBox1 starts BeginReadoutData, and the logger
' reports back through ReadoutProgress, which updates the progress bar, the graph and the buttons.
' Closing the form and Button2 both set Logger.AbortReadout.
#Region " Imports "
Imports TiltView.clIXRARIX1401H.eAuxTypes
#End Region

Public Class fLoggerDisplay
    Inherits System.Windows.Forms.Form

#Region " Private Declarations "
    ''' <summary>
    ''' WithEvents lets Logger_ReadoutProgress receive the logger's ReadoutProgress events. The
    ''' field is set by the ShowDialog overload and must be set before Activated runs, because
    ''' Activated uses it at once.
    ''' </summary>
    Private WithEvents Logger As clIXRARIX1401H
    ''' <summary>
    ''' Makes the Activated setup run only once per dialog showing. The ShowDialog overload resets
    ''' it so that a reopened dialog initializes again.
    ''' </summary>
    Private IsDialogInitialized As Boolean = False
    Private AbortReadout As Boolean = False
    ''' <summary>
    ''' When True, Activated shows the picture box and each readout builds and updates a graph. When
    ''' False, no graph is created and ComboBox2 changes do nothing.
    ''' </summary>
    Private mIsQuicklookEnabled As Boolean
    ''' <summary>
    ''' Backing bitmap of PictureBox1, replaced on each initialization; all graph drawing goes onto
    ''' it through PictureBox1.Image.
    ''' </summary>
    Private PictureboxImage As Bitmap
    Private Graph As clXYGraph                                 '/// X-Y graph class to display T/fmax data
    Private PenBlack As New Pen(Color.Black)
    Private PenBlue As New Pen(Color.Blue, 2)
    Private PenLightBlue As New Pen(Color.SkyBlue)
    ''' <summary>
    ''' Indices returned by Graph.AddYAxis and Graph.AddCurve. AuxCurve is assigned only when the
    ''' auxiliary sensor is KTY16, and every use of it is guarded by the same test.
    ''' </summary>
    Private TemprAx, HumiAx As Integer
    Private TemprCurve, HumiCurve, AuxCurve As Integer
    Private MinLimitCursor, MaxLimitCursor As Integer           '/// index of cursors for test limits
#End Region

#Region " Public Accessible Declarations "
    Public RootDir As String
    Public TestNameTemplate As String
    Public DefaultReadTime As String                            '/// max. 6 characters like "99 min" or "24 h"
#End Region

#Region " Form Handling: Init / Exit / Overloads "
    ''' <summary>
    ''' Hands the logger and quicklook flag to the form before it is shown modally.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal owner As IWin32Window, ByVal Logger As clIXRARIX1401H, ByVal IsQuicklookEnabled As Boolean) As DialogResult
        Me.Logger = Logger
        Me.mIsQuicklookEnabled = IsQuicklookEnabled
        Me.IsDialogInitialized = False
        Return MyBase.ShowDialog(owner)
    End Function

    ''' <summary>
    ''' Setting DialogResult on a modal form closes it, so fLoggerDisplay_Closing also runs and sets
    ''' the abort flag again.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Logger.AbortReadout = True
        '/// Could not make DialogResult working correctly 
        '/// with modal form and ShowDialog. Just closing the
        '/// Logger Offline Dialog Form at this point is not
        '/// possible as the 'dialog' moves al long the parent.
        Me.DialogResult = Windows.Forms.DialogResult.Abort
    End Sub
#End Region

#Region " Readout Data "
    ''' <summary>
    ''' Starts a readout whenever a span is selected. Null selections, such as the one caused by
    ''' SelectedIndex = -1 in Activated, return before anything is disabled.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim Seconds As Integer
        Dim DataPoints As Integer

        If (ComboBox1.SelectedItem Is Nothing) Then Exit Sub

        Try
            '/// Get the readout time span in seconds, and 
            '/// calculate the number of data points to be
            '/// readout, based on the sampling rate
            Seconds = Logger.ParseSecondsFromString(CStr(ComboBox1.SelectedItem))
            ' Example: a span of 3600 seconds with a 60-second interval gives 60. The Double
            ' quotient is rounded on assignment, so 100 s / 30 s gives 3. Any exception in parsing
            ' or converting falls through to 32 points.
            DataPoints = (Seconds / Logger.LogIntervalSeconds)
            ' The extra point covers both ends of the span: 60 intervals need 61 samples.
            DataPoints += 1
        Catch ex As Exception
            '/// If ParseSecondsFromString raises an exception due to an 
            '/// invalid entry, set the number of datapoints to 32
            DataPoints = 32
        End Try

        ' No other span can be picked until this readout has ended.
        ComboBox1.Enabled = False
        ' Saving stays disabled until ReadoutProgress reports success.
        Button1.Enabled = False
        AbortReadout = False
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True
        Me.Cursor = Cursors.WaitCursor

        If (Me.mIsQuicklookEnabled) Then
            ' Items must have the form "number space unit", such as "24 h". The number becomes the
            ' axis length, and the unit must be one that GraphDisplayProgress converts.
            Dim TimeSpan As String() = CStr(ComboBox1.SelectedItem).Split(" "c)
            Me.GraphDisplayInit(Single.Parse(TimeSpan(0)), TimeSpan(1))
        End If

        ' Returns control to the form; progress, completion and failure arrive later through
        ' Logger_ReadoutProgress.
        Logger.BeginReadoutData(DataPoints)
    End Sub

    ''' <summary>
    ''' Sets the test name, then writes the CSV and ISO exports under RootDir. The third argument is
    ''' TextBox1 followed directly by TextBox2. Only WriteDataToIso's return value decides the
    ''' success message and DialogResult.OK, which closes the form. An exception from either write
    ''' shows the error box and leaves the dialog open.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try

            fTVmain.TestName = TextBox3.Text

            Logger.WriteDataToCsv(RootDir, TextBox3.Text, TextBox1.Text + TextBox2.Text)
            If (Logger.WriteDataToIso(RootDir, TextBox3.Text, TextBox1.Text + TextBox2.Text)) Then
                MsgBox("Files successfully written.", MsgBoxStyle.Information, "File export")
                DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            MsgBox("Files could not been written.", MsgBoxStyle.Critical, "File export")
        End Try
    End Sub

    ''' <summary>
    ''' Activated fires each time the form gains focus; IsDialogInitialized limits the setup to the
    ''' first time.
    ''' </summary>
    Private Sub fLoggerDisplay_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If Not IsDialogInitialized Then

            IsDialogInitialized = True

            ComboBox1.Enabled = False           '/// Disable control until initilaization is done
            Button1.Enabled = False             '/// Disable control until readout is completed

            TextBox3.Text = TestNameTemplate

            If (Me.mIsQuicklookEnabled) Then
                PictureBox1.Visible = True
                ' Shrinks the form to end 28 pixels below the lowest visible control: the picture
                ' box or the progress bar.
                Me.Height = PictureBox1.Top + (PictureBox1.Height + 28)
                ' Disposes the bitmap of a previous showing before creating one at the picture
                ' box's current size.
                If Me.PictureboxImage IsNot Nothing Then Me.PictureboxImage.Dispose()
                Me.PictureboxImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                PictureBox1.Image = Me.PictureboxImage
            Else
                PictureBox1.Visible = False
                Me.Height = ProgressBar1.Top + (ProgressBar1.Height + 28)
            End If
            ' Paints the resized form before the sensor is read.
            Me.Refresh()

            Logger.ReadTedsFromSensor()
            Label1.Text = Logger.BaseTeds.Location
            Text = "Temperature & Humidity"
            If (Logger.BaseTeds.UserStr <> "") Then Text = Text & "  [" & Logger.BaseTeds.UserStr & "]"
            Refresh()

            ' FindStringExact returns -1 when no item matches. Adding the default makes sure it
            ' exists as an item that can be selected.
            If (ComboBox1.FindStringExact(DefaultReadTime) = -1) Then
                ComboBox1.Items.Add(DefaultReadTime)
            End If

            Dim CalWarnTmpStr As String = ""
            Dim CalibrationInterval As Int32            '/// Determine the interval between calibrations in years
            Dim CalibrationIntervalTXT As String = ""   '/// in years; "1" by default
            CalibrationInterval = 1
            ' "0" and "1" map to one year, "2" to two years, and any other setting keeps the
            ' one-year default.
            CalibrationIntervalTXT = fTVmain.Settings.GetItem("TEMP/HUMI", "CALWARNINTERVAL", "1")
            If (CalibrationIntervalTXT = "0") Then
                CalibrationInterval = 1
            ElseIf (CalibrationIntervalTXT = "1") Then
                CalibrationInterval = 1
            ElseIf (CalibrationIntervalTXT = "2") Then
                CalibrationInterval = 2
            Else
                '/// Keep the default
            End If
            ' With an interval of 2, the warning appears once more than two years have passed
            ' since CalDate.
            If (Logger.BaseTeds.CalDate.AddYears(CalibrationInterval) < Now) Then
                CalWarnTmpStr += Logger.BaseTeds.CalDate.ToString("yyyy-MM-dd") + "  " + "IXRARIX1401H" + Logger.BaseTeds.Serial + "  " + Logger.BaseTeds.Location + ControlChars.CrLf
            End If
            ' Only one sensor is checked, so the warning lists at most one line.
            If CalWarnTmpStr <> "" Then
                Dim TmpStr As String = ""
                TmpStr = "These Sensors should be recalibrated:"
                TmpStr += ControlChars.CrLf + ControlChars.CrLf
                TmpStr += CalWarnTmpStr
                TmpStr += ControlChars.CrLf + "(Date shown is date of last calibration)"
                MsgBox(TmpStr, MsgBoxStyle.Exclamation, "Calibration Date Warning")
            End If

            '/// Start readout process
            AbortReadout = False
            ' Raises SelectedIndexChanged with no selected item, which returns early, so no
            ' readout starts from this line.
            ComboBox1.SelectedIndex = -1                    '/// Get the ComboxBox out of focus
            ComboBox1.Text = DefaultReadTime                '/// Set default value for readout time span
            ' On the first showing Graph is still Nothing, so ComboBox2's handler returns at once.
            ' The cursors keep the values GraphDisplayInit gives them.
            ComboBox2.SelectedIndex = 0                     '/// Default limits is zero/none

        End If
    End Sub

    ''' <summary>
    ''' Pending updates the progress and the graph. Success also re-enables the span choice and
    ''' saving. Failure reports the error and closes the form.
    ''' </summary>
    Private Sub Logger_ReadoutProgress(ByVal Status As clIXRARIX1400Bif.eBifStatus, ByVal DataPointsCompleted As Integer, ByVal DataPointsRequested As Integer) Handles Logger.ReadoutProgress
        Select Case Status

            Case clIXRARIX1400Bif.eBifStatus.pending
                ProgressBar1.Minimum = 0
                ProgressBar1.Maximum = DataPointsRequested
                ' Clamped because assigning a Value above Maximum to a ProgressBar throws.
                If (DataPointsCompleted <= ProgressBar1.Maximum) Then ProgressBar1.Value = DataPointsCompleted Else ProgressBar1.Value = ProgressBar1.Maximum
                If (Me.mIsQuicklookEnabled) Then GraphDisplayProgress(DataPointsCompleted)

            Case clIXRARIX1400Bif.eBifStatus.success
                ProgressBar1.Value = ProgressBar1.Maximum
                If (Me.mIsQuicklookEnabled) Then GraphDisplayProgress(DataPointsCompleted)
                ProgressBar1.Visible = False
                ComboBox1.Enabled = True            '/// Enable ComboBox1 to allow change in readout time
                Button1.Enabled = True              '/// Enable the Button1 (Save and Exit)
                Me.Cursor = Cursors.Default

            Case clIXRARIX1400Bif.eBifStatus.failed
                ProgressBar1.Visible = False
                ComboBox1.Enabled = True
                Button1.Enabled = False
                MsgBox("Logger readout failed.", MsgBoxStyle.Critical, "Error")
                Me.Cursor = Cursors.Default
                ' The DialogResult becomes Abort, and the Close call raises
                ' fLoggerDisplay_Closing, which sets the logger's abort flag.
                DialogResult = Windows.Forms.DialogResult.Abort
                Me.Close()

        End Select
    End Sub

    ''' <summary>
    ''' Builds a fresh graph for every readout. The graph area leaves 30 pixels at the left and 10
    ''' at the right of the picture box.
    ''' </summary>
    Private Sub GraphDisplayInit(ByVal TimeSpan As Single, ByVal TimeUnit As String)
        Dim GraphRectangle As New Rectangle(30, 0, PictureBox1.Width - 40, PictureBox1.Height)

        Graph = New clXYGraph(PictureBox1, GraphRectangle)
        ' The X axis runs from minus the span up to 0, so the newest data sits at the right edge.
        ' For example, "24 h" gives -24 to 0 hours.
        Graph.InitXAxis(-TimeSpan, 0, -1, TimeUnit, "Time")
        TemprAx = Graph.AddYAxis(15, 35, 5, "°C", "Temperature")
        Graph.YAxis(TemprAx).NumSubDivs = 4
        Graph.YAxis(TemprAx).AxBrush = New SolidBrush(Color.Blue)
        HumiAx = Graph.AddYAxis(0, 100, 5, "%rH", "Humidity")
        Graph.YAxis(HumiAx).NumSubDivs = 4
        TemprCurve = Graph.AddCurve(TemprAx, PenBlue, "Temperature")
        HumiCurve = Graph.AddCurve(HumiAx, PenBlack, "Humidity")
        If (Me.Logger.Teds1401H.AuxSensorType = clIXRARIX1401H.eAuxTypes.KTY16) Then
            AuxCurve = Graph.AddCurve(TemprAx, PenLightBlue, "Aux-Temperature")
        End If

        '/// If a new CursorY is added, the last entry in the Vertices array will be set
        '/// by default to X=0 and will overwrite the first data point of the Curve if
        '/// the curve is added before the CursorX/Y is added to the Graph object.
        MinLimitCursor = Graph.AddYCursor(TemprAx, 0)
        MaxLimitCursor = Graph.AddYCursor(TemprAx, 100)

        ' Draws into the bitmap assigned in Activated, so this requires quicklook mode.
        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(PictureBox1.Image)
            g.Clear(Color.WhiteSmoke)
            Graph.Visible = True
            Graph.Draw(g)
        End Using
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Rebuilds every curve from scratch on each progress event, using the first
    ''' DataPointsCompleted logger samples.
    ''' </summary>
    Private Sub GraphDisplayProgress(ByVal DataPointsCompleted As Integer)
        Dim TimeInterval As Double
        Dim i As Integer

        '/// Adjust the length of the Curves to the readout data already collected
        Graph.Curves(TemprCurve).DataPoints = New PointF(DataPointsCompleted - 1) {}
        Graph.Curves(HumiCurve).DataPoints = New PointF(DataPointsCompleted - 1) {}
        If (Me.Logger.Teds1401H.AuxSensorType = clIXRARIX1401H.eAuxTypes.KTY16) Then
            Graph.Curves(AuxCurve).DataPoints = New PointF(DataPointsCompleted - 1) {}
        End If

        '/// Extract the data interval in seconds to units of "min", "h" or "d"
        If (Graph.XAxis.UnitStr = "min") Then
            TimeInterval = Logger.LogIntervalSeconds / 60
        ElseIf (Graph.XAxis.UnitStr = "h") Then
            TimeInterval = Logger.LogIntervalSeconds / 3600
        ElseIf (Graph.XAxis.UnitStr = "d") Then
            TimeInterval = Logger.LogIntervalSeconds / 86400
        ElseIf (Graph.XAxis.UnitStr = "s") Then
            TimeInterval = Logger.LogIntervalSeconds
        End If
        ' Sample i is stored at index n-1-i with X = -i times the interval. Example: n = 3, a
        ' 60-second interval, unit "min": sample 0 goes to index 2 at X = 0, and sample 2 goes to
        ' index 0 at X = -2. Each array therefore runs in ascending X order.
        For i = 0 To (DataPointsCompleted - 1)
            Graph.Curves(TemprCurve).DataPoints(DataPointsCompleted - 1 - i).X = (0 - i) * TimeInterval
            Graph.Curves(HumiCurve).DataPoints(DataPointsCompleted - 1 - i).X = (0 - i) * TimeInterval
        Next i
        If (Me.Logger.Teds1401H.AuxSensorType = clIXRARIX1401H.eAuxTypes.KTY16) Then
            For i = 0 To (DataPointsCompleted - 1)
                Graph.Curves(AuxCurve).DataPoints(DataPointsCompleted - 1 - i).X = (0 - i) * TimeInterval
            Next i
        End If

        '/// Assign the actual readout data to the graph
        For i = 0 To (DataPointsCompleted - 1)
            ' Y values use the same reversed index as the X values, so each sample keeps its time
            ' position.
            Graph.Curves(TemprCurve).DataPoints(DataPointsCompleted - 1 - i).Y = Logger.Temp(i)
            Graph.Curves(HumiCurve).DataPoints(DataPointsCompleted - 1 - i).Y = Logger.Humi(i)
        Next i
        If (Me.Logger.Teds1401H.AuxSensorType = clIXRARIX1401H.eAuxTypes.KTY16) Then
            For i = 0 To (DataPointsCompleted - 1)
                Graph.Curves(AuxCurve).DataPoints(DataPointsCompleted - 1 - i).Y = Logger.AuxTemp(i)
            Next i
        End If

        ' Draws over the existing image without clearing it first.
        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(PictureBox1.Image)
            Graph.Draw(g)
        End Using
        Me.Refresh()
    End Sub
#End Region

#Region " Form controls "
    ''' <summary>
    ''' Every way of closing the dialog stops a running readout: Button2, a successful save, a
    ''' failed readout, or the window's close box.
    ''' </summary>
    Private Sub fLoggerDisplay_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Logger.AbortReadout = True
        '/// Could not make DialogResult working correctly 
        '/// with modal form and ShowDialog. Just closing the
        '/// Logger Offline Dialog Form at this point is not
        '/// possible as the 'dialog' moves al long the parent.
    End Sub

    ''' <summary>
    ''' Moves the two temperature limit cursors to the preset bounds in °C, then redraws on a
    ''' cleared image. Names not listed leave the cursors where they are. Nothing happens while no
    ''' graph exists, which covers quicklook being off and the time before the first readout.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        If ComboBox2.SelectedItem Is Nothing Then Exit Sub
        If Graph Is Nothing Then Exit Sub
        Select Case CStr(ComboBox2.SelectedItem)
            Case "none"
                Graph.YCursors(MinLimitCursor).Y = 0
                Graph.YCursors(MaxLimitCursor).Y = 100
            Case "ECER94"
                Graph.YCursors(MinLimitCursor).Y = 19.0
                Graph.YCursors(MaxLimitCursor).Y = 22.0
            Case "ECER95"
                Graph.YCursors(MinLimitCursor).Y = 18.0
                Graph.YCursors(MaxLimitCursor).Y = 26.0
            Case "EuroNCAP"
                Graph.YCursors(MinLimitCursor).Y = 19.0
                Graph.YCursors(MaxLimitCursor).Y = 22.0
            Case "FMVSS208"
                Graph.YCursors(MinLimitCursor).Y = 20.6
                Graph.YCursors(MaxLimitCursor).Y = 22.2
            Case "FMVSS214"
                Graph.YCursors(MinLimitCursor).Y = 18.9
                Graph.YCursors(MaxLimitCursor).Y = 25.5
            Case "IIHS"
                Graph.YCursors(MinLimitCursor).Y = 20.6
                Graph.YCursors(MaxLimitCursor).Y = 22.2
            Case "Trias47"
                Graph.YCursors(MinLimitCursor).Y = 20.0
                Graph.YCursors(MaxLimitCursor).Y = 23.0
            Case "Trias63"
                Graph.YCursors(MinLimitCursor).Y = 16.0
                Graph.YCursors(MaxLimitCursor).Y = 24.0
        End Select
        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(PictureBox1.Image)
            g.Clear(Color.WhiteSmoke)
            Graph.Draw(g)
        End Using
        Me.Refresh()
    End Sub
#End Region

End Class

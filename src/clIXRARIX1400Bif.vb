''' <summary>
''' Runs text queries against a bus interface reached through one of several I1400ComPort
''' transports, chosen by name in Open. A query is either synchronous or asynchronous. Query polls
''' in QueryString until an answer or a timeout, while BeginQuery relies on PollTimer ticks that
''' call the caller back until answer, failure or abort. Both paths share CurrentQuery,
''' ReceivedBusChars, UdpHeader and IsPending, so only one query runs at a time. Both end in
''' ReceiveAnswer and RemoveBusEcho, which cut the echoed query off the reply. On COM1 and COM2,
''' each query first checks the battery interface, which may raise AkkuLowDetected after the query
''' ends.
''' </summary>
Public Class clIXRARIX1400Bif

#Region " Events "

    Private WithEvents PollTimer As New Timer
    Private WithEvents AkkuTimer As New Timer
    Private ComPort As I1400ComPort
    Public Event AkkuLowDetected()
    Private mIsAkkuLow As Boolean = False
    Public ReadOnly Property IsAkkuLow As Boolean
        Get
            Return mIsAkkuLow
        End Get
    End Property

    ''' <summary>
    ''' This is set by AkkuInterfaceEnsureOn and consumed only after a query has finished, so
    ''' AkkuLowDetected is raised after the answer is delivered.
    ''' </summary>
    Private FlagRaiseAkkuLowEvent As Boolean

    Private mBusLine As Integer = 1
    Public Property BusLine() As Integer
        Get
            Return mBusLine
        End Get
        Set(ByVal Value As Integer)
            ' Values above 4 are ignored and the old line is kept; there is no lower bound. The
            ' line goes to port-side queries and is encoded as mBusLine - 1 in the IXRARIX1409 and
            ' IXRARIX1407 headers.
            If Value <= 4 Then mBusLine = Value
        End Set
    End Property
#End Region

#Region " Enumerations "
    Private Enum tComPorts
        NONE
        COM1
        COM2
        USB
        UDP
        WLU4
        HID
        DLL
        IXRARIX1409
        IXRARIX1407
    End Enum
    ''' <summary>
    ''' One poll's result: success means a complete answer with the echo removed, and pending means
    ''' more input is needed.
    ''' </summary>
    Public Enum eBifStatus
        success = 0
        pending = 1
        failed = -1
    End Enum
#End Region

#Region " Delegates "
    Public Delegate Sub mlog(ByVal s As String)
    ''' <summary>
    ''' Called on every poll tick with the nominal elapsed time. Setting DoAbort ends the query even
    ''' while the status is still pending.
    ''' </summary>
    Public Delegate Sub DlgQueryProgress(ByVal Status As eBifStatus, ByVal ReturnString As String, ByVal TimeSinceQuerySended As Integer, ByRef DoAbort As Boolean)
#End Region

#Region " Members "


    Public Log As mlog
    Private UserCallback As DlgQueryProgress
    ''' <summary>
    ''' This is the sum of PollTimer intervals since the send, not measured clock time.
    ''' </summary>
    Private TimeSinceQuerySended As Integer
    ''' <summary>
    ''' Holds the text collected across reads for the running query. It is also reported in timeouts
    ''' and in pending callbacks.
    ''' </summary>
    Private ReceivedBusChars As String
    Private QueryStringAnswer As String
    Private CurrentQuery As String
    Private UdpHeader As String
    Private IsPending As Boolean
    Private CurrentComPort As tComPorts = tComPorts.NONE
    Public LastWin32ErrorCode As Int32 = 0
    Private AssumeAkkuInterfaceIsOn As Boolean = False
    Private AutoRetryCounter As Integer = 0
    Private AutoRetryTimeout As Integer
#End Region
    Public Sub New()
        CurrentComPort = tComPorts.NONE
        AutoRetryCounter = 0
    End Sub
#Region " Public Methods "

    ''' <summary>
    ''' CurrentComPort is set only after the transport opens, so a refused or failed open leaves it
    ''' NONE.
    ''' </summary>
    Public Sub Open(ByVal ComPortName As String, ByVal Param1 As String, ByVal Param2 As String)

        Dim errs As String = ""
        Dim ret As String = ""

        If Not CurrentComPort = tComPorts.NONE Then Throw New CommPortException("[OPN01] IO port is already open")
        IsPending = False
        AssumeAkkuInterfaceIsOn = False

        If ComPortName = "COM1" Then

            ComPort = New Rs232Cmd
            If Not ComPort.Open("COM1", "", errs) Then Throw New CommPortException(errs)
            CurrentComPort = tComPorts.COM1

        ElseIf ComPortName = "COM2" Then

            ComPort = New Rs232Cmd
            If Not ComPort.Open("COM2", "", errs) Then Throw New CommPortException(errs)
            CurrentComPort = tComPorts.COM2

        ElseIf ComPortName = "USB" Then
            ' After the message, End terminates the whole application.
            MsgBox("Setting USB from INI is not supported any more. Use HID instead.", MsgBoxStyle.Exclamation, "Error")
            End

        ElseIf ComPortName = "HID" Then

            ComPort = New HidCmd()
            ' VID and PID are passed as hex strings for HidCmd to parse.
            If Not ComPort.Open("1538", "0016", errs) Then Throw New CommPortException(errs)

            ' Runs while CurrentComPort is still NONE, so no header is added and the echo is
            ' stripped by query length. A timeout here closes the device and throws
            ' TimeoutException out of Open.
            Try
                QueryString("#Ai", ret, 500, False)
            Catch
                ComPort.Close(errs)
                Throw
            End Try
            CurrentComPort = tComPorts.HID

        ElseIf ComPortName = "IXRARIX1409" Then

            ComPort = New Ixrarix1409RemoteCmd
            If Not ComPort.Open(Param1, "", errs) Then Throw New CommPortException(errs)
            CurrentComPort = tComPorts.IXRARIX1409

        ElseIf ComPortName = "IXRARIX1407" Then

            ComPort = New Ixrarix1407RemoteCmd
            If Not ComPort.Open(Param1, "", errs) Then Throw New CommPortException(errs)
            CurrentComPort = tComPorts.IXRARIX1407

        ElseIf ComPortName = "UDP" Then

            ComPort = New UdpRemoteCmd
            If Not ComPort.Open(Param1, "", errs) Then Throw New CommPortException(errs)
            CurrentComPort = tComPorts.UDP

        ElseIf ComPortName = "DLL" Then

            ComPort = New ThirdPartyDllCmd()
            ' The library path is resolved next to the application executable.
            If Not ComPort.Open(Application.StartupPath & System.IO.Path.DirectorySeparatorChar & Param1, Param2, errs) Then Throw New CommPortException(errs)
            CurrentComPort = tComPorts.DLL

        ElseIf ComPortName = "WLU4" Then
            'Wlan Adapter
            ComPort = New Rs232Cmd
            If Not ComPort.Open("COM4", "", errs) Then Throw New CommPortException(errs)
            ' Sends the channel-open command, then collects replies in 50 ms steps for up to 4000
            ' ms, stopping early once the text contains OPEN.
            ComPort.Send("AT+OPCHAN:000D6F0000164418" & ControlChars.Cr, errs)
            Dim success As Boolean = False
            Dim mEndTime As Date = Now
            Dim s As String = ""
            Dim recstr As String = ""
            mEndTime = mEndTime.AddMilliseconds(4000.0)
            Do
                System.Threading.Thread.Sleep(50)
                ComPort.Receive(s)
                recstr = recstr & s
                If recstr.Contains("OPEN") Then success = True
            Loop Until (Now > mEndTime Or success = True)

            ' The port is marked WLU4 whether or not OPEN arrived. The following query throws
            ' TimeoutException if no answer comes within 500 ms.
            CurrentComPort = tComPorts.WLU4
            QueryString("#1i", ret, 500, False)

        Else
            CurrentComPort = tComPorts.NONE
            Throw New CommPortException("[OPN02] IO port not supported")
        End If

    End Sub

    Public Sub Close()

        Dim errs As String = ""
        Dim ret As String = ""

        If Not CurrentComPort = tComPorts.NONE Then
            ' Dieser Try-Catch-Block ist eine Hotfix fuer TV 4.0: Das Abschalten des Interfaces schlaegt gelegentlich fehl.
            Try
                ' This command is sent before closing, and its failure or timeout is swallowed so
                ' that the port still gets closed.
                QueryString("#Ax", ret, 200, False)
            Catch ex As Exception
                '#Ax? -> nix machen, eh wurscht
            End Try
            ' A throw here skips the reset below, so CurrentComPort stays set.
            If Not ComPort.Close(errs) Then Throw New CommPortException(errs)
        End If

        CurrentComPort = tComPorts.NONE

    End Sub

    Public Sub Query(ByVal Query As String, ByRef Answer As String)

        ' The overloads differ in defaults only. This one waits 2000 ms and allows one resend,
        ' while the TimeoutMs overload never resends.
        If CurrentComPort = tComPorts.COM1 Or CurrentComPort = tComPorts.COM2 Then AkkuInterfaceEnsureOn()
        ' A port that answers queries itself is used directly. Its errs are raised as
        ' CommPortException, and no battery event is raised here.
        If ComPort.IsQuerySupported Then
            Dim errs = ""
            ComPort.Query(BusLine, Query, Answer, 2000, errs)
            If errs <> "" Then Throw New CommPortException(errs)
        Else
            QueryString(Query, Answer, 2000, True)
            ' The battery flag is handled after the answer, so a low battery never interrupts the
            ' query itself.
            If FlagRaiseAkkuLowEvent Then
                FlagRaiseAkkuLowEvent = False
                RaiseEvent AkkuLowDetected()
            End If
        End If

    End Sub

    Public Sub Query(ByVal Query As String, ByRef Answer As String, ByVal TimeoutMs As Integer)

        If CurrentComPort = tComPorts.COM1 Or CurrentComPort = tComPorts.COM2 Then AkkuInterfaceEnsureOn()
        If ComPort.IsQuerySupported Then
            Dim errs As String = ""
            ComPort.Query(BusLine, Query, Answer, TimeoutMs, errs)
            If errs <> "" Then Throw New CommPortException(errs)
        Else
            QueryString(Query, Answer, TimeoutMs, False)
            If FlagRaiseAkkuLowEvent Then
                FlagRaiseAkkuLowEvent = False
                RaiseEvent AkkuLowDetected()
            End If
        End If

    End Sub

    Public Sub Query(ByVal Query As String, ByRef Answer As String, ByVal TimeoutMs As Integer, ByVal AutoRetry As Boolean)

        If CurrentComPort = tComPorts.COM1 Or CurrentComPort = tComPorts.COM2 Then AkkuInterfaceEnsureOn()
        If ComPort.IsQuerySupported Then
            Dim errs As String = ""
            ComPort.Query(BusLine, Query, Answer, TimeoutMs, errs)
            If errs <> "" Then Throw New CommPortException(errs)
        Else
            QueryString(Query, Answer, TimeoutMs, AutoRetry)
            If FlagRaiseAkkuLowEvent Then
                FlagRaiseAkkuLowEvent = False
                RaiseEvent AkkuLowDetected()
            End If
        End If


    End Sub

    Public Sub BeginQuery(ByVal Query As String, ByVal Callback As DlgQueryProgress)
        AutoRetryCounter = 0
        ' Uses a 100 ms poll interval and no automatic retry.
        BeginQuery(Query, 100, 0, 0, Callback)
    End Sub
    Public Sub BeginQuery(ByVal Query As String, ByVal PollIntervall As Integer, ByVal Callback As DlgQueryProgress)
        BeginQuery(Query, PollIntervall, 0, 0, Callback)
    End Sub
    Public Sub BeginQuery(ByVal Query As String, ByVal PollIntervall As Integer, ByVal RetryTimeoutMs As Integer, ByVal AutoRetryCount As Integer, ByVal Callback As DlgQueryProgress)

        Dim c As Byte
        Dim errs As String = ""
        Dim errstr As String = ""

        ' A zero or negative count disables retries, and RetryTimeoutMs is stored only when
        ' retries are on.
        If AutoRetryCount > 0 Then
            AutoRetryCounter = AutoRetryCount
            AutoRetryTimeout = RetryTimeoutMs
        Else
            AutoRetryCounter = 0
        End If


        ' The battery check runs before the pending test. It is a synchronous query of its own, so
        ' it fails silently while a query is pending.
        If CurrentComPort = tComPorts.COM1 Or CurrentComPort = tComPorts.COM2 Then AkkuInterfaceEnsureOn()
        If IsPending Then Throw New CommPortException("[PND01] Another query is pending")

        If CurrentComPort = tComPorts.UDP Then
            c = 200
            ' UDP always gets C8, which is 200: the value QueryString would compute for a 2000 ms
            ' timeout.
            UdpHeader = c.ToString("X2")
        Else
            UdpHeader = ""
        End If
        If CurrentComPort = tComPorts.IXRARIX1409 Then UdpHeader = ":" & (mBusLine - 1).ToString("X1") & "0000" & (200).ToString("X02")
        If CurrentComPort = tComPorts.IXRARIX1407 Then UdpHeader = "#0000BCRS" & (mBusLine - 1).ToString("X02") & (200).ToString("X02")

        ' Send the query.
        IsPending = True
        ReceivedBusChars = ""
        CurrentQuery = Query
        UserCallback = Callback

        ' Discards input that arrived before the query so it cannot be taken as the answer.
        ' If this read or the send throws, the query ends and IsPending is cleared again.
        Try
            ' This drain read keeps earlier input from being taken as the answer. A nonzero status
            ' means the transport could not be read.
            If ComPort.Receive(errstr) <> 0 Then Throw New CommPortException("[DRD01] Dummy read failed.")

            If Not Log Is Nothing Then Call Log("S: " & CurrentQuery)

            If Not ComPort.Send(UdpHeader & CurrentQuery, errs) Then Throw New CommPortException("[SND01] Send failed: " & errs)
        Catch
            IsPending = False
            Throw
        End Try
        ' Counting restarts at the send, and PollTimer_Tick adds the interval on each tick.
        TimeSinceQuerySended = 0
        ' PollTimer waits until the answer is complete or the time is up.
        PollTimer.Interval = PollIntervall
        PollTimer.Enabled = True

    End Sub

    Public Sub AbortQuery()
        ' A tick that is already queued still runs, but it exits early because UserCallback is
        ' Nothing.
        PollTimer.Enabled = False
        UserCallback = Nothing
        IsPending = False
    End Sub

#End Region

#Region " Private Methods "

    Private Sub QueryString(ByVal Query As String, ByRef Answer As String, ByVal TimeoutMs As Integer, ByVal AutoRetry As Boolean)

        Dim errs As String = ""

        If IsPending Then Throw New CommPortException("[PND01] Another query is pending")

        Dim IsReceived As Boolean
        Dim Tries As Integer
        ' With AutoRetry the query is sent at most twice, each time waiting TimeoutMs, so a 2000
        ' ms query can take about 4 s before timing out.
        If AutoRetry Then
            Tries = 2
        Else
            Tries = 1
        End If

        Dim status As eBifStatus
        Dim c As Byte
        If CurrentComPort = tComPorts.UDP Then
            ' The header carries the timeout in tens of milliseconds as one hex byte, and the cap
            ' keeps it inside a byte. For example, 500 ms gives 50, sent as 32, and anything above
            ' 2540 ms gives FE.
            If TimeoutMs > 2540 Then TimeoutMs = 2540
            c = CByte(TimeoutMs / 10)
            UdpHeader = c.ToString("X2")
        Else
            UdpHeader = ""
        End If

        Dim t0 As Date
        Dim Elapsed As TimeSpan
        ' An exception thrown inside this loop ends the query, so it clears IsPending too.
        Try
            Do
                IsPending = True
                ReceivedBusChars = ""
                CurrentQuery = Query
                Tries -= 1

                ' Reads once before sending; only a read failure matters here, and other results
                ' are dropped.
                status = ReceiveAnswer()
                If status = eBifStatus.failed Then Throw New CommPortException("[RCV01] Receive error: " & LastWin32ErrorCode.ToString())

                If Not Log Is Nothing Then Call Log("S: " & CurrentQuery)

                If Not ComPort.Send(UdpHeader & CurrentQuery, errs) Then Throw New CommPortException("[SND01] Send failed: " & errs)

                t0 = Now
                Elapsed = TimeSpan.Zero
                IsReceived = False
                ' Elapsed changes only while pending, and the 1 ms sleep keeps the loop from
                ' spinning at full speed.
                Do
                    Select Case ReceiveAnswer()
                        Case eBifStatus.success
                            Answer = QueryStringAnswer
                            IsReceived = True
                        Case eBifStatus.pending
                            System.Threading.Thread.Sleep(1)
                            Elapsed = Now.Subtract(t0)
                        Case eBifStatus.failed
                            Throw New CommPortException("[RCV01] Receive error: " & LastWin32ErrorCode.ToString())
                    End Select
                Loop Until (Elapsed.TotalMilliseconds > TimeoutMs Or IsReceived)
                IsPending = False
            Loop While (Tries > 0 And Not IsReceived)
        Finally
            ' Cleared on every exit, including the exceptions thrown inside the loop.
            IsPending = False
        End Try

        ' The message includes the partial text collected, which tells a silent device apart from
        ' an incomplete answer.
        If Not IsReceived Then Throw New TimeoutException("[TMO01] Timeout: " & ReceivedBusChars)

        If Not Log Is Nothing Then Call Log("R: " & Answer)

    End Sub

    Private Sub PollTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PollTimer.Tick

        Dim errstr As String = ""
        Dim Abort As Boolean = False

        Dim status As eBifStatus
        Dim ReturnString As String = ""
        Dim ShowIfTerminate As String = ""

        ' The timer stays off during the tick so that a slow callback cannot cause overlapping
        ' ticks. It is restarted only if the query continues.
        PollTimer.Enabled = False

        TimeSinceQuerySended += PollTimer.Interval
        If UserCallback Is Nothing Then
            ' Means the timer ticks although query is stopped.
            ' This is may happen if AbortQuery is called.
            Exit Sub
        End If

        status = ReceiveAnswer()
        Select Case status
            Case eBifStatus.success
                ReturnString = QueryStringAnswer
                If Not Log Is Nothing Then Call Log("R: " & ReturnString)
            Case eBifStatus.failed
                ReturnString = ReceivedBusChars ' for debug purposes ONLY
            Case eBifStatus.pending
                ReturnString = ReceivedBusChars ' for debug purposes ONLY
                ' A query still pending after more than 20000 ms of nominal time is reported as
                ' failed.
                If TimeSinceQuerySended > 20000 Then status = eBifStatus.failed
        End Select

        Call UserCallback(status, ReturnString, TimeSinceQuerySended, Abort)

        ' A final status ends the query regardless of what the callback set.
        If status <> eBifStatus.pending Then Abort = True ' if a result (auch welches) comes back, the query is no more.

        If Not Abort Then
            ' Each retry resends the same query while timing still counts from the first send, and
            ' it doubles the threshold. With RetryTimeoutMs 1000, count 2 and 100 ms ticks,
            ' resends happen at 1100 and 2100 ms.
            If AutoRetryCounter > 0 And TimeSinceQuerySended > AutoRetryTimeout Then
                AutoRetryCounter -= 1
                AutoRetryTimeout += AutoRetryTimeout

                ShowIfTerminate = ReceivedBusChars
                ' Clearing the collected text and draining input keeps parts of the old reply out
                ' of the new answer.
                ReceivedBusChars = ""
                If ComPort.Receive(errstr) <> 0 Then Throw New CommPortException("[DRD02] Dummy read failed.")
                fTVmain.DebugForm.Log(1, "", "*** Retry Query" & CurrentQuery & "(received: " & ShowIfTerminate & ")" & vbCrLf)
                If Not ComPort.Send(UdpHeader & CurrentQuery, errstr) Then Throw New CommPortException("[SND02] Send failed: " & errstr)
            End If
            PollTimer.Enabled = True
        Else
            UserCallback = Nothing
            ' Clearing this lets the next query start.
            IsPending = False

            If FlagRaiseAkkuLowEvent Then
                FlagRaiseAkkuLowEvent = False
                RaiseEvent AkkuLowDetected()
            End If

        End If

    End Sub

    Private Function ReceiveAnswer() As eBifStatus

        Dim RecChars As String = ""
        Dim EndIndex As Integer
        Dim errs As String = ""

        ' A nonzero transport status fails the poll. Text beginning with ERR: is still kept for
        ' the timeout or debug message.
        LastWin32ErrorCode = ComPort.Receive(RecChars)

        If LastWin32ErrorCode <> 0 Then
            If RecChars.StartsWith("ERR:") Then ReceivedBusChars &= RecChars
            Return eBifStatus.failed
        End If

        ' The answer is complete at a line feed; until one arrives, chunks are only collected.
        EndIndex = RecChars.IndexOf(vbLf)   '\n

        If EndIndex < 0 Then
            ReceivedBusChars &= RecChars
            Return eBifStatus.pending
        End If

        ' A query ending in a line feed is echoed with its own line feed, so the reply is complete
        ' at the second one. For example, query #1x\n with collected text #1x\nOK\n becomes
        ' #1x\nOK, then OK after the echo cut.
        If CurrentQuery.EndsWith(vbLf) Then
            ReceivedBusChars &= RecChars
            If ReceivedBusChars.IndexOf(vbLf) = ReceivedBusChars.LastIndexOf(vbLf) Then Return eBifStatus.pending
            QueryStringAnswer = ReceivedBusChars.TrimEnd(Chr(10)) ' Remove last \n
            RemoveBusEcho(QueryStringAnswer, errs)
            If Not errs = "" Then Return eBifStatus.failed
            Return eBifStatus.success
        End If

        ' Characters after the first line feed in this chunk are dropped. For example, query #1v
        ' with chunks #1v12 and 3\n gives #1v123, then 123 after the three-character echo is cut.
        QueryStringAnswer = ReceivedBusChars & RecChars.Substring(0, EndIndex)
        RemoveBusEcho(QueryStringAnswer, errs)
        If Not errs = "" Then Return eBifStatus.failed
        Return eBifStatus.success


    End Function

    Public Sub RemoveBusEcho(ByRef s As String, ByRef errs As String)

        errs = ""
        If CurrentComPort = tComPorts.IXRARIX1409 Then
            ' Substring throws when the reply is shorter than eight characters.
            s = s.Substring(8)
        ElseIf CurrentComPort = tComPorts.IXRARIX1407 Then
            Dim l As Integer
            l = DirectCast(ComPort, Ixrarix1407RemoteCmd).BusEchoLength(CurrentQuery)
            ' Cuts four characters plus the transport-specific echo length.
            s = s.Substring(4 + l)
        Else
            ' Other transports echo the query text itself, so its length is cut. A shorter reply
            ' is reported through errs, which ReceiveAnswer turns into failed.
            If s.Length >= CurrentQuery.Length Then
                s = s.Substring(CurrentQuery.Length)
            Else
                errs = "[ECH01] Received answer is too short."
            End If
        End If


    End Sub

    Private Sub AkkuInterfaceEnsureOn()

        Dim ret As String = ""

        ' An answer ending in 64 clears the low flag and one ending in 0A sets it. Any other
        ' answer keeps the old state, and errors are ignored.
        If Not AssumeAkkuInterfaceIsOn Then
            Try
                QueryString(" #Ab", ret, 200, False)
                If ret.EndsWith("64") Then
                    mIsAkkuLow = False
                ElseIf ret.EndsWith("0A") Then
                    mIsAkkuLow = True
                    FlagRaiseAkkuLowEvent = True
                End If
            Catch ex As Exception
                ' do nothing
            End Try
        End If

        ' Each call restarts the 5000 ms timer, so the battery check repeats only after five
        ' seconds without queries.
        AkkuTimer.Enabled = False
        AssumeAkkuInterfaceIsOn = True
        AkkuTimer.Interval = 5000
        AkkuTimer.Enabled = True

    End Sub

    Private Sub AkkuAutoOffTimerTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AkkuTimer.Tick

        ' The next COM1 or COM2 query will check the battery again.
        AssumeAkkuInterfaceIsOn = False
        AkkuTimer.Enabled = False

    End Sub

    ''' <summary>
    ''' Busy-waits in 1 ms sleeps until more than MilliSeconds have passed, blocking the calling
    ''' thread.
    ''' </summary>
    Private Sub WasteTime(ByVal MilliSeconds As Integer)
        Dim d As New TimeSpan(0, 0, 0, 0, MilliSeconds)
        Dim t0 As Date = Now
        Dim DoTerminate As Boolean = False
        Do
            If Now.Subtract(t0) > d Then
                DoTerminate = True
            Else
                System.Threading.Thread.Sleep(1)
            End If
        Loop Until DoTerminate
    End Sub

#End Region

End Class

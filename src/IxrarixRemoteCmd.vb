' Two classes drive a device over UDP; each implements I1400ComPort, binds local port 13313 and
' connects to port 13312 on the address passed to Open. Callers open the link first, then send bus
' queries or system commands, then close it, and every send is one ASCII datagram ending in a line
' feed. The 1407 class reads the serial and firmware revision during Open, and that revision later
' decides how many echoed characters Query strips from each reply, so Open must come before Query.
' Waiting reads poll the socket in 50 ms steps until a datagram arrives or the timeout runs out,
' and an empty string then stands for no answer. The SSYS and SIPS commands share one frame prefix
' and count as successful only when the reply has "OK" at characters 8 and 9.
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.NetworkInformation
Imports System.Text

''' <summary>
''' UDP link to an IXRARIX1407 bus interface: bus queries with retries plus system commands for
''' serial, MAC, IP and subnet.
''' </summary>
Public Class Ixrarix1407RemoteCmd
    Implements I1400ComPort

    ''' <summary>
    ''' The client stays bound to local port 13313 from Open until Close, and every send and receive
    ''' in the class goes through it.
    ''' </summary>
    Private UdpClient As UdpClient
    ''' <summary>
    ''' Passed ByRef to each UdpClient.Receive call, so after a read it holds the endpoint the
    ''' datagram came from.
    ''' </summary>
    Private RemoteEndPoint As IPEndPoint
    Private BroadcastEndPoint As IPEndPoint
    Private IsUdpPacketAvail As Boolean

    Public Serial As String = ""
    Public FirmwareRevision As String = ""
    Public Enum eBifStatus As Integer
        success = 0
        pending
        failed = -1
    End Enum
    Private SendCmdId As Byte = 0
    Private RecvCmdId As Byte = &HFF
    Private LastAnswerBytes() As Byte

    ''' <summary>
    ''' Wait for system command replies in units of 10 ms. SysCmd multiplies it by 10, so the
    ''' default 50 gives 500 ms and the Byte maximum 255 gives 2550 ms.
    ''' </summary>
    Public Timeout10ms As Byte = 50

    Public Event RemoteCmdProgress(ProgressCounter As Integer, MaxCount As Integer)

    ''' <summary>
    ''' Resolves the local computer name through DNS and returns every address listed for it, which
    ''' may mix IPv4 and IPv6 entries.
    ''' </summary>
    Public Function GetLocalIpList() As IPAddress()
        Dim host As IPHostEntry
        host = Dns.GetHostEntry(SystemInformation.ComputerName)
        Return host.AddressList
    End Function

    ''' <summary>
    ''' Gives the number of query characters the device echoes ahead of its answer, chosen by the
    ''' firmware revision read in Open: "UD16" echoes the whole query, "UD17" one character, and any
    ''' other revision none. Before a successful Open the revision is empty and the result is 0.
    ''' </summary>
    Public Function BusEchoLength(Query As String) As Integer
        If (FirmwareRevision = "UD16") Then Return Query.Length
        If (FirmwareRevision = "UD17") Then Return 1
        Return 0
    End Function
    Public Function Open(Param1 As String, Param2 As String, ByRef errs As String) As Boolean Implements I1400ComPort.Open
        Dim remIPadress As IPAddress = System.Net.IPAddress.Parse(Param1)

        ' Both ports are fixed, and only the remote address comes from Param1, which
        ' IPAddress.Parse rejects with an exception if it is not a valid address. Param2 is not
        ' used.
        UdpClient = New UdpClient(13313)
        RemoteEndPoint = New IPEndPoint(remIPadress, 13312)

        ' Connect sets the default destination, so later Send calls need no endpoint. DontFragment
        ' sets the IP don't-fragment flag on outgoing datagrams.
        UdpClient.Connect(RemoteEndPoint)
        UdpClient.DontFragment = True

        ' Nothing in Open writes errs before this check, so a caller that passes in a non-empty
        ' errs gets False and no identify exchange takes place.
        If (errs <> "") Then
            Open = False
        Else
            ' Send1407 appends a second line feed, so the identify frame goes out ending in two.
            ' The reply is awaited for up to one second.
            Send1407("#0000IDFY" & vbLf, errs)
            Dim slist As String = ""
            slist = ReceiveUdpString(1000)
            ' The identify reply must hold "IXRARIX1407", a 4-character serial and a 4-character
            ' firmware revision; any other reply leaves Open False.
            If (slist.Length >= 19) AndAlso (slist.Substring(0, 11) = "IXRARIX1407") Then
                Serial = slist.Substring(11, 4)
                FirmwareRevision = slist.Substring(15, 4)
                If (errs = "") Then Open = True Else Open = False
            End If
        End If
    End Function
    Public Function Close(ByRef errs As String) As Boolean Implements I1400ComPort.Close
        UdpClient.Close()

        ' The result depends only on the errs value passed in, and the socket is closed either
        ' way.
        If (errs = "") Then Close = True Else Close = False
    End Function
    Public ReadOnly Property Available As Integer
        Get
            Return UdpClient.Available
        End Get
    End Property

    ''' <summary>
    ''' Starts one asynchronous receive, then sleeps in 50 ms steps while pumping the Windows Forms
    ''' message loop until the callback raises the flag or the count runs out; Timeout 1000 allows
    ''' 21 steps. The datagram is taken with EndReceive and decoded only when the flag was set.
    ''' </summary>
    Public Function Old_ReceiveUdpString(Timeout As Integer) As String
        Dim iResult As IAsyncResult = Nothing
        IsUdpPacketAvail = False
        Dim cnt As Integer = (Timeout / 50) + 1
        iResult = UdpClient.BeginReceive(AddressOf UdpReceiveCallback, Nothing)

        Do
            System.Threading.Thread.Sleep(50)
            cnt -= 1
            System.Windows.Forms.Application.DoEvents()
        Loop Until (IsUdpPacketAvail Or cnt = 0)

        Dim receivedData As Byte() = UdpClient.EndReceive(iResult, RemoteEndPoint)
        If IsUdpPacketAvail Then
            Return Encoding.ASCII.GetString(receivedData)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Runs when the asynchronous receive completes and only raises the flag that
    ''' Old_ReceiveUdpString polls.
    ''' </summary>
    Private Sub UdpReceiveCallback(ByVal ar As IAsyncResult)
        If ar Is Nothing Then Return
        If ar.IsCompleted Then IsUdpPacketAvail = True
    End Sub

    ''' <summary>
    ''' Checks the socket every 50 ms and returns the first waiting datagram as ASCII, with trailing
    ''' line feeds removed. The test sits at the end of the loop, so Timeout 1000 gives 20 checks
    ''' and Timeout 0 still gives one. An empty result means nothing arrived in time.
    ''' </summary>
    Public Function ReceiveUdpString(Timeout As Integer) As String
        Dim receivedData As Byte()
        Dim RecChars As String = ""
        Dim t As Integer = 0

        Do
            If (UdpClient.Available > 0) Then
                receivedData = UdpClient.Receive(RemoteEndPoint)
                RecChars = Encoding.ASCII.GetString(receivedData)
                RecChars = RecChars.TrimEnd(New Char() {vbLf})

                Return RecChars
            End If
            System.Threading.Thread.Sleep(50)
            t += 50
        Loop While (t < Timeout)
        RecChars = ""
        Return RecChars
    End Function

    ''' <summary>
    ''' Reads at most one datagram per call and does not wait. Characters 2 and 3 carry the status:
    ''' "00" hands the reply back unchanged, "01" clears it and still returns 0, and any other code
    ''' or an "ERR:OPFL" reply returns -1. With nothing waiting the result is also 0 with empty
    ''' text, so the return value alone does not tell that case apart from "01".
    ''' </summary>
    Public Function Receive(ByRef RecChars As String) As Integer Implements I1400ComPort.Receive
        Dim receivedData As Byte()
        ''-1 = vorerst keine Daten empfangen
        ' 0 = korrekt recChars bereitgestellt
        '+1 = warten auf n, Achtung ersetzt recChars!
        If (Me.Available = 0) Then
            RecChars = ""
            Return 0
        End If
        receivedData = UdpClient.Receive(RemoteEndPoint)
        RecChars = Encoding.ASCII.GetString(receivedData)

        If (RecChars = "") Then Receive = -1 : Exit Function
        If (RecChars.StartsWith("ERR:OPFL")) Then Receive = -1 : Exit Function

        If (RecChars.Substring(2, 2) = "00") Then
            Receive = 0
        ElseIf (RecChars.Substring(2, 2) = "01") Then
            RecChars = ""
            Receive = 0
        Else
            RecChars = ""
            Receive = -1
        End If

    End Function
    ''' <summary>
    ''' Appends the line feed terminator and sends one datagram. errs is never set and the result is
    ''' always True.
    ''' </summary>
    Public Function Send(SendStr As String, ByRef errs As String) As Boolean Implements I1400ComPort.Send
        Dim SendBytes() As Byte = Encoding.ASCII.GetBytes(SendStr & vbLf)
        UdpClient.Send(SendBytes, SendBytes.Length)
        Return True
    End Function

    ReadOnly Property IsQuerySupported As Boolean Implements I1400ComPort.IsQuerySupported
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Any "#" in the query becomes "%" before framing. Example: BusLine 1, TimeoutMs 500 and Query
    ''' "AB" give "#0000BCRS0032AB", where 00 is the zero-based bus line and 32 is 500 \ 10 in hex.
    ''' </summary>
    Sub Query(BusLine As Integer, Query As String, ByRef Answer As String, TimeoutMs As Integer, ByRef errs As String) Implements I1400ComPort.Query
        Dim QSt As String
        Dim u As Integer = 0

        Query = Query.Replace("#"c, "%"c)
        QSt = "#0000BCRS" & (BusLine - 1).ToString("X2") & (TimeoutMs \ 10).ToString("X02") & Query

        Dim SendBytes() As Byte = Encoding.ASCII.GetBytes(QSt & vbLf)
        ' Makes up to three attempts, each waiting TimeoutMs plus 2000 ms. Only a missing answer
        ' or an "ERR" reply tries again, and any other reply ends the loop by setting u to 99.
        ' After three failures errs holds the last attempt's error.
        Do
            u += 1
            ' Each attempt reports only its own error.
            errs = ""
            UdpClient.Send(SendBytes, SendBytes.Length)
            Answer = Me.ReceiveUdpString(TimeoutMs + 2000)
            If (Answer = "") Then
                errs = "Com-Error: No answer."
            ElseIf (Answer.StartsWith("ERR")) Then
                errs = "Com-Error: " & Answer
                Answer = ""
            Else
                ' Example: with firmware "UD16" and query "AB", the reply "xx00ABdata" loses 4 + 2
                ' characters and yields "data". Status "01" gives an empty answer with no error,
                ' and any other status puts the whole reply in errs.
                Dim rOkBusErr As String = Answer.Substring(2, 2)
                If (rOkBusErr = "00") Then
                    Answer = Answer.Substring(4 + Me.BusEchoLength(Query))
                    Answer = Answer.TrimEnd(New Char() {vbLf})
                    u = 99
                ElseIf (rOkBusErr = "01") Then
                    Answer = "" : u = 99
                Else
                    errs = "Com-Error: " & Answer : Answer = "" : u = 99
                End If
            End If

        Loop Until (u >= 3)
        Exit Sub
    End Sub
    ''' <summary>
    ''' errs is accepted but neither read nor set.
    ''' </summary>
    Sub Send1407(str As String, ByRef errs As String)
        Dim SendBytes() As Byte = Encoding.ASCII.GetBytes(str & vbLf)
        UdpClient.Send(SendBytes, SendBytes.Length)
    End Sub
    ''' <summary>
    ''' Does the same single read without waiting as Receive, but returns the raw text with no
    ''' status check and always returns 0.
    ''' </summary>
    Public Function Receive1407(ByRef RecChars As String) As Integer
        Dim receivedData As Byte()
        ''-1 = vorerst keine Daten empfangen
        ' 0 = korrekt recChars bereitgestellt
        '+1 = warten auf n, Achtung ersetzt recChars!
        If (Me.Available = 0) Then
            RecChars = ""
            Return 0
        End If
        receivedData = UdpClient.Receive(RemoteEndPoint)
        RecChars = Encoding.ASCII.GetString(receivedData)
        Return 0

    End Function
    ''' <summary>
    ''' Puts the ":$0000F0" prefix in front of the command and waits Timeout10ms × 10 ms for one
    ''' reply. Send1407 never sets errs, so the wait happens whenever errs was empty on entry;
    ''' otherwise Answer is left untouched.
    ''' </summary>
    Sub SysCmd(Cmd As String, ByRef Answer As String, ByRef errs As String)
        '"SID",d,cc,Ser,vv,dmy,hms
        Cmd = ":$0000F0" & Cmd
        Send1407(Cmd, errs)
        If (errs = "") Then
            '#SID47110120190708145122
            Answer = ReceiveUdpString(Timeout10ms * 10)
        Else
        End If
    End Sub
    ''' <summary>
    ''' Serial and Mac are joined straight after "SSYS " with no separator. scmd is reused to
    ''' receive the reply, and an empty or short reply, or one without "OK" at characters 8 and 9,
    ''' sets the failure message.
    ''' </summary>
    Sub yyCmdSSYS(Serial As String, Mac As String, ByRef errs As String)
        '#SID4711012019070814512252
        '  4711                    serial
        '      01                  firmware-version
        '        20190708          date
        '                14512252  time

        Dim scmd As String = ""
        errs = ""

        scmd = "SSYS " & Serial & Mac
        SysCmd(scmd, scmd, errs)

        If (errs = "") Then
            If scmd.Length < 10 OrElse Not (scmd.Substring(8, 2) = "OK") Then
                errs = "Failed - NOT received final ok."
            End If
        Else
        End If
    End Sub
    Sub CmdSIPS(IP As String, Subnet As String, Location As String, ByRef errs As String)
        Dim scmd As String = ""
        Dim sIP As String = ""
        Dim sSub As String = ""
        Dim arr() As String

        arr = IP.Split(New Char() {"."c})
        sIP = Byte.Parse(arr(0)).ToString("X02") & Byte.Parse(arr(1)).ToString("X02") & Byte.Parse(arr(2)).ToString("X02") & Byte.Parse(arr(3)).ToString("X02")

        arr = Subnet.Split(New Char() {"."c})
        sSub = Byte.Parse(arr(0)).ToString("X02") & Byte.Parse(arr(1)).ToString("X02") & Byte.Parse(arr(2)).ToString("X02") & Byte.Parse(arr(3)).ToString("X02")

        errs = ""

        ' Location follows the eight hex digits of the IP and the eight of the subnet with no
        ' separator.
        scmd = "SIPS " & sIP & sSub & Location
        SysCmd(scmd, scmd, errs)

        If (errs = "") Then
            If scmd.Length < 10 OrElse Not (scmd.Substring(8, 2) = "OK") Then
                errs = "Failed - NOT received final ok."
            End If
        Else
        End If

    End Sub

End Class
''' <summary>
''' UDP link to an IXRARIX1409 with a shorter query frame, a single send per query and no identify
''' step.
''' </summary>
Public Class Ixrarix1409RemoteCmd 'Ethernet(IPV4) RS232 Transparent Mode
    Implements I1400ComPort

    'https://stackoverflow.com/questions/18251782/intercheck-if-udpclient-connection-is-active

    Private UdpClient As UdpClient
    Private RemoteEndPoint As IPEndPoint
    Private BroadcastEndPoint As IPEndPoint
    Private IsUdpPacketAvail As Boolean

    Public Enum eBifStatus As Integer
        success = 0
        pending
        failed = -1
    End Enum
    Private SendCmdId As Byte = 0
    Private RecvCmdId As Byte = &HFF
    Private LastAnswerBytes() As Byte

    Public Timeout10ms As Byte = 50

    Public Event RemoteCmdProgress(ProgressCounter As Integer, MaxCount As Integer)

    Public Function GetLocalIpList() As IPAddress()
        Dim host As IPHostEntry
        host = Dns.GetHostEntry(SystemInformation.ComputerName)
        Return host.AddressList
    End Function

    ''' <summary>
    ''' No identify exchange takes place here, so the result depends only on the errs passed in.
    ''' Failures while setting up the socket surface as exceptions.
    ''' </summary>
    Public Function Open(Param1 As String, Param2 As String, ByRef errs As String) As Boolean Implements I1400ComPort.Open
        Dim remIPadress As IPAddress = System.Net.IPAddress.Parse(Param1)

        UdpClient = New UdpClient(13313)
        RemoteEndPoint = New IPEndPoint(remIPadress, 13312)

        UdpClient.Connect(RemoteEndPoint)
        UdpClient.DontFragment = True

        If (errs = "") Then Open = True Else Open = False
    End Function
    Public Function Close(ByRef errs As String) As Boolean Implements I1400ComPort.Close
        UdpClient.Close()

        If (errs = "") Then Close = True Else Close = False
    End Function
    Public ReadOnly Property Available As Integer
        Get
            Return UdpClient.Available
        End Get
    End Property

    ''' <summary>
    ''' The division is done in floating point and stored as an integer, so Timeout 500 gives 11
    ''' steps of 50 ms, about 550 ms in all. Application.DoEvents keeps a Windows Forms caller
    ''' responsive during the wait, and the socket's Available count is checked again after each
    ''' step.
    ''' </summary>
    Public Function ReceiveUdpString(Timeout As Integer) As String
        IsUdpPacketAvail = False
        Dim cnt As Integer = (Timeout / 50) + 1

        Do
            System.Threading.Thread.Sleep(50)
            cnt -= 1
            System.Windows.Forms.Application.DoEvents()
            IsUdpPacketAvail = UdpClient.Available > 0
        Loop Until (IsUdpPacketAvail Or cnt = 0)

        ' Only a datagram that has arrived is read, so a silent device gives "" after the timeout.
        If IsUdpPacketAvail Then
            Dim receivedData As Byte() = UdpClient.Receive(RemoteEndPoint)
            Return Encoding.ASCII.GetString(receivedData)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Reads one waiting datagram with no status check. The return value is 0 whether or not data
    ''' was read, so only an empty RecChars shows that nothing arrived.
    ''' </summary>
    Public Function Receive(ByRef RecChars As String) As Integer Implements I1400ComPort.Receive
        Dim receivedData As Byte()
        ''-1 = vorerst keine Daten empfangen
        ' 0 = korrekt recChars bereitgestellt
        '+1 = warten auf n, Achtung ersetzt recChars!
        If (Me.Available = 0) Then
            RecChars = ""
            Return 0
        End If
        receivedData = UdpClient.Receive(RemoteEndPoint)
        RecChars = Encoding.ASCII.GetString(receivedData)

        Return 0
    End Function
    Public Function Send(SendStr As String, ByRef errs As String) As Boolean Implements I1400ComPort.Send
        Dim SendBytes() As Byte = Encoding.ASCII.GetBytes(SendStr & vbLf)
        UdpClient.Send(SendBytes, SendBytes.Length)

        Return True
    End Function

    ReadOnly Property IsQuerySupported As Boolean Implements I1400ComPort.IsQuerySupported
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' The frame is ":", the zero-based bus line in at least one hex digit, four zeros, the timeout
    ''' in tens of milliseconds, and the query unchanged. Example: BusLine 3, TimeoutMs 200 and
    ''' Query "XY" give ":2000014XY". A BusLine above 16 widens the bus field to two digits. There
    ''' is one send, one wait of TimeoutMs and no retry, and errs is never set.
    ''' </summary>
    Sub Query(BusLine As Integer, Query As String, ByRef Answer As String, TimeoutMs As Integer, ByRef errs As String) Implements I1400ComPort.Query
        Dim QSt As String
        QSt = ":" & (BusLine - 1).ToString("X1") & "0000" & (TimeoutMs \ 10).ToString("X02") & Query
        Dim SendBytes() As Byte = Encoding.ASCII.GetBytes(QSt & vbLf)
        UdpClient.Send(SendBytes, SendBytes.Length)

        Answer = Me.ReceiveUdpString(TimeoutMs)
        ' The first 8 characters of the reply are a header; only the rest is handed back, and a
        ' reply without it gives "".
        If Answer.Length < 8 Then Answer = "" Else Answer = Answer.Substring(8)
        Answer = Answer.TrimEnd(New Char() {vbLf})

        Exit Sub
    End Sub
    Sub Send1409(str As String, ByRef errs As String)
        Dim SendBytes() As Byte = Encoding.ASCII.GetBytes(str & vbLf)
        UdpClient.Send(SendBytes, SendBytes.Length)

    End Sub
    Public Function Receive1409(ByRef RecChars As String) As Integer
        Dim receivedData As Byte()
        ''-1 = vorerst keine Daten empfangen
        ' 0 = korrekt recChars bereitgestellt
        '+1 = warten auf n, Achtung ersetzt recChars!
        If (Me.Available = 0) Then
            RecChars = ""
            Return 0
        End If
        receivedData = UdpClient.Receive(RemoteEndPoint)
        RecChars = Encoding.ASCII.GetString(receivedData)

        Return 0
    End Function
    ''' <summary>
    ''' Uses the same prefix and wait as the 1407 SysCmd, but sends through Send1409.
    ''' </summary>
    Sub SysCmd(Cmd As String, ByRef Answer As String, ByRef errs As String)
        '"SID",d,cc,Ser,vv,dmy,hms
        Cmd = ":$0000F0" & Cmd
        Send1409(Cmd, errs)
        If (errs = "") Then
            '#SID47110120190708145122
            Answer = ReceiveUdpString(Timeout10ms * 10)
        Else
        End If
    End Sub
    ''' <summary>
    ''' The reply is judged only by "OK" at characters 8 and 9. A missing reply comes back empty and
    ''' is therefore reported as a failure.
    ''' </summary>
    Sub CmdSSYS(Serial As String, Mac As String, ByRef errs As String)
        '#SID4711012019070814512252
        '  4711                    serial
        '      01                  firmware-version
        '        20190708          date
        '                14512252  time

        Dim scmd As String = ""
        errs = ""

        scmd = "SSYS " & Serial & Mac
        SysCmd(scmd, scmd, errs)

        If (errs = "") Then
            If scmd.Length < 10 OrElse Not (scmd.Substring(8, 2) = "OK") Then
                errs = "Failed - NOT received final ok."
            End If
        Else
        End If
    End Sub
    Sub CmdSIPS(IP As String, Subnet As String, Location As String, ByRef errs As String)
        Dim scmd As String = ""
        Dim sIP As String = ""
        Dim sSub As String = ""
        Dim arr() As String

        arr = IP.Split(New Char() {"."c})
        sIP = Byte.Parse(arr(0)).ToString("X02") & Byte.Parse(arr(1)).ToString("X02") & Byte.Parse(arr(2)).ToString("X02") & Byte.Parse(arr(3)).ToString("X02")

        arr = Subnet.Split(New Char() {"."c})
        sSub = Byte.Parse(arr(0)).ToString("X02") & Byte.Parse(arr(1)).ToString("X02") & Byte.Parse(arr(2)).ToString("X02") & Byte.Parse(arr(3)).ToString("X02")

        errs = ""

        scmd = "SIPS " & sIP & sSub & Location
        SysCmd(scmd, scmd, errs)

        If (errs = "") Then
            If scmd.Length < 10 OrElse Not (scmd.Substring(8, 2) = "OK") Then
                errs = "Failed - NOT received final ok."
            End If
        Else
        End If


    End Sub
End Class

''' <summary>
''' Runs a localhost TCP server that answers framed binary commands with tilt sensor data.
''' StartServer takes the port from ReadPortSetting and opens the listener. Each call to
''' ServiceDuPos, whether direct or through Update, polls once: AcceptCmd accepts a waiting client
''' or gathers bytes into RecFrame until a whole frame is present, then returns its command code.
''' The matching case builds a reply in Response through BeginResponse, the Add methods and
''' EndResponse, which must run in that order. Both directions use the same frame: byte 0, then a
''' two-byte little-endian total length, then a two-byte command code, then the payload.
''' </summary>
Public Class clDuPosInterface
    Private ipAddress As System.Net.IPAddress = System.Net.Dns.Resolve("localhost").AddressList(0)
    Private DuPosListener As System.Net.Sockets.TcpListener
    Private DuPosClient As System.Net.Sockets.TcpClient
    Private DuPosStream As System.Net.Sockets.NetworkStream
    Private IsClientConnected As Boolean
    ''' <summary>
    ''' RecFrame holds received bytes that are not yet consumed, and RecIdx counts them. Response is
    ''' filled by the Add methods, and its size caps any reply at 1024 bytes.
    ''' </summary>
    Private RecFrame(1023) As Byte
    Private Response(1023) As Byte
    Private ResponseLen As Integer
    Private RecIdx As Integer
    Private CmdCode As Integer
    Public IsTVserverRunning As Boolean
    Public TvserverPort As Integer

    Private Enum eCmdCode
        NoClient = -1
        NoCmd = 0
        OpenSource = 1
        GetPowerInformation = 2
        GetSensors = 3
        GetValues = 4
    End Enum

    Public Function ReadPortSetting() As Integer
        ' 1499 is returned when the file cannot be read, has no matching line, or its port text
        ' does not parse, because the Catch swallows every exception.
        Dim PortNum As Integer = 1499
        Dim fs As System.IO.StreamReader = Nothing
        'entry e.g. title tiltview 1499/tcp
        Try
            fs = New System.IO.StreamReader("c:\Windows\system32\drivers\etc\services.")
            Dim aLine As String
            Dim Pidx As Integer
            Do
                aLine = fs.ReadLine()
                If Not aLine Is Nothing Then
                    ' A matching line must be longer than 13 characters. For "tiltview 1499/tcp",
                    ' cutting the first 8 characters and trimming leaves "1499/tcp", and the text
                    ' before "/" parses to 1499.
                    If aLine.Length > 13 Then
                        If aLine.Substring(0, 8) = "tiltview" Then
                            aLine = aLine.Substring(8)
                            aLine = aLine.TrimStart(" ")
                            Pidx = aLine.IndexOf("/")
                            aLine = aLine.Substring(0, Pidx)
                            PortNum = Integer.Parse(aLine)
                            Exit Do
                        End If
                    End If
                End If
            Loop Until aLine Is Nothing
        Catch e As Exception
        Finally
            If fs IsNot Nothing Then fs.Close()
        End Try
        Return PortNum
    End Function

    ''' <summary>
    ''' Opening resets the client state and partial-frame count, so a restart never reuses stale
    ''' bytes; a failed bind or start returns False rather than throwing.
    ''' </summary>
    Public Function Open(ByVal portnum As Integer) As Boolean
        Dim res As Boolean = False
        IsClientConnected = False
        RecIdx = 0
        Try
            DuPosListener = New System.Net.Sockets.TcpListener(ipAddress, portnum)
            DuPosListener.Start()
            res = True
        Catch
            res = False
        End Try
        Return res
    End Function

    Public Sub Close()
        If IsClientConnected Then DuPosClient.Close()
        IsClientConnected = False
        If Not DuPosListener Is Nothing Then DuPosListener.Stop()
    End Sub

    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit)> _
    Public Structure tCnvSingleToByteField
        <System.Runtime.InteropServices.FieldOffset(0)> Public s As Single
        <System.Runtime.InteropServices.FieldOffset(0)> Public b0 As Byte
        <System.Runtime.InteropServices.FieldOffset(1)> Public b1 As Byte
        <System.Runtime.InteropServices.FieldOffset(2)> Public b2 As Byte
        <System.Runtime.InteropServices.FieldOffset(3)> Public b3 As Byte
    End Structure
    Public Structure tLastTiltMeasures
        Public TiltAroundX As Single
        Public TiltAroundY As Single
    End Structure
    Private params() As Byte = New Byte(1023) {}
    Private leng As Integer

    ''' <summary>
    ''' Indexed by the sensor's SensorIndex, which gives 11 slots (0 to 10); any higher index throws
    ''' in Update or GetValues.
    ''' </summary>
    Private LastTiltMeasures(10) As tLastTiltMeasures
    Private SensorIndex As Integer
    Private CnvSingleToBytes As tCnvSingleToByteField

    ''' <summary>
    ''' Returns -1 while no client is connected, 0 while no complete frame is buffered, or the
    ''' frame's command code. In that last case params holds the payload and len holds its length.
    ''' </summary>
    Public Function AcceptCmd(ByRef params() As Byte, ByRef len As Integer) As Integer
        ' A socket that reads as ready with no byte to read has been closed by the client; the
        ' server then accepts the next one.
        If IsClientConnected AndAlso DuPosClient.Client.Poll(0, System.Net.Sockets.SelectMode.SelectRead) AndAlso DuPosClient.Available = 0 Then
            DuPosClient.Close()
            IsClientConnected = False
            RecIdx = 0
        End If
        If IsClientConnected Then
            AcceptCmd = 0
            ' Bytes are read one at a time and never past the end of RecFrame, so a burst longer
            ' than the buffer stays in the socket for the next call.
            While DuPosStream.DataAvailable AndAlso RecIdx < RecFrame.Length
                DuPosStream.Read(RecFrame, RecIdx, 1)
                RecIdx += 1
            End While
            ' Five bytes complete the header. For example, 255 7 0 4 0 10 20 gives tot = 7,
            ' command 4 and len 2, with params 10 and 20.
            If RecIdx > 4 Then
                'cmd has been send, already
                Dim tot As Integer = RecFrame(1) + 256 * RecFrame(2)
                ' Byte 0 is never checked. A bad length discards everything buffered, including
                ' any bytes of later frames.
                If tot < 5 OrElse tot > RecFrame.Length Then
                    'frame length does not fit the receive buffer, drop it
                    RecIdx = 0
                ElseIf RecIdx >= tot Then
                    AcceptCmd = RecFrame(3) + 256 * RecFrame(4)
                    len = tot - 5
                    For i As Integer = 5 To tot - 1
                        params(i - 5) = RecFrame(i)
                    Next
                    ' Bytes past the frame belong to the next one, so they are moved to the front
                    ' and kept.
                    If RecIdx > tot Then
                        For i As Integer = tot To RecIdx - 1
                            RecFrame(i - tot) = RecFrame(i)
                        Next
                        RecIdx -= tot
                    Else
                        RecIdx = 0
                    End If
                End If
            End If
        Else
            AcceptCmd = eCmdCode.NoClient
            ' Accepts at most one client per call and returns -1 for that call; reading starts on
            ' the next call.
            If DuPosListener.Pending Then 'will only accept once a client becomes connected
                DuPosClient = DuPosListener.AcceptTcpClient()
                DuPosStream = DuPosClient.GetStream()
                IsClientConnected = True
            End If
        End If
    End Function

    Public Sub StartServer()
        TvserverPort = ReadPortSetting()
        If Open(TvserverPort) Then
            IsTVserverRunning = True
        Else
            IsTVserverRunning = False
        End If
    End Sub

    ''' <summary>
    ''' The parameter hides the SensorIndex field. Every measurement update also gives the client a
    ''' chance to be served.
    ''' </summary>
    Public Sub Update(ByVal SensorIndex As Integer, ByVal TiltByX As Single, ByVal TiltByY As Single, ByVal Temperature As Single)
        LastTiltMeasures(SensorIndex).TiltAroundX = TiltByX
        LastTiltMeasures(SensorIndex).TiltAroundY = TiltByY
        ServiceDuPos()
    End Sub

    Public Sub ServiceDuPos()
        CmdCode = AcceptCmd(params, leng)
        Select Case CmdCode
            Case eCmdCode.NoClient
            Case eCmdCode.NoCmd
            Case eCmdCode.OpenSource
                ' An OpenSource reply carries only the status byte 0.
                BeginResponse(CmdCode)
                AddResponseByte(0)
                EndResponse()
            Case eCmdCode.GetPowerInformation
                BeginResponse(CmdCode)
                AddResponseByte(0)
                AddResponseByte(1)
                AddResponseByte(100)
                EndResponse()
            Case eCmdCode.GetSensors
                BeginResponse(CmdCode)
                ' The first payload byte is 0 when any IXRARIX1401AT or IXRARIX1402 sensor is counted, and
                ' 4 otherwise.
                If clIXRARIX1400Core.NumSensors.IXRARIX1401AT + clIXRARIX1400Core.NumSensors.IXRARIX1402 > 0 Then
                    AddResponseByte(0)
                Else
                    AddResponseByte(4)
                End If
                ' The per-sensor count byte written below is the same total on each entry and is
                ' not the sensor's position. Each entry is followed by the serial and the location
                ' strings suffixed with X and Y.
                For i As Int16 = 0 To clIXRARIX1400Core.NumSensors.Total - 1
                    If clIXRARIX1400Core.ScannedSensors(i).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1401AT Or _
                                          clIXRARIX1400Core.ScannedSensors(i).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1402 Then
                        AddResponseByte(clIXRARIX1400Core.NumSensors.IXRARIX1401AT + clIXRARIX1400Core.NumSensors.IXRARIX1402)
                        AddResponseString(clIXRARIX1400Core.ScannedSensors(i).Sensor.BaseTeds.Serial)
                        AddResponseString(clIXRARIX1400Core.ScannedSensors(i).Sensor.BaseTeds.Location & "X")
                        AddResponseString(clIXRARIX1400Core.ScannedSensors(i).Sensor.BaseTeds.Location & "Y")
                    End If
                Next
                EndResponse()
            Case eCmdCode.GetValues
                BeginResponse(CmdCode)
                If clIXRARIX1400Core.NumSensors.IXRARIX1401AT + clIXRARIX1400Core.NumSensors.IXRARIX1402 > 0 Then
                    AddResponseByte(0)
                Else
                    AddResponseByte(4)
                End If
                For i As Int16 = 0 To clIXRARIX1400Core.NumSensors.Total - 1
                    If clIXRARIX1400Core.ScannedSensors(i).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1401AT Or _
                                          clIXRARIX1400Core.ScannedSensors(i).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1402 Then
                        ' Values come from the last Update for that sensor, or zero if none
                        ' arrived. Each sensor adds 8 bytes.
                        SensorIndex = clIXRARIX1400Core.ScannedSensors(i).Sensor.SensorIndex
                        AddResponseSingle(LastTiltMeasures(SensorIndex).TiltAroundX)
                        AddResponseSingle(LastTiltMeasures(SensorIndex).TiltAroundY)
                    End If
                Next
                EndResponse()
            ' Code 5 has no enum name. It replies with status 0, a fixed label and a random Single
            ' from 0 up to 300.
            Case 5
                BeginResponse(CmdCode)
                AddResponseByte(0)
                AddResponseString("Pelvis-Door")
                AddResponseSingle(300 * Rnd())
                EndResponse()
        End Select
    End Sub

    ''' <summary>
    ''' Bytes 1 and 2 stay unset until EndResponse fills them with the final length, so ResponseLen
    ''' starts past the header.
    ''' </summary>
    Public Sub BeginResponse(ByVal cmdcode As Integer)
        ResponseLen = 0
        Response(0) = 255
        Response(3) = cmdcode Mod 256
        Response(4) = cmdcode \ 256
        ResponseLen += 5
    End Sub

    Public Sub AddResponseByte(ByVal b As Byte)
        Response(ResponseLen) = b
        ResponseLen += 1
    End Sub

    ''' <summary>
    ''' Low byte first. Values outside 0 to 65535 throw when the byte is stored.
    ''' </summary>
    Public Sub AddResponseInteger(ByVal i As Integer)
        Response(ResponseLen) = i Mod 256
        Response(ResponseLen + 1) = i \ 256
        ResponseLen += 2
    End Sub

    ''' <summary>
    ''' The explicit-layout overlay copies the Single's four in-memory bytes, lowest offset first,
    ''' without any conversion.
    ''' </summary>
    Public Sub AddResponseSingle(ByVal x As Single)
        CnvSingleToBytes.s = x
        Response(ResponseLen + 0) = CnvSingleToBytes.b0
        Response(ResponseLen + 1) = CnvSingleToBytes.b1
        Response(ResponseLen + 2) = CnvSingleToBytes.b2
        Response(ResponseLen + 3) = CnvSingleToBytes.b3
        ResponseLen += 4
    End Sub

    ''' <summary>
    ''' The two-byte prefix counts characters. ASCII encoding writes one byte per character, with
    ''' non-ASCII characters replaced, so the prefix equals the byte count.
    ''' </summary>
    Public Sub AddResponseString(ByVal s As String)
        Dim enc As System.Text.Encoding = System.Text.Encoding.ASCII
        Dim len As Integer = s.Length
        Response(ResponseLen) = len Mod 256
        Response(ResponseLen + 1) = len \ 256
        enc.GetBytes(s, 0, len, Response, ResponseLen + 2)
        ResponseLen += len + 2
    End Sub

    ''' <summary>
    ''' The length written here includes the 5 header bytes, as the receive side expects. The write
    ''' goes to the current client's stream, so a reply needs an accepted client.
    ''' </summary>
    Public Sub EndResponse()
        Response(1) = ResponseLen Mod 256
        Response(2) = ResponseLen \ 256
        DuPosStream.Write(Response, 0, ResponseLen)
    End Sub
End Class

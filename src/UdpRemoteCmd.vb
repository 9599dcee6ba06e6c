''' <summary>
''' Sends ASCII text commands to a device over UDP and reads its ASCII replies. Open must run first,
''' since every other member uses the client it creates. Replies come through Receive, which reads
''' only a datagram already waiting, or through ReceiveUdpString, which polls up to a timeout.
''' IsQuerySupported reports False.
''' </summary>
Public Class UdpRemoteCmd
    Implements I1400ComPort
    Public Enum eBifStatus As Integer
        success = 0
        pending = 1
        failed = -1
    End Enum

    Private UdpClient As Net.Sockets.UdpClient

    Private RemoteEndPoint As Net.IPEndPoint
    Private BroadcastEndPoint As Net.IPEndPoint

    Private IsUdpPacketAvail As Boolean

    Private SendCmdId As Byte = 0
    Private RecvCmdId As Byte = &HFF

    Private LastAnswerBytes As Byte()
    Event RemoteCmdProgress(ByVal ProgressCounter As Integer, ByVal MaxCount As Integer)

    Public Function GetLocalIpList() As System.Net.IPAddress()
        Return Net.Dns.GetHostEntry(System.Windows.Forms.SystemInformation.ComputerName).AddressList
    End Function

    Public Function Open(ByVal Param1 As String, ByVal Param2 As String, ByRef errs As String) As Boolean Implements I1400ComPort.Open
        Dim IpAddress = Net.IPAddress.Parse(Param1)

        ' The local port is fixed at 13313, so only one open instance per machine can bind it.
        ' Connect lets Send omit the target endpoint.
        UdpClient = New Net.Sockets.UdpClient(13313)
        RemoteEndPoint = New Net.IPEndPoint(IpAddress, 13312)
        UdpClient.Connect(RemoteEndPoint)
        UdpClient.DontFragment = True
        ' If errs is not empty on entry, the function ends without Return and Visual Basic yields
        ' False.
        If errs = "" Then
            Return True
        End If
    End Function

    Public Function Close(ByRef errs As String) As Boolean Implements I1400ComPort.Close
        UdpClient.Close()
        If errs = "" Then
            Return True
        End If
    End Function

    Function ReceiveUdpString(ByVal Timeout As Integer) As String
        Dim tcounter As Integer
        Dim receiveBytes As Byte()

        IsUdpPacketAvail = False
        ' Timeout is turned into a count of 50 ms polls: 1000 ms gives 1000/50+1 = 21 polls, about
        ' 1.05 s.
        tcounter = CInt(Timeout / 50 + 1)
        Do
            Threading.Thread.Sleep(50)
            tcounter -= 1
            ' DoEvents keeps the window responsive during the wait but can run other event
            ' handlers meanwhile.
            System.Windows.Forms.Application.DoEvents()
            IsUdpPacketAvail = UdpClient.Available > 0
        Loop Until IsUdpPacketAvail Or tcounter = 0

        ' Only a datagram that has arrived is read, so a silent device gives "" after the timeout.
        If IsUdpPacketAvail Then
            ' Receive takes the endpoint ByRef and overwrites RemoteEndPoint with the sender's
            ' address.
            receiveBytes = UdpClient.Receive(RemoteEndPoint)
            ReceiveUdpString = System.Text.Encoding.ASCII.GetString(receiveBytes)
        Else
            ReceiveUdpString = ""
        End If
    End Function

    Public Function Receive(ByRef RecChars As String) As Integer Implements I1400ComPort.Receive
        Dim receiveBytes As Byte()
        ' The return value is 0 in both cases. The text comes back through RecChars, which is
        ' empty when nothing is waiting.
        If Available = 0 Then
            RecChars = ""
            Return 0
        End If

        receiveBytes = UdpClient.Receive(RemoteEndPoint)
        RecChars = System.Text.Encoding.ASCII.GetString(receiveBytes)
        Return 0
    End Function

    Public Function Send(ByVal str As String, ByRef errs As String) As Boolean Implements I1400ComPort.Send
        Dim sendBytes As Byte()
        ' Each command ends with a line feed. ASCII encoding turns characters outside its range
        ' into '?'.
        sendBytes = System.Text.Encoding.ASCII.GetBytes(str + vbLf)

        UdpClient.Send(sendBytes, sendBytes.Length)

        If errs = "" Then
            Return True
        End If
    End Function


    Public ReadOnly Property Available As Integer
        Get
            Available = UdpClient.Available
        End Get
    End Property

    Public Sub Query(ByVal BusLine As Integer, ByVal Query As String, ByRef Answer As String, ByVal TimeoutMs As Integer, ByRef errs As String) Implements I1400ComPort.Query
    End Sub
    Public ReadOnly Property IsQuerySupported As Boolean Implements I1400ComPort.IsQuerySupported
        Get
            Return False
        End Get
    End Property
End Class

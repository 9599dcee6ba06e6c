' Stand-in for a bus interface on the network: serves the simulated bus of SimBus.vb on UDP port
' 13312 in the framings of [BUSIF] PORT=UDP, IXRARIX1409 and IXRARIX1407.

Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' BusSim data-file [ip]: answers the frames that reach ip:13312 (default 127.0.0.1).
''' </summary>
Public Module Program

    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: BusSim <data file> [ip]")
            Return 2
        End If
        Dim server As New UdpServer(New SimBus(args(0)), If(args.Length > 1, args(1), "127.0.0.1"))
        Console.WriteLine("Bus stand-in on " & If(args.Length > 1, args(1), "127.0.0.1") & ":13312, sensors from " & args(0))
        server.Run()
        Return 0
    End Function

End Module

''' <summary>
''' The bus on UDP: one datagram a frame, one datagram a reply, sent back to the sender.
''' </summary>
Public Class UdpServer
    Private Bus As SimBus
    Private Client As UdpClient

    Public Sub New(ByVal Bus As SimBus, ByVal Ip As String)
        Me.Bus = Bus
        Client = New UdpClient(New IPEndPoint(IPAddress.Parse(Ip), 13312))
    End Sub

    ''' <summary>
    ''' Serves frames until Close.
    ''' </summary>
    Public Sub Run()
        Dim remote As New IPEndPoint(IPAddress.Any, 0)
        Do
            Dim frame As String
            Try
                frame = Encoding.ASCII.GetString(Client.Receive(remote))
            Catch ex As Exception
                Return
            End Try
            Dim answer As String = Reply(frame)
            If answer IsNot Nothing Then
                Dim b() As Byte = Encoding.ASCII.GetBytes(answer)
                Client.Send(b, b.Length, remote)
            End If
        Loop
    End Sub

    Public Sub Close()
        Client.Close()
    End Sub

    ''' <summary>
    ''' The reply to a frame, or Nothing. Each frame ends with one line feed of its own.
    ''' IXRARIX1407: "#0000BCRS" line(2 hex) timeout(2 hex) query; reply: line, status ("00" answered,
    ''' "01" no answer), echo of the query, answer.
    ''' IXRARIX1409: ":" line(1 hex) "0000" timeout(2 hex) query; reply: the 8-character header, answer
    ''' (none where no sensor answers).
    ''' UDP: timeout(2 hex) query; reply: echo of the query, answer.
    ''' </summary>
    Public Function Reply(ByVal Frame As String) As String
        Dim lf As String = ControlChars.Lf
        If Frame.EndsWith(lf) Then Frame = Frame.Substring(0, Frame.Length - 1)
        If Frame.StartsWith("#0000IDFY") Then Return Bus.Identity & lf
        If Frame.StartsWith("#0000BCRS") AndAlso Frame.Length > 13 Then
            Dim q As String = Frame.Substring(13).Replace("%"c, "#"c)
            Dim ans As String = Bus.Answer(Convert.ToInt32(Frame.Substring(9, 2), 16) + 1, q)
            If ans Is Nothing Then Return Frame.Substring(9, 2) & "01" & lf
            Return Frame.Substring(9, 2) & "00" & q & ans & lf
        End If
        If Frame.StartsWith(":") AndAlso Frame.Length > 8 Then
            Dim ans As String = Bus.Answer(Convert.ToInt32(Frame.Substring(1, 1), 16) + 1, Frame.Substring(8))
            Return Frame.Substring(0, 8) & ans & lf
        End If
        If Frame.Length > 2 Then
            Dim ans As String = Bus.Answer(1, Frame.Substring(2))
            If ans Is Nothing Then Return Nothing
            Return Frame.Substring(2) & ans & lf
        End If
        Return Nothing
    End Function
End Class

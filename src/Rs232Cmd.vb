' Implements I1400ComPort over a serial port with fixed line settings. Send writes raw text and
' Receive returns whatever has arrived, so framing and timing are left to the caller.
Imports System.IO.Ports
Public Class Rs232Cmd
    Implements I1400ComPort

    Dim SerialPort1 As New SerialPort

    Public Function Open(ByVal Param1 As String, ByVal Param2 As String, ByRef errs As String) As Boolean Implements I1400ComPort.Open
        SerialPort1.PortName = Param1
        ' The settings are fixed at 4800 baud, 8 data bits, no parity and two stop bits; Param2 is
        ' ignored.
        SerialPort1.ReadTimeout = 200
        SerialPort1.NewLine = Chr(10)
        SerialPort1.BaudRate = 4800
        SerialPort1.DataBits = 8
        SerialPort1.Parity = System.IO.Ports.Parity.None
        SerialPort1.StopBits = System.IO.Ports.StopBits.Two
        SerialPort1.Open()
        If SerialPort1.IsOpen Then
            errs = ""
            ' This discards bytes already buffered, so stale input is not read as the first
            ' answer.
            SerialPort1.ReadExisting()
            Open = True
        Else
            errs = "[IF01] Open RS232 interface failed."
            Open = False
        End If
    End Function

    Public Function Close(ByRef errs As String) As Boolean Implements I1400ComPort.Close
        SerialPort1.Close()
        errs = ""
        Close = True
    End Function

    Public Function Send(ByVal Cmd As String, ByRef errs As String) As Boolean Implements I1400ComPort.Send
        errs = ""
        SerialPort1.Write(Cmd)
        Send = True
    End Function

    Public Function Receive(ByRef RecChars As String) As Integer Implements I1400ComPort.Receive

        RecChars = ""
        ' ReadExisting does not wait: it returns an empty string when nothing has arrived, and the
        ' status is always 0.
        RecChars = SerialPort1.ReadExisting()
        Receive = 0

    End Function

    Public Sub Query(ByVal BusLine As Integer, ByVal Query As String, ByRef Answer As String, ByVal TimeoutMs As Integer, ByRef errs As String) Implements I1400ComPort.Query
    End Sub
    Public ReadOnly Property IsQuerySupported As Boolean Implements I1400ComPort.IsQuerySupported
        Get
            Return False
        End Get
    End Property

End Class

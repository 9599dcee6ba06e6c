''' <summary>
''' Adapts a HID device to the I1400ComPort contract used by clIXRARIX1400Bif. Open parses hex VID
''' and PID strings, then creates and opens the IxrarixHid wrapper. Send splits text into
''' length-prefixed output reports, and Receive turns one input report back into text. Every member
''' uses the Hid field, so Open must succeed before Send, Receive or Close. When the compile
''' constant Target_Is_AtWork is 1, the bodies of Open, Close, Send and Receive compile empty, and
''' those functions return False or 0.
''' </summary>
Public Class HidCmd
    Implements I1400ComPort

    Private WithEvents Hid As IxrarixHid
    Private IsOpen As Boolean = False
    Private Const OutReportBufLen As Integer = 60
    Private Const InReportBufLen As Integer = 60

    Public Function Open(ByVal Param1 As String, ByVal Param2 As String, ByRef errs As String) As Boolean Implements I1400ComPort.Open

#If Not Target_Is_AtWork = 1 Then

        Dim Vid As UInt16
        Dim Pid As UInt16
        Dim IsSuccess As Boolean = False

        Try
            ' AllowHexSpecifier reads the text as hex without a prefix, so "1A" becomes 26. A
            ' malformed or overflowing value lands in the catch.
            Vid = UInt16.Parse(Param1, Globalization.NumberStyles.AllowHexSpecifier)
            Pid = UInt16.Parse(Param2, Globalization.NumberStyles.AllowHexSpecifier)
        Catch ex As Exception
            errs = "VPINV Parameter VID/PID invalid"
            ' Leaving here returns False without creating Hid or changing IsOpen.
            Exit Function
        End Try

        Hid = New IxrarixHid(Vid, Pid)
        Hid.StartNotifications(errs)
        Hid.OpenDevice(errs)

        ' errs is checked once after both calls, so a failure text from either call leads to the
        ' same cleanup.
        If errs <> "" Then
            ' Nothing stays registered for a device that did not open.
            Hid.StopNotifications()
            IsOpen = False
        Else
            IsOpen = True
            IsSuccess = True
        End If

        Open = IsSuccess

#End If

    End Function

    Public Function Close(ByRef errs As String) As Boolean Implements I1400ComPort.Close

#If Not Target_Is_AtWork = 1 Then

        Dim IsSuccess As Boolean = False

        Hid.CloseDevice(errs)
        ' A close failure throws before notifications are stopped, so the caller sees an exception
        ' rather than a False result.
        If errs <> "" Then Throw New Exception(errs)
        Hid.StopNotifications()

        If errs = "" Then
            Hid = Nothing
            IsOpen = False
            IsSuccess = True
        End If

        Close = IsSuccess

#End If

    End Function

    Public Function Send(ByVal Cmd As String, ByRef errs As String) As Boolean Implements I1400ComPort.Send

#If Not Target_Is_AtWork = 1 Then

        Dim OutReportBuf(OutReportBufLen) As Byte
        Dim IsSuccess As Boolean = False
        Dim OutDataBuf As Byte()

        errs = ""

        ' An empty command sends nothing and returns False with errs empty.
        If Cmd = "" Then
            Exit Function
        End If

        Do
            Dim senddat As String

            ' Each report carries at most 58 characters: the 60-byte length minus the report id
            ' and the length byte. A 130-character command goes out as chunks of 58, 58 and 14.
            If Cmd.Length > OutReportBufLen - 2 Then
                senddat = Cmd.Substring(0, OutReportBufLen - 2)
                Cmd = Cmd.Substring(OutReportBufLen - 2)
            Else
                senddat = Cmd
                Cmd = ""
            End If

            OutReportBuf(0) = 2 'report-id
            ' ASCII yields one byte per character, which is why the string length serves as the
            ' byte count below.
            OutDataBuf = System.Text.Encoding.ASCII.GetBytes(senddat)

            'copy message to report buffer
            Array.Copy(OutDataBuf, 0, OutReportBuf, 2, senddat.Length)
            'set length-byte
            OutReportBuf(1) = CByte(senddat.Length)

            Hid.SendReport(OutReportBuf, errs)

            ' A failed report stops the loop and returns False; chunks already sent are not taken
            ' back.
            If (errs <> "") Then
                Exit Function
            End If

        Loop Until Cmd.Length = 0

        If errs = "" Then
            IsSuccess = True
        End If

        Send = IsSuccess

#End If

    End Function

    Public Function Receive(ByRef RecChars As String) As Integer Implements I1400ComPort.Receive

#If Not Target_Is_AtWork = 1 Then

        Dim InReportBuf(InReportBufLen) As Byte

        ' The reply text starts at offset 2, with byte 1 as its length, mirroring the layout that
        ' Send writes.
        Select Case Hid.ReadReport(InReportBuf, 50)

            Case IxrarixHid.ReadReportStatus.Completed
                RecChars = System.Text.Encoding.ASCII.GetString(InReportBuf, 2, InReportBuf(1))
                Receive = 0

            Case IxrarixHid.ReadReportStatus.Failed
                Receive = -1

            ' A timeout returns 0 and leaves RecChars as passed in; callers in clIXRARIX1400Bif
            ' pass an empty string, so they see no data yet.
            Case IxrarixHid.ReadReportStatus.Timeout
                Receive = 0

            Case Else
                Receive = -1 ' canceled

        End Select


#End If

    End Function

    Public Sub Query(ByVal BusLine As Integer, ByVal Query As String, ByRef Answer As String, ByVal TimeoutMs As Integer, ByRef errs As String) Implements I1400ComPort.Query
    End Sub
    ''' <summary>
    ''' False makes clIXRARIX1400Bif drive queries itself through Send and Receive.
    ''' </summary>
    Public ReadOnly Property IsQuerySupported As Boolean Implements I1400ComPort.IsQuerySupported
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' It only informs the user; Hid and IsOpen are left as they are.
    ''' </summary>
    Private Sub Hid_DeviceRemoved() Handles Hid.DeviceRemoved
        MsgBox("Surprise removal - Interface was removed!", vbCritical)
    End Sub

End Class

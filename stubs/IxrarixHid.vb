' Stand-in for the HID library of the bus interface maker, which is not to be had: only the members
' that HidCmd calls. The USB HID work itself is handed on to the HidSharp package.

''' <summary>
''' One HID device, found by vendor and product id: output reports out, input reports in, and
''' DeviceRemoved when it leaves the system's device list.
''' </summary>
Public Class IxrarixHid
    Public Enum ReadReportStatus
        Completed
        Failed
        Timeout
        Cancelled
    End Enum

    Public Event DeviceRemoved()

    Private VendorId, ProductId As Integer
    Private Device As HidSharp.HidDevice
    Private Stream As HidSharp.HidStream

    Public Sub New(ByVal VendorId As UInt16, ByVal ProductId As UInt16)
        Me.VendorId = VendorId
        Me.ProductId = ProductId
    End Sub

    Public Sub StartNotifications(ByRef errs As String)
        Try
            AddHandler HidSharp.DeviceList.Local.Changed, AddressOf DeviceListChanged
        Catch ex As Exception
            errs = "[HID00] " & ex.Message
        End Try
    End Sub

    Public Sub StopNotifications()
        RemoveHandler HidSharp.DeviceList.Local.Changed, AddressOf DeviceListChanged
    End Sub

    Public Sub OpenDevice(ByRef errs As String)
        Try
            Device = HidSharp.DeviceList.Local.GetHidDeviceOrNull(VendorId, ProductId)
            If Device Is Nothing Then
                errs = "[HID01] No HID interface VID " & VendorId.ToString("X4") & " PID " & ProductId.ToString("X4") & " found."
            ElseIf Not Device.TryOpen(Stream) Then
                errs = "[HID02] HID interface could not be opened."
            End If
        Catch ex As Exception
            errs = "[HID03] " & ex.Message
        End Try
    End Sub

    Public Sub CloseDevice(ByRef errs As String)
        errs = ""
        If Stream IsNot Nothing Then Stream.Close()
        Stream = Nothing
    End Sub

    ''' <summary>
    ''' Buf(0) is the report id, the rest the report's bytes.
    ''' </summary>
    Public Sub SendReport(ByVal Buf() As Byte, ByRef errs As String)
        Try
            Stream.Write(Buf, 0, Math.Min(Buf.Length, Device.GetMaxOutputReportLength()))
        Catch ex As Exception
            errs = "[HID04] " & ex.Message
        End Try
    End Sub

    Public Function ReadReport(ByVal Buf() As Byte, ByVal TimeoutMs As Integer) As ReadReportStatus
        Try
            Stream.ReadTimeout = TimeoutMs
            If Stream.Read(Buf, 0, Math.Min(Buf.Length, Device.GetMaxInputReportLength())) > 0 Then Return ReadReportStatus.Completed
            Return ReadReportStatus.Cancelled
        Catch ex As System.TimeoutException
            Return ReadReportStatus.Timeout
        Catch ex As Exception
            Return ReadReportStatus.Failed
        End Try
    End Function

    Private Sub DeviceListChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Stream IsNot Nothing AndAlso HidSharp.DeviceList.Local.GetHidDeviceOrNull(VendorId, ProductId) Is Nothing Then RaiseEvent DeviceRemoved()
    End Sub
End Class

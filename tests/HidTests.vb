Imports TiltView

Public Class HidTests

    <Fact>
    Public Sub OpeningHidWithoutTheInterfaceGivesTheDeviceError()
        Dim bif As New clIXRARIX1400Bif
        Dim ex = Assert.Throws(Of CommPortException)(Sub() bif.Open("HID", "", ""))
        Assert.StartsWith("[HID", ex.Message)
        ' The failed open leaves the interface closed, so a later open tries the device again.
        Assert.StartsWith("[HID", Assert.Throws(Of CommPortException)(Sub() bif.Open("HID", "", "")).Message)
    End Sub

End Class

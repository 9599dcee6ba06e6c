Public Class fTiltSetup
    Private Sensor As clIXRARIXTiltSensor

    Public Overloads Function ShowDialog(ByVal owner As IWin32Window, ByVal Sensor As clIXRARIXTiltSensor) As DialogResult
        Me.Sensor = Sensor
        Return MyBase.ShowDialog(owner)
    End Function
End Class

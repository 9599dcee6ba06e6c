Public Class fLog1404Setup
    Private Sensor As clIXRARIX1404

    Public Overloads Function ShowDialog(ByVal owner As IWin32Window, ByVal Sensor As clIXRARIX1404) As DialogResult
        Me.Sensor = Sensor
        Return MyBase.ShowDialog(owner)
    End Function
End Class

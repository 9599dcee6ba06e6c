Public Class fLogSetup
    Private Sensor As clIXRARIX1401H

    Public Overloads Function ShowDialog(ByVal owner As IWin32Window, ByVal Sensor As clIXRARIX1401H) As DialogResult
        Me.Sensor = Sensor
        Return MyBase.ShowDialog(owner)
    End Function
End Class

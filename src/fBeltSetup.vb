Public Class fBeltSetup
    Private Sensor As clIXRARIX1403

    Public Overloads Function ShowDialog(ByVal owner As IWin32Window, ByVal Sensor As clIXRARIX1403) As DialogResult
        Me.Sensor = Sensor
        Return MyBase.ShowDialog(owner)
    End Function
End Class

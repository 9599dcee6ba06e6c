''' <summary>
''' TEDS of a temperature/humidity logger 1401H: location, user string, log interval, aux sensor,
''' with the buffer length and the uptime reset after a battery change.
''' </summary>
Public Class fLogSetup

    ''' <summary>
    ''' Valid only for a clIXRARIX1401H; any other sensor makes the DirectCast throw.
    ''' </summary>
    Private ReadOnly Property Logger As clIXRARIX1401H
        Get
            Return DirectCast(Sensor, clIXRARIX1401H)
        End Get
    End Property

    Protected Overrides Sub ShowTeds()
        MyBase.ShowTeds()
        ' The names are added once, in enum declaration order. SelectedIndex is then set to the
        ' stored number, so a name matches its value only while the enum values run 0, 1, 2… in
        ' that order.
        If ComboBox1.Items.Count = 0 Then
            ComboBox1.Items.AddRange([Enum].GetNames(GetType(clIXRARIX1401H.eLogIntervalUnits)))
            ComboBox2.Items.AddRange([Enum].GetNames(GetType(clIXRARIX1401H.eAuxTypes)))
        End If
        TextBox5.Text = Logger.Teds1401H.LogIntervalValue.ToString()
        ComboBox1.SelectedIndex = Logger.Teds1401H.LogIntervalUnit
        ComboBox2.SelectedIndex = Logger.Teds1401H.AuxSensorType
        TextBox6.Text = Logger.Teds1401H.CalAuxOfs.ToString()
    End Sub

    Protected Overrides Sub TakeTeds()
        MyBase.TakeTeds()
        Logger.Teds1401H.LogIntervalValue = Integer.Parse(TextBox5.Text)
        Logger.Teds1401H.LogIntervalUnit = ComboBox1.SelectedIndex
        Logger.Teds1401H.AuxSensorType = ComboBox2.SelectedIndex
        ' Short.Parse throws on text outside -32768..32767 or on non-numeric text; the base OK
        ' handler catches this and the dialog stays open.
        Logger.Teds1401H.CalAuxOfs = Short.Parse(TextBox6.Text)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ResetUptime(sender, e)
    End Sub

    Private Sub ShowBuflen(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox5.TextChanged, ComboBox1.SelectedIndexChanged, ComboBox2.SelectedIndexChanged
        ' Guards against the handlers firing before ShowDialog of the base has assigned Sensor.
        If Sensor Is Nothing Then Return
        ' F1 shows one decimal, so a buffer of 12.34 hours appears as 12.3.
        TextBox7.Text = Logger.LogBuflenHours(ComboBox2.SelectedIndex, ComboBox1.SelectedIndex, CInt(Val(TextBox5.Text))).ToString("F1")
    End Sub
End Class

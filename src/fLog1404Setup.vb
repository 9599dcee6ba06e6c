''' <summary>
''' TEDS of a temperature/humidity logger 1404: location and aux locations, user string, log
''' interval and logged channels, with firmware, generation, buffer length and the uptime reset.
''' </summary>
Public Class fLog1404Setup

    ''' <summary>
    ''' Entries are listed in this order. Each value is used as a bit: it is tested with And against
    ''' ChannelsAvail and LogSensors and combined with Or in CheckedChannels.
    ''' </summary>
    Private Shared ReadOnly Channels() As clIXRARIXLogger.eLogSensor = {clIXRARIXLogger.eLogSensor.Tempr, clIXRARIXLogger.eLogSensor.Humi,
        clIXRARIXLogger.eLogSensor.Aux1, clIXRARIXLogger.eLogSensor.Aux2, clIXRARIXLogger.eLogSensor.Aux3, clIXRARIXLogger.eLogSensor.Aux4}

    Private ReadOnly Property Logger As clIXRARIX1404
        Get
            Return DirectCast(Sensor, clIXRARIX1404)
        End Get
    End Property

    Protected Overrides Sub ShowTeds()
        MyBase.ShowTeds()
        TextBox5.Text = Logger.Teds1404.LocationAux1
        TextBox6.Text = Logger.Teds1404.LocationAux2
        TextBox7.Text = Logger.Teds1404.LocationAux3
        TextBox8.Text = Logger.Teds1404.LocationAux4
        ' ShowTeds runs again after a restore from file, so the units are added only on the first
        ' call to avoid duplicates.
        If ComboBox1.Items.Count = 0 Then ComboBox1.Items.AddRange(New Object() {"seconds", "minutes"})
        TextBox10.Text = Logger.LoggerTeds.LogIntervalValue.ToString()
        ' The stored unit is used as the index: 0 shows seconds and 1 shows minutes. Any other
        ' value makes SelectedIndex throw ArgumentOutOfRangeException.
        ComboBox1.SelectedIndex = Logger.LoggerTeds.LogIntervalUnit
        ' The list is rebuilt on every ShowTeds. Only channels the logger reports in ChannelsAvail
        ' get an entry, and an entry is checked where LogSensors has its bit; if only Tempr and
        ' Humi are available, there are two entries.
        CheckedListBox1.Items.Clear()
        For Each c As clIXRARIXLogger.eLogSensor In Channels
            If (Logger.LoggerTeds.ChannelsAvail And c) <> 0 Then CheckedListBox1.Items.Add(c, (Logger.LoggerTeds.LogSensors And c) <> 0)
        Next
        TextBox11.Text = Logger.Firmware & " / " & Logger.Generation.ToString()
        ' The handlers fire only on a change, so they are called once here to show the buffer
        ' length for the values just loaded.
        ShowBuflen(Nothing, Nothing)
    End Sub

    Private Function CheckedChannels() As clIXRARIXLogger.eLogSensor
        ' Starting at 0 means an empty selection gives an empty mask, so no channel is logged.
        Dim m As clIXRARIXLogger.eLogSensor = 0
        For Each c As clIXRARIXLogger.eLogSensor In CheckedListBox1.CheckedItems
            m = m Or c
        Next
        Return m
    End Function

    Protected Overrides Sub TakeTeds()
        MyBase.TakeTeds()
        Logger.Teds1404.LocationAux1 = TextBox5.Text
        Logger.Teds1404.LocationAux2 = TextBox6.Text
        Logger.Teds1404.LocationAux3 = TextBox7.Text
        Logger.Teds1404.LocationAux4 = TextBox8.Text
        ' A bad interval text throws here and is caught by the base OK handler, so nothing is
        ' written to the sensor.
        Logger.LoggerTeds.LogIntervalValue = Integer.Parse(TextBox10.Text)
        Logger.LoggerTeds.LogIntervalUnit = ComboBox1.SelectedIndex
        Logger.LoggerTeds.LogSensors = CheckedChannels()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ResetUptime(sender, e)
    End Sub

    Private Sub ShowBuflen(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox10.TextChanged, ComboBox1.SelectedIndexChanged, CheckedListBox1.SelectedIndexChanged
        ' The handlers can fire before ShowDialog of fTedsSetup has set Sensor; Logger would then
        ' be Nothing.
        If Sensor Is Nothing Then Return
        ' Val yields 0 for empty or partly typed text, so typing never throws here. Integer.Parse
        ' in TakeTeds is the step that rejects such text.
        TextBox12.Text = Logger.LogBuflenHours(CheckedChannels(), ComboBox1.SelectedIndex, CInt(Val(TextBox10.Text))).ToString()
    End Sub

    ' The 1404 names its backups by serial and time: the newest one is restored.
    Protected Overrides Sub ReadTedsFromFile(ByVal Folder As String)
        ' Backups are sorted by last write time, and Last takes the newest. When no file matches,
        ' Last throws InvalidOperationException, which Button2_Click of the base shows as a
        ' restore failure.
        Logger.ReadTedsFromFile(IO.Directory.GetFiles(Folder, "IXRARIX1404-" & Logger.BaseTeds.Serial & "-*.tbk").OrderBy(Function(f) IO.File.GetLastWriteTime(f)).Last())
    End Sub
End Class

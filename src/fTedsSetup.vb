''' <summary>
''' Base of the sensor setup dialogs: reads the TEDS when they are not valid, shows them, writes
''' the changed ones on OK, and backs them up to a file or restores them from one. It holds the
''' fields all sensors have; each dialog adds its sensor's own fields beside them.
''' </summary>
Public Class fTedsSetup

    Protected Sensor As clIXRARIX1400Sensor

    Public Overloads Function ShowDialog(ByVal owner As IWin32Window, ByVal Sensor As clIXRARIX1400Sensor) As DialogResult
        Me.Sensor = Sensor
        Try
            If Not Sensor.IsTedsValid Then Sensor.ReadTedsFromSensor()
        Catch ex As Exception
            MsgBox("The TEDS could not be read:" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Sensor Setup")
            Return DialogResult.Abort
        End Try
        If TextBox9.Text = "" Then TextBox9.Text = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRARIX", "TiltView")
        ShowTeds()
        Return MyBase.ShowDialog(owner)
    End Function

    ''' <summary>
    ''' Fills the fields from the sensor's TEDS.
    ''' </summary>
    Protected Overridable Sub ShowTeds()
        TextBox1.Text = Sensor.BaseTeds.Serial
        TextBox2.Text = Sensor.BaseTeds.CalDate.ToString("yyyy-MM-dd")
        TextBox3.Text = Sensor.BaseTeds.Location
        TextBox4.Text = Sensor.BaseTeds.UserStr
    End Sub

    ''' <summary>
    ''' Puts the fields into the sensor's TEDS.
    ''' </summary>
    Protected Overridable Sub TakeTeds()
        Sensor.BaseTeds.Location = TextBox3.Text
        Sensor.BaseTeds.UserStr = TextBox4.Text
    End Sub

    ''' <summary>
    ''' OK: writes the fields to the sensor. The dialog stays open when that fails.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            TakeTeds()
            Sensor.WriteTedsToSensor()
            DialogResult = DialogResult.OK
        Catch ex As Exception
            MsgBox("The TEDS could not be written:" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Sensor Setup")
        End Try
    End Sub

    ''' <summary>
    ''' Cancel writes nothing; TEDS restored from a file stay unwritten, so they are read again.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Sensor.IsTedsValid = False
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            IO.Directory.CreateDirectory(TextBox9.Text)
            Sensor.WriteTedsToFile(TextBox9.Text)
        Catch ex As Exception
            MsgBox("The TEDS could not be saved:" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Sensor Setup")
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            ReadTedsFromFile(TextBox9.Text)
            ShowTeds()
        Catch ex As Exception
            MsgBox("The TEDS could not be restored:" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Sensor Setup")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the backup of this sensor in a folder.
    ''' </summary>
    Protected Overridable Sub ReadTedsFromFile(ByVal Folder As String)
        Sensor.ReadTedsFromFile(Folder, Sensor.BaseTeds.Serial)
    End Sub

    ''' <summary>
    ''' The uptime reset of the logger dialogs (their Button3), after a battery change.
    ''' </summary>
    Protected Sub ResetUptime(ByVal sender As Object, ByVal e As EventArgs)
        Dim Logger As Object = Sensor
        Try
            Logger.ResetLoggerUpTime()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Sensor Setup")
        End Try
    End Sub
End Class

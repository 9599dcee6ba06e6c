''' <summary>
''' Base of the sensor setup dialogs: reads the TEDS when they are not valid, shows them, writes
''' the changed ones on OK, and backs them up to a file or restores them from one. The dialogs
''' hold the common fields under the same names: TextBox1 serial, TextBox2 calibration date,
''' TextBox3 location, TextBox4 user string, TextBox9 backup folder, Button1 backup, Button2
''' restore, OK_Button and Cancel_Button (and Button3 in the logger dialogs, the uptime reset).
''' </summary>
Public Class fTedsSetup
    Inherits System.Windows.Forms.Form

    Protected Sensor As clIXRARIX1400Sensor
    Private IsJoined As Boolean = False

    Public Overloads Function ShowDialog(ByVal owner As IWin32Window, ByVal Sensor As clIXRARIX1400Sensor) As DialogResult
        Me.Sensor = Sensor
        Try
            If Not Sensor.IsTedsValid Then Sensor.ReadTedsFromSensor()
        Catch ex As Exception
            MsgBox("The TEDS could not be read:" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Sensor Setup")
            Return DialogResult.Abort
        End Try
        If Not IsJoined Then
            AddHandler Controls("OK_Button").Click, AddressOf WriteTeds
            ' Cancel writes nothing; TEDS restored from a file stay unwritten, so they are read again.
            AddHandler Controls("Cancel_Button").Click, Sub() Sensor.IsTedsValid = False
            AddHandler Controls("Button1").Click, AddressOf BackupTeds
            AddHandler Controls("Button2").Click, AddressOf RestoreTeds
            If Controls.ContainsKey("Button3") Then AddHandler Controls("Button3").Click, AddressOf ResetUptime
            IsJoined = True
        End If
        If Controls("TextBox9").Text = "" Then Controls("TextBox9").Text = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRARIX", "TiltView")
        ShowTeds()
        Return MyBase.ShowDialog(owner)
    End Function

    ''' <summary>
    ''' Fills the fields from the sensor's TEDS.
    ''' </summary>
    Protected Overridable Sub ShowTeds()
        Controls("TextBox1").Text = Sensor.BaseTeds.Serial
        Controls("TextBox2").Text = Sensor.BaseTeds.CalDate.ToString("yyyy-MM-dd")
        Controls("TextBox3").Text = Sensor.BaseTeds.Location
        Controls("TextBox4").Text = Sensor.BaseTeds.UserStr
    End Sub

    ''' <summary>
    ''' Puts the fields into the sensor's TEDS.
    ''' </summary>
    Protected Overridable Sub TakeTeds()
        Sensor.BaseTeds.Location = Controls("TextBox3").Text
        Sensor.BaseTeds.UserStr = Controls("TextBox4").Text
    End Sub

    ''' <summary>
    ''' OK: writes the fields to the sensor. The dialog stays open when that fails.
    ''' </summary>
    Private Sub WriteTeds(ByVal sender As Object, ByVal e As EventArgs)
        Try
            TakeTeds()
            Sensor.WriteTedsToSensor()
            DialogResult = DialogResult.OK
        Catch ex As Exception
            MsgBox("The TEDS could not be written:" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Sensor Setup")
        End Try
    End Sub

    Private Sub BackupTeds(ByVal sender As Object, ByVal e As EventArgs)
        Try
            IO.Directory.CreateDirectory(Controls("TextBox9").Text)
            Sensor.WriteTedsToFile(Controls("TextBox9").Text)
        Catch ex As Exception
            MsgBox("The TEDS could not be saved:" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Sensor Setup")
        End Try
    End Sub

    Private Sub RestoreTeds(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ReadTedsFromFile(Controls("TextBox9").Text)
            ShowTeds()
        Catch ex As Exception
            MsgBox("The TEDS could not be restored:" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Sensor Setup")
        End Try
    End Sub

    ''' <summary>
    ''' Button3 of the logger dialogs: resets the logger's uptime after a battery change.
    ''' </summary>
    Private Sub ResetUptime(ByVal sender As Object, ByVal e As EventArgs)
        Dim Logger As Object = Sensor
        Try
            Logger.ResetLoggerUpTime()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Sensor Setup")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the backup of this sensor in a folder.
    ''' </summary>
    Protected Overridable Sub ReadTedsFromFile(ByVal Folder As String)
        Sensor.ReadTedsFromFile(Folder, Sensor.BaseTeds.Serial)
    End Sub
End Class

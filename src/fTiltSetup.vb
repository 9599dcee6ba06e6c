''' <summary>
''' TEDS of a tilt sensor (1401AT, 1402): location, user string, center, level tolerance and mount.
''' </summary>
Public Class fTiltSetup

    ''' <summary>
    ''' Shared by the 1401AT and 1402 dialogs; center and level tolerance come from the common
    ''' TiltTeds.
    ''' </summary>
    Private ReadOnly Property Tilt As clIXRARIXTiltSensor
        Get
            Return DirectCast(Sensor, clIXRARIXTiltSensor)
        End Get
    End Property

    Protected Overrides Sub ShowTeds()
        MyBase.ShowTeds()
        ' F1 rounds to one decimal. OK writes the shown text back even when it is unchanged, so a
        ' center of 1.04 is stored as 1.0.
        TextBox5.Text = Tilt.TiltTeds.CenterX.ToString("F1")
        TextBox6.Text = Tilt.TiltTeds.CenterY.ToString("F1")
        TextBox7.Text = Tilt.TiltTeds.LevelTol.ToString("F1")
        ' Any sensor that is not a 1401AT is treated as a 1402; another tilt type makes the
        ' DirectCast throw.
        If TypeOf Sensor Is clIXRARIX1401AT Then
            TextBox8.Text = DirectCast(Sensor, clIXRARIX1401AT).Teds1401AT.MountStr
        Else
            TextBox8.Text = DirectCast(Sensor, clIXRARIX1402).Teds1402.MountStr
        End If
    End Sub

    Protected Overrides Sub TakeTeds()
        MyBase.TakeTeds()
        ' Single.Parse and ToString("F1") both follow the current culture, so the decimal
        ' separator is the one set in the PC's regional settings.
        Tilt.TiltTeds.CenterX = Single.Parse(TextBox5.Text)
        Tilt.TiltTeds.CenterY = Single.Parse(TextBox6.Text)
        Tilt.TiltTeds.LevelTol = Single.Parse(TextBox7.Text)
        If TypeOf Sensor Is clIXRARIX1401AT Then
            DirectCast(Sensor, clIXRARIX1401AT).Teds1401AT.MountStr = TextBox8.Text
        Else
            DirectCast(Sensor, clIXRARIX1402).Teds1402.MountStr = TextBox8.Text
        End If
    End Sub
End Class

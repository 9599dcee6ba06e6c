''' <summary>
''' TEDS of a belt tension sensor (1403): location, user string, averages and scales.
''' </summary>
Public Class fBeltSetup

    ''' <summary>
    ''' The dialog works only for a clIXRARIX1403; any other sensor makes this DirectCast throw
    ''' InvalidCastException.
    ''' </summary>
    Private ReadOnly Property Belt As clIXRARIX1403
        Get
            Return DirectCast(Sensor, clIXRARIX1403)
        End Get
    End Property

    Protected Overrides Sub ShowTeds()
        MyBase.ShowTeds()
        TextBox5.Text = Belt.Teds1403.NumAvg.ToString()
        TextBox6.Text = Belt.Teds1403.ScaleVolt.ToString()
        TextBox7.Text = Belt.Teds1403.ScaleNewton.ToString()
    End Sub

    Protected Overrides Sub TakeTeds()
        MyBase.TakeTeds()
        ' Integer.Parse throws on empty or non-numeric text; OK_Button_Click of fTedsSetup catches
        ' that, shows the message and keeps the dialog open.
        Belt.Teds1403.NumAvg = Integer.Parse(TextBox5.Text)
        Belt.Teds1403.ScaleVolt = Integer.Parse(TextBox6.Text)
        Belt.Teds1403.ScaleNewton = Integer.Parse(TextBox7.Text)
    End Sub
End Class

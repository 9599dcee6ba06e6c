''' <summary>
''' The settings of TiltView.ini that the program reads, shown from Settings and put back on OK; a
''' changed bus interface and scan limit are applied at once.
''' </summary>
Public Class fTVoptions
    ''' <summary>
    ''' These fields must be set before the form is shown. VisibleChanged skips loading when
    ''' Settings is Nothing, but OK_Button_Click uses Settings, Core and Bif without a check.
    ''' </summary>
    Public Settings As clSettings
    Public Core As clIXRARIX1400Core
    Public Bif As clIXRARIX1400Bif

    ' section, key, default (as the program reads them), control
    Private Function Items() As Object()()
        ' Each row holds section, key, default and control. Both loading and OK walk this same
        ' list, so a row added here is read and saved with no other change. The control's type
        ' decides how the value is converted.
        Return New Object()() {
            New Object() {"TILTVIEW", "TESTTEMPLATE", "???", TextBox1},
            New Object() {"TILTVIEW", "ROOTDIR", Application.StartupPath, TextBox2},
            New Object() {"TILTVIEW", "DEBUGWINDOW", "OFF", CheckBox1},
            New Object() {"BUSIF", "PORT", "HID", TextBox3},
            New Object() {"BUSIF", "BUSSCANMAX", "9", NumericUpDown1},
            New Object() {"TILT", "CSVRECORDER", "OFF", CheckBox2},
            New Object() {"TILT", "CALWARNINTERVAL", "1", ComboBox1},
            New Object() {"TEMP/HUMI", "QUICKLOOK", "ON", CheckBox3},
            New Object() {"TEMP/HUMI", "DEFAULTREADTIME", "4 h", TextBox4},
            New Object() {"TEMP/HUMI", "CALWARNINTERVAL", "1", ComboBox2},
            New Object() {"BELTTENSION", "CALWARNINTERVAL", "1", ComboBox3},
            New Object() {"BUBBLE", "BIGLOCATION", "ON", CheckBox4},
            New Object() {"BUBBLE", "USERSTRING", "ON", CheckBox5},
            New Object() {"BUBBLE", "BIGDIGITS", "ON", CheckBox6},
            New Object() {"BUBBLE", "STATUSBAR", "ON", CheckBox7},
            New Object() {"BUBBLE", "ROUNDSTYLE", "0.1", ComboBox4},
            New Object() {"DUPOS", "SERVER", "OFF", CheckBox8}}
    End Function

    ' The DuPos server is switched on by "On" (the program reads it in any case), the other
    ' switches by "ON".
    Private Function OnText(ByVal Key As String) As String
        Return If(Key = "SERVER", "On", "ON")
    End Function

    Private Sub fTVoptions_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' VisibleChanged also fires when the form hides. Values are reloaded from Settings only
        ' when it becomes visible, so unsaved edits are dropped each time the form is reopened.
        If Not Visible OrElse Settings Is Nothing Then Return
        For Each c As ComboBox In {ComboBox1, ComboBox2, ComboBox3}
            If c.Items.Count = 0 Then c.Items.AddRange(New Object() {"0", "1", "2"})
        Next
        If ComboBox4.Items.Count = 0 Then ComboBox4.Items.AddRange(New Object() {"0.1", "0.05"})
        For Each it As Object() In Items()
            Dim v As String = Settings.GetItem(CStr(it(0)), CStr(it(1)), CStr(it(2)))
            If TypeOf it(3) Is CheckBox Then
                ' SERVER is compared ignoring case, so "On" and "ON" both check the box. Every
                ' other switch needs exactly "ON"; "on" shows as unchecked.
                DirectCast(it(3), CheckBox).Checked = If(CStr(it(1)) = "SERVER", v.ToUpper() = "ON", v = "ON")
            ElseIf TypeOf it(3) Is NumericUpDown Then
                ' The value is clamped to 1..9. Val gives 0 for empty or non-numeric text, which
                ' becomes 1, and "12" becomes 9.
                DirectCast(it(3), NumericUpDown).Value = Math.Max(1, Math.Min(9, CInt(Val(v))))
            Else
                DirectCast(it(3), Control).Text = v
            End If
        Next
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Read before the loop writes the new PORT; otherwise the comparison below would always
        ' see the value just typed.
        Dim OldPort As String = Settings.GetItem("BUSIF", "PORT", "HID")
        For Each it As Object() In Items()
            Dim v As String
            If TypeOf it(3) Is CheckBox Then
                ' An unchecked box always writes "OFF"; a checked one writes the form that OnText
                ' gives for its key.
                v = If(DirectCast(it(3), CheckBox).Checked, OnText(CStr(it(1))), "OFF")
            Else
                ' ComboBoxes, TextBoxes and the NumericUpDown are all saved through their
                ' displayed Text.
                v = DirectCast(it(3), Control).Text
            End If
            Settings.PutItem(CStr(it(0)), CStr(it(1)), v)
        Next
        Settings.Save()
        ' The scan limit is applied on every OK, whether or not it changed.
        Core.BusScanUpperLimit = CInt(NumericUpDown1.Value)
        If TextBox3.Text <> OldPort Then
            ' The port text splits at spaces: the first word is passed first, followed by up to
            ' two parameters. For example, "DLL BusSim.exe data.ini" gives Open("DLL",
            ' "BusSim.exe", "data.ini"), and "HID" gives Open("HID", "", ""). Words after the
            ' third are dropped.
            Dim p() As String = TextBox3.Text.Split(" "c)
            ' The settings are saved before this point, so a failed Close or Open only shows a
            ' message, and the new port remains in the INI file.
            Try
                Bif.Close()
                Bif.Open(p(0), If(p.Length > 1, p(1), ""), If(p.Length > 2, p(2), ""))
            Catch ex As Exception
                MsgBox("The bus interface " & TextBox3.Text & " could not be opened:" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Bus interface")
            End Try
        End If
    End Sub

    ' Scans the bus with the owner's scan, as its toolbar does.
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The form must be shown with an fTVmain as owner. Any other owner makes the cast throw,
        ' and with no owner the call fails on Nothing.
        DirectCast(Owner, fTVmain).TvScanSensors()
    End Sub
End Class

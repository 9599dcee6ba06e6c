Imports TiltView

''' <summary>
''' Makes the options dialog show a site licence, checks the values it shows first, then checks that
''' OK writes the new values to the INI file and that the next scan uses the new port at once.
''' </summary>
Public Class OptionsTests

    <Fact>
    Public Sub OptionsAreSavedAndANewPortIsOpenedAtOnce()
        Using bus As New SimBusRun("UDP")
            bus.SetField("IsSiteLicense", True)
            Dim o As fTVoptions = bus.Main.OptionsDialog
            Dim shown As String = ""
            ' The toolbar click shows the dialog modally and does not return until it closes. The
            ' test can only act on the dialog from this timer, whose ticks run inside the dialog's
            ' message loop until it is visible.
            Dim t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   If Not o.Visible Then Return
                                   t.Stop()
                                   ' Records the values the dialog loaded, joined with "|", before
                                   ' any edit overwrites them.
                                   shown = o.TextBox4.Text & "|" & o.TextBox3.Text & "|" & o.Label9.Text & "|" & o.TextBox10.Text
                                   o.TextBox4.Text = "2 h"
                                   o.TextBox3.Text = "IXRARIX1409 127.0.0.1"
                                   o.NumericUpDown1.Value = 3
                                   o.CheckBox2.Checked = True
                                   ' BeginInvoke queues the OK click until this tick handler has
                                   ' returned, so the dialog closes through its normal modal path.
                                   o.BeginInvoke(Sub() o.OK_Button.PerformClick())
                               End Sub
            t.Start()
            bus.Main.ToolBarButton5.Pushed = True
            ' Runs the private toolbar handler directly. It returns only after the dialog has
            ' closed, so shown is filled before the assertion.
            bus.CallMain("ToolBar1_ButtonClick", bus.Main.ToolBar1, New ToolBarButtonClickEventArgs(bus.Main.ToolBarButton5))
            Assert.Equal("4 h|HID|1AI27|Site license.", shown)

            ' A second clSettings instance reads the file from disk, so the checks cover what was
            ' saved and not the main form's copy in memory.
            Dim ini As New clSettings(clSettings.eStorageMethod.INI, bus.IniFile)
            ini.Load()
            Assert.Equal("2 h", ini.GetItem("TEMP/HUMI", "DEFAULTREADTIME", ""))
            Assert.Equal("IXRARIX1409 127.0.0.1", ini.GetItem("BUSIF", "PORT", ""))
            Assert.Equal("3", ini.GetItem("BUSIF", "BUSSCANMAX", ""))
            Assert.Equal("ON", ini.GetItem("TILT", "CSVRECORDER", ""))
            Assert.Equal("OFF", ini.GetItem("DUPOS", "SERVER", ""))
            ' TESTTEMPLATE comes from the fixture's INI, which shows the save keeps keys the
            ' dialog does not edit.
            Assert.Equal("TEST", ini.GetItem("TILTVIEW", "TESTTEMPLATE", ""))

            ' The scan now runs over the IXRARIX1409 framing, up to address 3.
            bus.Main.TvScanSensors()
            ' The expected list has three entries, one for each address allowed by the limit of 3
            ' set in the dialog.
            Assert.Equal({"1401AT", "1402", "1403"}, clIXRARIX1400Core.ScannedSensors.Select(Function(x) x.TypeString).ToArray())
        End Using
    End Sub

End Class

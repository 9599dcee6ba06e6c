Imports TiltView

Public Class BeltTests

    Private Shared Function Scale(ByVal bus As SimBusRun) As fBeltTensionScale
        ' Single fails the test when no scale window, or more than one, is visible.
        Return bus.Main.OwnedForms.OfType(Of fBeltTensionScale)().Single(Function(f) f.Visible)
    End Function

    Private Shared Function Field(ByVal f As fBeltTensionScale, ByVal Name As String) As Object
        ' GetField gives Nothing for a wrong field name, so GetValue then throws.
        Return GetType(fBeltTensionScale).GetField(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
    End Function

    Private Shared Sub ClickBeltButton(ByVal bus As SimBusRun, ByVal Pushed As Boolean)
        ' Pushed is set before the handler runs: the tests open the scale with True and close it
        ' with False.
        bus.Main.ToolBarButton4.Pushed = Pushed
        bus.CallMain("ToolBar1_ButtonClick", bus.Main.ToolBar1, New ToolBarButtonClickEventArgs(bus.Main.ToolBarButton4))
    End Sub

    ' Zeroes the scale on the current reading, then changes the reading in the data file.
    Private Shared Function TensionAfterZero(ByVal bus As SimBusRun, ByVal s As fBeltTensionScale, ByVal Raw As String) As String
        s.Button1.PerformClick()
        ' Waiting for "0" first keeps the later wait from picking up the tension shown before the
        ' zeroing.
        Assert.True(SimBusRun.WaitFor(Function() CStr(Field(s, "TensionStr")) = "0"))
        bus.ChangeData("RAW=32768", "RAW=" & Raw)
        Assert.True(SimBusRun.WaitFor(Function() CStr(Field(s, "TensionStr")) <> "0"))
        Return CStr(Field(s, "TensionStr"))
    End Function

    <Fact>
    Public Sub BeltScaleShowsTheTensionOfAPickedLoadCell()
        ' BeltTension.ini lies beside the program, as an installation puts it.
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(fTVmain).Assembly.Location), "BeltTension.ini"), Path.Combine(Application.StartupPath, "BeltTension.ini"), True)
        ' The data file's raw reading becomes 32768, the value that TensionAfterZero's ChangeData
        ' searches for.
        Using bus As New SimBusRun("UDP", Function(t) t.Replace("RAW=40000", "RAW=32768"))
            ClickBeltButton(bus, True)
            Dim s As fBeltTensionScale = Scale(bus)
            Assert.Equal({"none", "LC-100N", "LC-500N", "LC-1kN"}, s.ComboBox1.Items.Cast(Of String)().ToArray())
            s.ComboBox1.SelectedIndex = 1
            s.ComboBox2.SelectedIndex = 0
            ' This first click turns Button1 into the zero button; TensionAfterZero clicks it
            ' again to zero.
            s.Button1.PerformClick()
            Assert.Equal("Zero", s.Button1.Text)
            ' 3976 counts over zero: 3976 * 20000 uV / 38230 = 2080 uV, / 40 uV/N = 52 N, within 50 +- 5.
            Assert.Equal("52", TensionAfterZero(bus, s, "36744"))
            ' 52 N lies inside the tolerance, so TriBrush is the green brush.
            Assert.Same(Field(s, "GreenBrush"), Field(s, "TriBrush"))
            s.Left = 321
            ClickBeltButton(bus, False)
            ' Closing the scale stores its position, so the new left edge 321 appears in the
            ' BELTTOPLEFT setting.
            Assert.Contains(",321", bus.Main.Settings.GetItem("BELTTOPLEFT", "BELT1", ""))
        End Using
    End Sub

    <Fact>
    Public Sub BeltScaleWithFixedSensitivityShowsTheTension()
        Using bus As New SimBusRun("UDP", Function(t) t.Replace("RAW=40000", "RAW=32768").Replace("SCALENEWTON=0", "SCALENEWTON=3200"))
            ClickBeltButton(bus, True)
            Dim s As fBeltTensionScale = Scale(bus)
            ' 6400 / 3200 = 2 uV/N: 3976 counts give 2080 uV, 1040 N, outside the reference tolerance.
            Assert.Equal("1040", TensionAfterZero(bus, s, "36744"))
            ' 1040 N lies outside the tolerance, so TriBrush is the red brush.
            Assert.Same(Field(s, "RedBrush"), Field(s, "TriBrush"))
            ClickBeltButton(bus, False)
        End Using
    End Sub

End Class

Imports TiltView

Public Class LicenseTests

    <Fact>
    Public Sub TheDefaultSiteLicenseOfTheIniIsRefused()
        Dim lic As New fLicensePC
        ' Both keys, one and ten characters long, are refused for this site.
        Assert.False(lic.CheckLicenseFromIni("IXRARIX", "SPRINGFIELD", "X"))
        Assert.False(lic.CheckLicenseFromIni("IXRARIX", "SPRINGFIELD", "ABCDEFGHJK"))
    End Sub

    <Fact>
    Public Sub TheLockBelongsToThisComputerAndProduct()
        Dim lic As New fLicensePC
        Dim lock As String = lic.CalcLock("TiltView2026")
        ' The lock is eight uppercase hex digits, the same on each call for one product string and
        ' different for another.
        Assert.Matches("^[0-9A-F]{8}$", lock)
        Assert.Equal(lock, lic.CalcLock("TiltView2026"))
        Assert.NotEqual(lock, lic.CalcLock("TiltView2006"))
    End Sub

    <Theory>
    <InlineData("ABCDEFGHJKLMNPQRSTUVWXYZ23")>
    <InlineData("ABCDEFGHJKLM")>
    <InlineData("ABCDEFGHJKLMNPQRST")>
    <InlineData("")>
    Public Sub MadeUpKeysAreRefused(ByVal Key As String)
        Dim lic As New fLicensePC
        Dim NumChan As Integer = 0
        Dim Options As Byte = 0
        Assert.False(lic.IsLicenseValid(lic.CalcLock("TiltView2026"), Key, NumChan, Options))
        Assert.False(lic.IsIxrarixLicense(Key))
        ' A refused key leaves the channel count at zero.
        Assert.Equal(0, NumChan)
    End Sub

    <Fact>
    Public Sub ThePromptShowsTheLockAndCancelGivesNoKey()
        Dim lic As New fLicensePC
        Dim shown As String = ""
        Dim t As New Timer With {.Interval = 300}
        ' PromtLicense returns only after the dialog closes, so this timer, ticking in the
        ' dialog's message loop, reads the lock fields, types a key and cancels.
        AddHandler t.Tick, Sub()
                               t.Stop()
                               shown = lic.TextBox5.Text & "-" & lic.TextBox6.Text
                               lic.TextBox1.Text = "ABCD"
                               lic.Cancel_Button.PerformClick()
                           End Sub
        t.Start()
        ' Cancel gives an empty key even though one was typed.
        Assert.Equal("", lic.PromtLicense("12345678"))
        ' The eight-digit lock is split over two text boxes, four digits in each.
        Assert.Equal("1234-5678", shown)
    End Sub

End Class

''' <summary>
''' Checks the INI round trip of clSettings. Loading a file with a comment line, a line without "="
''' and a blank line gives only two sections, and one item under TILTVIEW. Adding a section,
''' removing another and saving is then read by a new instance, which shows the change on disk. Load
''' of a file that does not exist throws.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub LoadReadsWhatSaveWrote()
        Dim f As String = Path.GetTempFileName()
        File.WriteAllText(f, "; comment" & vbCrLf & "[TILTVIEW]" & vbCrLf & "ROOTDIR=C:\Data" & vbCrLf & "no assignment" & vbCrLf & vbCrLf & "[TEMP/HUMI]" & vbCrLf & "DEFAULTREADTIME=4 h" & vbCrLf)
        Dim s As New TiltView.clSettings(TiltView.clSettings.eStorageMethod.INI, f)
        s.Load()
        Assert.Equal(2, s.SectionCount)
        Assert.Equal("C:\Data", s.GetItem("TILTVIEW", "ROOTDIR", "?"))
        Assert.Equal("4 h", s.GetItem("TEMP/HUMI", "DEFAULTREADTIME", "?"))
        Assert.Equal(1, s.GetSection("TILTVIEW").ItemCount)

        s.PutItem("BELTTOPLEFT", "FRONT", "10,20")
        s.RemoveSection("TILTVIEW")
        s.Save()
        Dim r As New TiltView.clSettings(TiltView.clSettings.eStorageMethod.INI, f)
        r.Load()
        Assert.Equal("10,20", r.GetItem("BELTTOPLEFT", "FRONT", "?"))
        Assert.Equal("?", r.GetItem("TILTVIEW", "ROOTDIR", "?"))
        ' There are two sections: TEMP/HUMI is kept, BELTTOPLEFT is added and TILTVIEW is gone.
        Assert.Equal(2, r.SectionCount)
        File.Delete(f)
    End Sub

    <Fact>
    Public Sub LoadOfMissingFileThrows()
        Dim s As New TiltView.clSettings(TiltView.clSettings.eStorageMethod.INI, Path.Combine(Path.GetTempPath(), "nonexistent-tiltview.ini"))
        Assert.ThrowsAny(Of Exception)(Sub() s.Load())
    End Sub

End Class

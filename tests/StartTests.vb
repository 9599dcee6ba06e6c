Imports TiltView

Public Class StartTests

    ''' <summary>
    ''' The start after the licence check: an old installation's TiltView.ini in the program folder
    ''' moves to the data folder, its bubble positions to TiltView.cfg; with no INI anywhere a
    ''' default one is written there. The data folder is left as the test found it.
    ''' </summary>
    <Fact>
    Public Sub IniRelocationMovesTheOldIniAndWritesADefaultOne()
        Dim data As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRARIX", "TiltView")
        Directory.CreateDirectory(data)
        Dim ini As String = Path.Combine(data, "TiltView.ini")
        Dim cfg As String = Path.Combine(data, "TiltView.cfg")
        Dim old As String = Path.Combine(Application.StartupPath, "TiltView.ini")
        Dim kept As New Dictionary(Of String, Byte())
        For Each f As String In {ini, cfg}
            If File.Exists(f) Then kept(f) = File.ReadAllBytes(f) : File.Delete(f)
        Next
        Dim messages As New List(Of String)
        Dim user As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler user.Tick, Sub() SimBusRun.CloseMessageBoxes(messages)
        Dim relocate = Sub() GetType(fTVmain).GetMethod("IniRelocation", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(TiltView.My.MyProject.Forms.fTVmain, Nothing)
        Try
            File.WriteAllText(old, "[TILTVIEW]" & vbCrLf & "ROOTDIR=D:\Old" & vbCrLf & "[BUBTOPLEFT]" & vbCrLf & "FRONT=10,20" & vbCrLf & "[BUBFORMSIZE]" & vbCrLf & "FRONT=300,200" & vbCrLf)
            relocate()
            Assert.False(File.Exists(old))
            Dim moved As New clSettings(clSettings.eStorageMethod.INI, ini)
            moved.Load()
            Assert.Equal(1, moved.SectionCount)
            Assert.Equal("D:\Old", moved.GetItem("TILTVIEW", "ROOTDIR", "?"))
            Dim bubbles() As String = File.ReadAllLines(cfg)
            Assert.Equal("FRONT=10,20", bubbles(Array.IndexOf(bubbles, "[BUBTOPLEFT]") + 1))
            Assert.Equal("FRONT=300,200", bubbles(Array.IndexOf(bubbles, "[BUBFORMSIZE]") + 1))
            Assert.Single(messages)
            Assert.StartsWith("INI file was relocated successfully", messages(0))

            File.Delete(ini)
            relocate()
            Dim created As New clSettings(clSettings.eStorageMethod.INI, ini)
            created.Load()
            Assert.Equal("HID", created.GetItem("BUSIF", "PORT", "?"))
            Assert.Equal("0.1", created.GetItem("BUBBLE", "ROUNDSTYLE", "?"))
            Assert.Single(messages)

            ' An old INI whose bubble positions cannot be kept: the user is told, and a default
            ' INI is written.
            File.Delete(ini)
            File.Delete(cfg)
            Directory.CreateDirectory(cfg)
            File.WriteAllText(old, "[TILTVIEW]" & vbCrLf & "ROOTDIR=D:\Old" & vbCrLf & "[BUBTOPLEFT]" & vbCrLf & "FRONT=10,20" & vbCrLf)
            relocate()
            Assert.Equal(2, messages.Count)
            Assert.Contains("could not be relocated", messages(1))
            Assert.True(File.Exists(ini))
        Finally
            user.Dispose()
            If Directory.Exists(cfg) Then Directory.Delete(cfg)
            For Each f As String In {old, ini, cfg}
                File.Delete(f)
            Next
            For Each f As KeyValuePair(Of String, Byte()) In kept
                File.WriteAllBytes(f.Key, f.Value)
            Next
        End Try
    End Sub

End Class

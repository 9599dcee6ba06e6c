Imports TiltView

''' <summary>
''' The bus stand-in on UDP 127.0.0.1:13312, serving a copy of the example data file that a test
''' may change, and the program's main form set up on it as TV_Load does after the licence check:
''' settings from a TiltView.ini of the test, the bus interface opened, the root folder set.
''' </summary>
Public Class SimBusRun
    Implements IDisposable

    Public ReadOnly DataFile As String = Path.GetTempFileName()
    Public ReadOnly IniFile As String = Path.GetTempFileName()
    Public ReadOnly RootDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Main As fTVmain = TiltView.My.MyProject.Forms.fTVmain
    Public ReadOnly Server As BusSim.UdpServer

    Public Shared ReadOnly Property ExampleDataFile As String
        Get
            Return Path.Combine(Path.GetDirectoryName(GetType(SimBusRun).Assembly.Location), "sensors.txt")
        End Get
    End Property

    Public Sub New(Optional ByVal Port As String = "UDP", Optional ByVal Changes As Func(Of String, String) = Nothing)
        Dim text As String = File.ReadAllText(ExampleDataFile)
        If Changes IsNot Nothing Then text = Changes(text)
        File.WriteAllText(DataFile, text)
        Server = New BusSim.UdpServer(New BusSim.SimBus(DataFile), "127.0.0.1")
        Dim t As New Threading.Thread(AddressOf Server.Run)
        t.IsBackground = True
        t.Start()
        File.WriteAllText(IniFile, "[TILTVIEW]" & vbLf & "TESTTEMPLATE=TEST" & vbLf & "[TEMP/HUMI]" & vbLf & "QUICKLOOK=ON" & vbLf)
        Main.Settings = New clSettings(clSettings.eStorageMethod.INI, IniFile)
        Main.Settings.Load()
        Directory.CreateDirectory(RootDir)
        SetField("RootDirectory", RootDir)
        Main.Core.BusScanUpperLimit = 9
        Main.Bif.Open(Port, "127.0.0.1", "")
    End Sub

    Public ReadOnly Property Bif As clIXRARIX1400Bif
        Get
            Return Main.Bif
        End Get
    End Property

    Public ReadOnly Property Core As clIXRARIX1400Core
        Get
            Return Main.Core
        End Get
    End Property

    ''' <summary>
    ''' Changes the data file while the stand-in runs; it reads the file again at the next query.
    ''' </summary>
    Public Sub ChangeData(ByVal OldText As String, ByVal NewText As String)
        Dim t As Date = File.GetLastWriteTime(DataFile)
        File.WriteAllText(DataFile, File.ReadAllText(DataFile).Replace(OldText, NewText))
        File.SetLastWriteTime(DataFile, t.AddSeconds(1))
    End Sub

    Public Sub SetField(ByVal Name As String, ByVal Value As Object)
        GetType(fTVmain).GetField(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Main, Value)
    End Sub

    ''' <summary>
    ''' Calls a private method of the main form, as its event handlers do.
    ''' </summary>
    Public Function CallMain(ByVal Name As String, ParamArray Args() As Object) As Object
        Return GetType(fTVmain).GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public).Invoke(Main, Args)
    End Function

    ''' <summary>
    ''' Closes the open message boxes as the user does, keeping their texts.
    ''' </summary>
    Public Shared Sub CloseMessageBoxes(ByVal Messages As List(Of String))
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(m) m.GetType().Name.Contains("MessageBox")).ToArray()
            Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
            f.DialogResult = DialogResult.OK
        Next
    End Sub

    ''' <summary>
    ''' Runs the message loop until Done is true or the time runs out.
    ''' </summary>
    Public Shared Function WaitFor(ByVal Done As Func(Of Boolean), Optional ByVal Ms As Integer = 20000) As Boolean
        Dim t0 As Date = Now
        Do Until Done()
            If Now.Subtract(t0).TotalMilliseconds > Ms Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Leaves the main form idle for the next test, whatever this one left running.
        Core.EndTiltMeasurementCycles()
        Core.EndBeltMeasurementCycles()
        For Each f As Form In Main.OwnedForms
            f.Close()
        Next
        Dim status = GetType(fTVmain).GetField("TiltViewStatus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        status.SetValue(Main, [Enum].ToObject(status.FieldType, 0))
        Try
            Bif.Close()
        Catch
        End Try
        Server.Close()
        File.Delete(DataFile)
        File.Delete(IniFile)
    End Sub
End Class

Imports Microsoft.Win32	 'for registry functions
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Management
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO
Imports System.Net.Security
Imports System.ComponentModel

Partial Public Class fTVmain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Revision is shown in the window title, the splash, the options dialog and the support mails.
    ''' CheckOutdated also compares it with each sensor's firmware revision.
    ''' </summary>
    Public Const Revision As String = "1AI27"

    ' Events
    Public WithEvents Bif As New clIXRARIX1400Bif
    ''' <summary>
    ''' Core is built around the same Bif instance. VB runs field initializers in declaration order,
    ''' so Bif already exists when this line runs. Bus lines, queries and scans all go through that
    ''' one shared interface.
    ''' </summary>
    Public WithEvents Core As New clIXRARIX1400Core(Bif)

    ''' <summary>
    ''' Declared WithEvents so that fSplash_KeyDown can toggle SplashHold while the splash loop in
    ''' TV_Load is running.
    ''' </summary>
    Private WithEvents Splash As New fSplash

    Public Settings As clSettings
    Private TiltSetupDialog As New fTiltSetup
    Private BeltSetupDialog As New fBeltSetup
    Private LoggerSetupDialog As New fLogSetup
    Private Logger1404SetupDialog As New fLog1404Setup
    Public WithEvents OptionsDialog As New fTVoptions
    Private ChestPressure As New fChestPressure
    Private License As New fLicensePC
    ''' <summary>
    ''' These are filled by CheckRegistryLicense on the old-license path. They are only used to
    ''' build the upgrade mail body in TV_Load.
    ''' </summary>
    Private OldLock, OldLic, OldTicks, NewLock As String
    ''' <summary>
    ''' Holds one bubble form per tilt sensor of the current measurement run. TvStartTiltMeasurement
    ''' resizes it to that run's count, and TvStopTiltMeasurement closes every entry.
    ''' </summary>
    Private TiltBubbles() As fTiltBubble
    ''' <summary>
    ''' Filled only when the TILT CSVRECORDER setting is ON. Each exporter keeps its ScannedSensors
    ''' index so that its handler can be detached on stop.
    ''' </summary>
    Private TiltCsvExport() As clCsvTiltExport
    Private LoggerDisplay As New fLoggerDisplay
    Private Logger04Display As New fLogger04Display
    ''' <summary>
    ''' Holds one scale form per belt sensor of the current run, sized the same way as TiltBubbles.
    ''' </summary>
    Private BeltTensionScales() As fBeltTensionScale
    ''' <summary>
    ''' Load cell table read from BeltTension.ini next to the executable. It is used for belt
    ''' sensors whose TEDS carry no positive ScaleNewton.
    ''' </summary>
    Private BeltLoadCells As New clLoadCellList
    Private RootDirectory As String
    Public Shared TestName As String
    Public DuPos As New clDuPosInterface
    Public DebugForm As New fDebug
    ''' <summary>
    ''' Flipped by any key press on the splash. While it is True, the splash loop in TV_Load keeps
    ''' running past its minimum time.
    ''' </summary>
    Friend SplashHold As Boolean = False
    ''' <summary>
    ''' Both warning flags are reset at the start of each scan and set by SensorScanProgress.
    ''' ListView1_MouseHover shows a tooltip for the first one that is set.
    ''' </summary>
    Private MustShowOutdateWarning As Boolean = False
    Private MustShowOldtimerWarning As Boolean = False
    ''' <summary>
    ''' Lock holds the value from License.CalcLock for the product string checked last.
    ''' RegistryLicenseString holds the key without separators, and the options dialog chooses its
    ''' display format from that key's length.
    ''' </summary>
    Private Lock, RegistryLicenseString As String
    ''' <summary>
    ''' When True, every registry license check, prompt and conversion in TV_Load is skipped.
    ''' </summary>
    Private IsSiteLicense As Boolean = False
    ''' <summary>
    ''' Starts True, so the license prompt in TV_Load appears unless a registry check clears the
    ''' flag.
    ''' </summary>
    Private MustPromtLicenseDialog As Boolean = True
    ''' <summary>
    ''' Both dictionaries map a sensor location string to "Top,Left" or "Width,Height". They are
    ''' stored in TiltView.cfg, read once at start and written back whenever a tilt measurement
    ''' stops.
    ''' </summary>
    Private BubbleTopLeftDictionary As New Dictionary(Of String, String)
    Private BubbleFormSizeDictionary As New Dictionary(Of String, String)
    Private ProgramDataPath As String 'is set to "C:\ProgramData\IXRARIX" or "<APPPATH>"
    ''' <summary>
    ''' Kept for the whole process lifetime so that a second start finds the named mutex already
    ''' present. It is disposed in TVMain_Closed.
    ''' </summary>
    Private EnsureSingleInstanceMutex As System.Threading.Mutex

    ''' <summary>
    ''' Only the last-write-time output is used, by RegKeyLastWriteTime. The class buffer is passed
    ''' as Nothing with a size of 0.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("advapi32.dll", SetLastError:=True)> _
    Private Shared Function RegQueryInfoKey(ByVal hKey As IntPtr, ByVal lpClass As System.Text.StringBuilder, _
                                    ByRef lpcbClass As Integer, ByVal lpReserved As IntPtr, _
                                    ByRef lpcSubKeys As Integer, ByRef lpcbMaxSubKeyLen As Integer, _
                                    ByRef lpcbMaxClassLen As Integer, ByRef lpcValues As Integer, _
                                    ByRef lpcbMaxValueNameLen As Integer, ByRef lpcbMaxValueLen As Integer, _
                                    ByRef lpcbSecurityDescriptor As Integer, ByRef lpftLastWriteTime As Int64) As Integer
    End Function

    ''' <summary>
    ''' Outcome of CheckRegistryLicense. TV_Load maps Valid to no prompt and Failed to the license
    ''' dialog. PossibleFake and Old3rdValid lead to a choice between mail and dialog, and
    ''' OldIxrarix to an automatic conversion.
    ''' </summary>
    Public Enum eResult
        Valid = 100
        Failed = 0
        PossibleFake = 1
        Old3rdValid = 2   'from another Programmer, but VALID!
        OldIxrarix = 3     ' old own license, Valid
    End Enum

    ' Loads at very beginning, yes even before Form1_Load
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Mode gate for the toolbar. A new mode starts only from Idle, so at most one tilt run, logger
    ''' read, belt run or options dialog is active at a time. Each handler returns the status to
    ''' Idle when its mode ends.
    ''' </summary>
    Private Enum eTiltViewStatus
        Idle
        MeasTilt
        ReadLogger
        MeasBeltTension
        OptionDialog
    End Enum
    Private TiltViewStatus As eTiltViewStatus

    ''' <summary>
    ''' Raised by Bif. Only the first status bar panel is changed, so the next status text
    ''' overwrites this warning.
    ''' </summary>
    Private Sub AkkuLow() Handles Bif.AkkuLowDetected
        StatusBar1.Panels.Item(0).Text = "Accu is almost empty!"
    End Sub

    Public Shared Sub Log(ByVal s As String)
    End Sub
    ' Expose method of  clIXRARIX1400Bif to other Forms
    Public Function Qs1402(ByVal q As String, ByRef ans As String, ByVal tmout As Int32) As Boolean
        ' 300 ms is added to the caller's timeout. The function returns True whatever Bif.Query
        ' does, so callers have to judge success from ans.
        Bif.Query(q, ans, tmout + 300)
        Return True
    End Function

    '------------
    ' Expose method to other forms for Licensing
    '-------------
    Friend Function RegKeyLastWriteTime(ByVal KeyName As String) As Date
        ' Opens the key under HKEY_LOCAL_MACHINE read-only. A missing key gives Date.MinValue,
        ' which CheckRegistryLicense treats as earlier than its cutoff.
        Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyName)
        Dim t As Int64
        If regKey Is Nothing Then Return Date.MinValue

        Dim h2 As IntPtr = regKey.Handle.DangerousGetHandle
        Dim h As IntPtr = regKey.Handle.DangerousGetHandle

        Dim dt2 As New Date

        Dim nSubKeys, nMaxSubKeyLen, nMaxClassLen, nValues, nMaxValueNameLen, nMaxValueLen, nSecDescLen As Integer
        Dim zero As IntPtr
        nSubKeys = 0 : nMaxSubKeyLen = 0 : nMaxClassLen = 0
        nValues = 0 : nMaxValueNameLen = 0 : nMaxValueLen = 0 : nSecDescLen = 0

        RegQueryInfoKey(h, Nothing, 0, zero, nSubKeys, nMaxSubKeyLen, _
                        nMaxClassLen, nValues, nMaxValueNameLen, nMaxValueLen, nSecDescLen, t)

        ' The last write time arrives as a FILETIME: 100 ns ticks counted from an epoch 1600 years
        ' later than the one Date ticks use. So the ticks are first taken as a Date and then
        ' shifted forward by 1600 years.
        dt2 = New Date(t)
        dt2 = dt2.AddYears(1600)
        Return dt2
    End Function
    '------------
    ' Expose method to other forms for Licensing
    '-------------
    Friend Function LicenseStringReadFromRegistry(ByVal KeyName As String) As String
        ' KeyName names a value under the program's fixed key below HKEY_LOCAL_MACHINE\Software. A
        ' missing key and a missing value both yield an empty string.
        Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\IXRARIX\TiltView")
        If (Not regKey Is Nothing) Then
            Return CType(regKey.GetValue(KeyName, ""), String)
        Else
            Return ""
        End If
    End Function

    Private Function CheckInstanceExists() As Boolean
        ' The Global prefix places the mutex in the machine-wide namespace, so an instance running
        ' in another user session also counts.
        Dim mutexName As String = "Global\IXRARIX-TiltView"
        Dim CreatedNew As Boolean = False
        ' Initial ownership is requested. CreatedNew comes back False when another process already
        ' created the mutex, and that is the single-instance test.
        EnsureSingleInstanceMutex = New System.Threading.Mutex(True, _
                     mutexName, CreatedNew)
        GC.KeepAlive(EnsureSingleInstanceMutex)
        If (Not CreatedNew) Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Startup runs in a fixed order: install-mode exit, single-instance check, settings, site
    ''' license, splash, registry license, INI relocation, then UI and bus setup. Every license
    ''' failure ends the process with End before any bus is opened.
    ''' </summary>
    Private Sub TV_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim SerialPort As String = ""
        Dim DllPathName As String = ""
        ' SplashDuration is the minimum time the splash stays visible, in milliseconds.
        Dim SplashDuration As Int32 = 1900, EndTime As Date
        Dim SiteLicCompanyName, SiteLicLocationName, SiteLicKey As String

        ' Passed as the product options byte to every license check. 0 means no option bits are
        ' set.
        Dim PreStartOptions As Byte = 0 ' no site license, no license option bits

        DebugForm.Log(0, "MAIN", "TiltView started.")

        Me.KeyPreview = True
        Splash.KeyPreview = True

        Dim CmdLineArgs() As String = Environment.GetCommandLineArgs

        ' "&Install KeyName Value" is the argument form InstallLicenseAsAdmin uses when it
        ' relaunches this executable elevated. The elevated copy writes the license and exits at
        ' once. Its exit code, 13 if it still lacks administrator rights, becomes the parent's
        ' result.
        If CmdLineArgs.Length > 1 Then
            If CmdLineArgs(1).StartsWith("&Install") Then ' a save call if empty string..
                If My.User.IsInRole(BuiltInRole.Administrator) Then
                    Dim er As Integer = InstallLicenseAsAdmin(CmdLineArgs(2), CmdLineArgs(3))
                    Environment.Exit(er)
                Else
                    Environment.Exit(13)
                End If
            End If
        End If

        ' This check runs after the install branch, so the elevated helper copy can run while the
        ' main instance holds the mutex.
        If CheckInstanceExists() Then
            End
        End If

        'If the INI file is relocated, .ProgramDataPath member is set to ProgramData\APPNAME directory.
        ' If original path, .ProgramDataPath is set to THIS path.
        If IsIniRelocated() Then
            ' The INI counts as relocated only when both the ProgramData directory and
            ' TiltView.ini inside it exist. Otherwise the INI next to the executable is read for
            ' now, and relocation happens after licensing.
            ProgramDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRARIX", "TiltView")
        Else
            ProgramDataPath = Application.StartupPath
        End If

        'Load All Settings into System/RAM
        Settings = New clSettings(clSettings.eStorageMethod.INI, Path.Combine(ProgramDataPath, "TiltView.ini"))

        ' A missing or unreadable INI is only reported. Startup continues with the same Settings
        ' object.
        Try
            Settings.Load()
        Catch exc As Exception
            MsgBox("Settings-File not found, using defaults." & vbCrLf & exc.Message, MsgBoxStyle.Exclamation, "Warning")
        End Try

        Splash.lblRevision.Text = "2026 " & Revision
        Me.Text = "TiltView " & Revision

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Check for Site License
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        SiteLicCompanyName = Settings.GetItem("SITELICENSE", "COMPANYNAME", "")
        SiteLicLocationName = Settings.GetItem("SITELICENSE", "SITELOCATION", "")
        SiteLicKey = Settings.GetItem("SITELICENSE", "LICENSEKEY", "")
        ' A site license needs both a company and a location. The key is checked against them, and
        ' on success both names are appended to the splash revision label and all registry checks
        ' are skipped.
        If (SiteLicCompanyName <> "") AndAlso (SiteLicLocationName <> "") Then
            IsSiteLicense = License.CheckLicenseFromIni(SiteLicCompanyName, SiteLicLocationName, SiteLicKey)
            If IsSiteLicense Then
                Splash.lblRevision.Text &= " " & SiteLicCompanyName
                Splash.lblRevision.Text &= ", " & SiteLicLocationName
            End If
        End If
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Check for Site License
        ' ENDE
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        ' Splash Screen Handling

        Splash.Show()
        Splash.Refresh()
        ' The splash stays up for at least SplashDuration ms. The loop sleeps 50 ms and pumps
        ' messages so the splash can paint and its KeyDown can set SplashHold, which keeps the
        ' splash open until the next key press.
        EndTime = Now
        EndTime = EndTime.AddMilliseconds(SplashDuration)
        Do
            Threading.Thread.Sleep(50)
            Application.DoEvents()
        Loop While ((Now < EndTime) OrElse SplashHold)
        Splash.Close()

        ' Both handlers are removed again in TVMain_Closed.
        AddHandler OptionsDialog.LinkLabel1.LinkClicked, AddressOf AboutLinkLabel1_LinkClicked
        AddHandler License.LinkLabel1.LinkClicked, AddressOf PromptLinkLabel1_LinkClicked

        ' check registry for valid license
        ' The presence the (valid) licence in the registry decides if the program will open with 2 or 4-channel support.
        If Not IsSiteLicense Then
            ' CheckRegistryLicense also sets Lock and RegistryLicenseString. On the old-license
            ' path it also sets OldLock, OldLic, OldTicks and NewLock, which the mails below use.
            Select Case CheckRegistryLicense(PreStartOptions)
                Case eResult.Valid
                    MustPromtLicenseDialog = False
                Case eResult.Failed
                    MustPromtLicenseDialog = True
                Case eResult.PossibleFake
                    ' Yes sends the upgrade mail and ends the program. No falls through to the
                    ' license prompt below. Cancel, or closing the box, ends the program.
                    Dim Rsp As MsgBoxResult = MsgBox("The license is not valid, contact IXRARIX." & vbCrLf & _
                                            "Press YES to open an e-mail window, or press NO to open the license dialog.", _
                                            vbYesNoCancel Or vbCritical, "Invalid license")
                    If Rsp = MsgBoxResult.Yes Then
                        SendUpgradeMail("Please provide a new license. The purchasing details are handled in separate communication.", OldLock, OldLic, OldTicks, NewLock)
                        End
                    ElseIf Rsp = MsgBoxResult.No Then
                        MustPromtLicenseDialog = True
                    Else
                        End
                    End If
                Case eResult.Old3rdValid ' license from a third programmer, but still Valid
                    Dim Rsp As MsgBoxResult = MsgBox("An old license was found, but this new software" & vbCrLf & _
                                            "requires an updated license. You can upgrade at NO COST." & vbCrLf & _
                                            "Press YES to open an e-mail window, or press NO to open the license dialog.", _
                                            vbYesNoCancel Or vbCritical Or vbQuestion, "Outdated license")
                    If Rsp = MsgBoxResult.Yes Then
                        SendUpgradeMail("Please upgrade the existing old license at no cost.", OldLock, OldLic, OldTicks, NewLock)
                        End
                    ElseIf Rsp = MsgBoxResult.No Then
                        MustPromtLicenseDialog = True
                    Else
                        End
                    End If
                Case eResult.OldIxrarix 'old own license is still Valid
                    ' An old key of the program's own kind is converted without asking. A new key
                    ' is made from the lock for the current product string, with arguments 4 and
                    ' 0, and written to the registry, elevated if needed.
                    Lock = License.CalcLock("TiltView2026")
                    Dim ik As String = License.MakeLicenseKey(Lock, 4, 0)
                    Dim er As Integer = InstallLicenseAsAdmin("LicenseFull", ik)
                    If er = 0 Then
                        MsgBox("An old license was converted successfully.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "Info")
                        RegistryLicenseString = ik
                        MustPromtLicenseDialog = False
                    Else
                        MsgBox("Updating license code in registry failed," & vbCrLf & _
                               "Error code: " & er.ToString & vbCrLf & _
                               "Program ends." & vbCrLf, MsgBoxStyle.OkCancel Or _
                                        MsgBoxStyle.Critical, "License convert")
                        End
                    End If
            End Select

        End If

        ' if still no valid license 
        If Not IsSiteLicense AndAlso MustPromtLicenseDialog Then
            ' Reached when no valid registry key was found, or when the user chose the license
            ' dialog.
            Lock = License.CalcLock("TiltView2026")

            ' An empty answer means the dialog was left without a key, and the program ends.
            Dim s As String = License.PromtLicense(Lock)
            If s = "" Then
                End
            End If
            ' The entered key must be exactly 32 characters: 26 key characters in groups, with one
            ' separator character between the groups.
            If s.Length <> 32 Then
                MsgBox("The license string has a syntax error, length ok? Program ends.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, "Syntax error")
                End
            End If
            ' Removes the characters at positions 4, 9, 14, 19, 24 and 29. For example,
            ' "AAAA-BBBB-CCCC-DDDD-EEEE-FFFF-GG" becomes "AAAABBBBCCCCDDDDEEEEFFFFGG", which is 26
            ' characters. The separator characters themselves are never checked.
            RegistryLicenseString = s.Substring(0, 4) & s.Substring(5, 4) & s.Substring(10, 4) & s.Substring(15, 4) & s.Substring(20, 4) & s.Substring(25, 4) & s.Substring(30, 2)

            ' Validation uses the Lock just computed for the current product string.
            If Not License.IsLicenseValid(Lock, RegistryLicenseString, 4, PreStartOptions) Then
                MsgBox("The license is not valid. Program ends.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, "Invalid license")

                End
            Else
                ' Stored under the value name LicenseFull, which is the name CheckRegistryLicense
                ' reads first.
                Dim er As Integer = InstallLicenseAsAdmin("LicenseFull", RegistryLicenseString)
                If er = 0 Then
                    MsgBox("License was stored successfully.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "Info")
                Else
                    MsgBox("Updating license code in registry failed," & vbCrLf & _
                           "Error code: " & er.ToString & vbCrLf & _
                           "Program ends." & vbCrLf, MsgBoxStyle.OkCancel Or _
                                    MsgBoxStyle.Critical, "License convert")
                    End
                End If
            End If
        End If

        ' The registry is read again after any install or conversion. Only a key that is actually
        ' stored and valid lets startup continue.
        If Not IsSiteLicense Then
            ' still failed? Then terminate.
            Select Case CheckRegistryLicense(PreStartOptions)
                Case eResult.Valid
                    ' legal  TiltView
                Case Else
                    MsgBox("The license is not valid. Program ends.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, "Invalid license")

                    End
            End Select
        End If

        ' After licensing, an INI still next to the executable is moved or replaced under
        ' ProgramData, and Settings is rebuilt from the new location. IniRelocation ends the
        ' program if the ProgramData directory is missing.
        If Not IsIniRelocated() Then
            IniRelocation()
            'Load All Settings into System/RAM
            ProgramDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRARIX", "TiltView")
            Settings = New clSettings(clSettings.eStorageMethod.INI, Path.Combine(ProgramDataPath, "TiltView.ini"))
            Settings.Load()
        End If

        TiltViewStatus = eTiltViewStatus.Idle
        ProgressBar1.Visible = False
        RadioButton2.Enabled = False
        RadioButton3.Enabled = False
        RadioButton4.Enabled = False

        ' This must run after relocation, because it reads TiltView.cfg from ProgramData.
        Call ReadSettingsFillDictionaries()

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Bus Interface Code
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        SerialPort = ""
        DllPathName = ""
        ' PORT has the form "<type> [port] [dll]" and is split on spaces. For example, "DLL COM3
        ' drv.dll" gives type DLL, port COM3 and a DLL path. The default HID matches no case and
        ' opens with an empty port name. A DLL path is taken only when there are exactly three
        ' parts.
        Dim PortSetting As String = Settings.GetItem("BUSIF", "PORT", "HID")
        Dim PortParts() As String = PortSetting.Split(" "c)
        Select Case PortParts(0)
            Case "DLL"
                SerialPort = PortParts(1)
                If PortParts.Length = 3 Then DllPathName = PortParts(2)
            Case "UDP"
                SerialPort = PortParts(1)
            Case "IXRARIX1409"
                SerialPort = PortParts(1)
                RadioButton2.Enabled = True
            Case "IXRARIX1407"
                SerialPort = PortParts(1)
                RadioButton2.Enabled = True
                RadioButton3.Enabled = True
                RadioButton4.Enabled = True
        End Select

        ' A failure to open is only shown in the status bar, and startup continues.
        Try
            Bif.Open(PortParts(0), SerialPort, DllPathName)
        Catch ex As Exception
            StatusBar1.Panels.Item(0).Text = ex.Message
        End Try
        RadioButton1.Checked = True
        Bif.BusLine = 1

        RootDirectory = Settings.GetItem("TILTVIEW", "ROOTDIR", System.Windows.Forms.Application.StartupPath)

        ' BUSSCANMAX is the upper bound Core uses for the bus scan. It defaults to 9.
        Core.BusScanUpperLimit = Integer.Parse(Settings.GetItem("BUSIF", "BUSSCANMAX", "9"))

        ' start interface for data-driven applications (ISSIS)
        If Settings.GetItem("DUPOS", "SERVER", "OFF").ToUpper() = "ON" Then
            DuPos.StartServer()
            If DuPos.IsTVserverRunning Then
                StatusBar1.Panels.Item(0).Text = "TVserver Is up, port " & DuPos.TvserverPort.ToString & "."
            End If
        End If

    End Sub

    ''' <summary>
    ''' Tries the current key first and the legacy key second. A valid current key gives Valid. A
    ''' valid legacy key gives OldIxrarix, Old3rdValid or PossibleFake. No valid key gives Failed.
    ''' </summary>
    Private Function CheckRegistryLicense(ByVal ProductOptions As Byte) As eResult
        Lock = License.CalcLock("TiltView2026")
        RegistryLicenseString = LicenseStringReadFromRegistry("LicenseFull")

        Dim NumChan As Integer
        ' The current key, stored as value LicenseFull, is checked against the lock for the
        ' current product string.
        If Not License.IsLicenseValid(Lock, RegistryLicenseString, NumChan, ProductOptions) Then

            ' Fallback: the legacy value LicenseKey is checked against the lock for the older
            ' product string. On this path Lock still holds the older lock when the function
            ' returns.
            RegistryLicenseString = LicenseStringReadFromRegistry("LicenseKey")
            Lock = License.CalcLock("TiltView2006")
            OldLock = Lock
            OldLic = RegistryLicenseString

            If License.IsLicenseValid(Lock, RegistryLicenseString, NumChan, ProductOptions) Then
                ' This is a VALID license, but one that belongs to old software!
                If License.IsIxrarixLicense(RegistryLicenseString) Then
                    Return eResult.OldIxrarix
                Else
                    ' A foreign old key is judged by when the program's registry key was last
                    ' written. A write before the fixed cutoff date gives Old3rdValid, and one on
                    ' or after it gives PossibleFake. A missing key yields Date.MinValue and
                    ' therefore Old3rdValid.
                    Dim eDat As Date = Me.RegKeyLastWriteTime("Software\IXRARIX\TiltView")
                    Dim CheckDat As New Date(2026, 1, 1)
                    ' The last-write ticks are formatted as 16 hex digits for the upgrade mail.
                    OldTicks = eDat.Ticks.ToString("X16")

                    'Also calc the Lock for TiltView 2026, user might need it for updated license!
                    NewLock = License.CalcLock("TiltView2026")

                    If Not (eDat.CompareTo(CheckDat) < 0) Then
                        ' any more license is limited in time.
                        Return eResult.PossibleFake
                    Else
                        Return eResult.Old3rdValid
                    End If
                End If
            Else
                Return eResult.Failed
            End If
        Else
            Return eResult.Valid
        End If
    End Function

    ''' <summary>
    ''' Returns 0 on success, 1 if the registry write failed, 2 if preparing the ProgramData
    ''' directory failed, and 9 if the elevated relaunch could not be started. Otherwise it returns
    ''' the exit code of the elevated copy.
    ''' </summary>
    Private Function InstallLicenseAsAdmin(ByVal KeyName As String, ByVal Value As String) As Integer
        If My.User.IsInRole(BuiltInRole.Administrator) Then
            'first part store license key in registry
            Try
                Dim MyIXRARIX As RegistryKey
                ' CreateSubKey opens the key, or creates it if it does not exist. Writing under
                ' HKEY_LOCAL_MACHINE needs the administrator rights checked above.
                MyIXRARIX = Registry.LocalMachine.CreateSubKey("Software\IXRARIX\TiltView")
                MyIXRARIX.SetValue(KeyName, Value)
            Catch ex As Exception
                Return 1
            End Try

            ' second part:
            Try
                Dim TargetDirPath As String = ""

                TargetDirPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRARIX", "TiltView")

                If Not My.Computer.FileSystem.DirectoryExists(TargetDirPath) Then
                    My.Computer.FileSystem.CreateDirectory(TargetDirPath)
                End If
                ' Built-in Users get full control on the data directory, inherited by its files
                ' and subfolders. This lets a non-elevated run write TiltView.ini and TiltView.cfg
                ' there later. NoPropagateInherit limits the inheritance to direct children.
                Dim dirInfo As New DirectoryInfo(TargetDirPath)
                Dim dirSec As DirectorySecurity = dirInfo.GetAccessControl
                dirSec.AddAccessRule(New FileSystemAccessRule( _
                               New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing), _
                                FileSystemRights.FullControl, _
                                 InheritanceFlags.ContainerInherit Or _
                                    InheritanceFlags.ObjectInherit, _
                                            PropagationFlags.NoPropagateInherit, _
                                                AccessControlType.Allow))

                dirInfo.SetAccessControl(dirSec)
            Catch ex As Exception
                Return 2
            End Try

            ' reading back license string is done by TiltView itself later

            Return 0 ' ok
        Else
            ' Without administrator rights, the same executable is started again with the "runas"
            ' verb, which asks for elevation. This call blocks until that copy exits. A verb only
            ' takes effect when UseShellExecute is True. If the elevation prompt is declined,
            ' Process.Start throws and 9 is returned.
            Try
                Dim myProc As System.Diagnostics.Process = Nothing
                Dim psi As New System.Diagnostics.ProcessStartInfo
                psi.UseShellExecute = True

                psi.WorkingDirectory = System.Environment.CurrentDirectory

                Dim executableAsm As New Uri(System.Reflection.Assembly. _
                               GetExecutingAssembly().GetName().CodeBase)

                psi.FileName = executableAsm.LocalPath

                ' Builds "&Install KeyName Value", which the elevated copy's TV_Load reads as
                ' command-line arguments 1 to 3.
                psi.Arguments = "&" & "Install" & " " & KeyName & " " & Value
                psi.Verb = "runas"

                myProc = System.Diagnostics.Process.Start(psi)
                myProc.WaitForExit()

                Return myProc.ExitCode
            Catch ex As Exception
                Return 9
            End Try
        End If
    End Function


    ''' <summary>
    ''' Teardown order: the bus and the DuPos server are closed, the link handlers added in TV_Load
    ''' are removed, and the single-instance mutex is released before End stops the process.
    ''' </summary>
    Private Sub TVMain_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        DebugForm.Log(0, "MAIN", "TiltView closed.")
        Bif.Close()
        DuPos.Close()
        RemoveHandler OptionsDialog.LinkLabel1.LinkClicked, AddressOf AboutLinkLabel1_LinkClicked
        RemoveHandler License.LinkLabel1.LinkClicked, AddressOf PromptLinkLabel1_LinkClicked

        ' Release Mutex (if it exists)
        EnsureSingleInstanceMutex.Dispose()
        End
    End Sub

    ''' <summary>
    ''' Returns True only when TvMainWrl.dll exists next to the executable and the sum of all its
    ''' bytes equals a fixed constant. On a mismatch, the computed sum is shown in a message box.
    ''' </summary>
    Private Function IsAvailTrwLicense() As Boolean
        'Helper for displaying preliminary sw. Results from binary file
        'containing only TiltView
        '-----------------------------------------------------------

        Dim i As Integer
        Dim sum As Int64 = 0

        If My.Computer.FileSystem.FileExists(System.Windows.Forms.Application.StartupPath & "\TvMainWrl.dll") Then
            Dim LicFile As New FileStream(Application.StartupPath & "\TvMainWrl.dll", FileMode.Open)
            ' The file is read one byte at a time, and each byte value is added to sum.
            For i = 0 To CInt(LicFile.Length - 1)
                sum += LicFile.ReadByte
            Next
            LicFile.Close()
            If sum = 2195440 Then
                Return True
            Else
                MsgBox(sum.ToString)
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Toolbar buttons by index: 0 is tilt, 1 is the temperature/humidity loggers, 2 is distances
    ''' (no action), 3 is belt tension and 4 is options. Pressing a toggle button while another mode
    ''' is active releases that button and leaves the running mode alone.
    ''' </summary>
    Private Sub ToolBar1_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        Dim i As Int32

        ToolBar1.Refresh()

        Select Case ToolBar1.Buttons.IndexOf(e.Button)
            Case 0 ' Tilt sensor
                If e.Button.Pushed Then

                    If TiltViewStatus <> eTiltViewStatus.Idle Then
                        ToolBarButton1.Pushed = False
                        Return
                    End If
                    TiltViewStatus = eTiltViewStatus.MeasTilt
                    ' Each mode rescans the bus before it starts, so it works with the sensors
                    ' found in this scan.
                    Call TvScanSensors()

                    ToolBar1.Refresh()

                    ' Tilt measurement starts only when at least one 1401AT or 1402 was found.
                    ' Otherwise the button pops back up and the status returns to Idle.
                    If (clIXRARIX1400Core.NumSensors.IXRARIX1401AT + clIXRARIX1400Core.NumSensors.IXRARIX1402) > 0 Then
                        TvStartTiltMeasurement()
                    Else
                        TiltViewStatus = eTiltViewStatus.Idle
                        e.Button.Pushed = False
                    End If
                Else ' unpressed
                    ' Releasing the button stops the measurement and restores Idle.
                    TvStopTiltMeasurement()
                    TiltViewStatus = eTiltViewStatus.Idle
                End If

            Case 1 ' temp, humi sensors

                If e.Button.Pushed Then
                    If TiltViewStatus <> eTiltViewStatus.Idle Then
                        ToolBarButton2.Pushed = False
                        Return
                    End If
                    ' The logger mode is modal: the dialogs below block until they are closed. The
                    ' button is then released and Idle restored within this same click.
                    TiltViewStatus = eTiltViewStatus.ReadLogger
                    Call TvScanSensors()

                    ToolBar1.Refresh()

                    Dim IsQuicklookEnabled As Boolean = False
                    ' QUICKLOOK counts as enabled only for the exact text ON, which is also the
                    ' default.
                    If Settings.GetItem("TEMP/HUMI", "QUICKLOOK", "ON") = "ON" Then
                        IsQuicklookEnabled = True
                    End If
                    LoggerDisplay.RootDir = RootDirectory
                    Logger04Display.RootDir = RootDirectory
                    ' Testname template is set for contionous replacement
                    ' of . in counter, sequence would fail by one step
                    ' because a file would be created on that indexed position!!
                    LoggerDisplay.TestNameTemplate = Settings.GetItem("TILTVIEW", "TESTTEMPLATE", "???")
                    Logger04Display.TestNameTemplate = Settings.GetItem("TILTVIEW", "TESTTEMPLATE", "???")

                    LoggerDisplay.DefaultReadTime = Settings.GetItem("TEMP/HUMI", "DEFAULTREADTIME", "4 h")
                    Logger04Display.DefaultReadTime = Settings.GetItem("TEMP/HUMI", "DEFAULTREADTIME", "4 h")

                    If Settings.GetItem("TILTVIEW", "DEBUGWINDOW", "OFF") = "ON" Then DebugForm.Show()


                                ' One logger dialog is shown per 1401H or 1404 sensor, one after
                                ' another in scan order.
                                If clIXRARIX1400Core.ScannedSensors IsNot Nothing Then
                        For i = 0 To clIXRARIX1400Core.ScannedSensors.Length - 1
                            If clIXRARIX1400Core.ScannedSensors(i).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1401H Then
                                LoggerDisplay.ShowDialog(Me, DirectCast(clIXRARIX1400Core.ScannedSensors(i).Sensor, clIXRARIX1401H), IsQuicklookEnabled)
                            End If
                            If clIXRARIX1400Core.ScannedSensors(i).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1404 Then
                                Logger04Display.ShowDialog(Me, DirectCast(clIXRARIX1400Core.ScannedSensors(i).Sensor, clIXRARIX1404), IsQuicklookEnabled)
                            End If
                        Next
                    End If

                    e.Button.Pushed = False
                    TiltViewStatus = eTiltViewStatus.Idle
                Else ' unpressed
                End If

            Case 2 ' distances 

 
            Case 3 ' Belt Tension
                If e.Button.Pushed Then

                    If TiltViewStatus <> eTiltViewStatus.Idle Then
                        ToolBarButton4.Pushed = False
                        Return
                    End If
                    TiltViewStatus = eTiltViewStatus.MeasBeltTension
                    Call TvScanSensors()

                    ToolBar1.Refresh()

                    ' Belt mode needs at least one 1403. Otherwise the button pops back up.
                    If clIXRARIX1400Core.NumSensors.IXRARIX1403 > 0 Then
                        TvStartBeltMeasurement()
                    Else
                        TiltViewStatus = eTiltViewStatus.Idle
                        e.Button.Pushed = False
                    End If
                Else ' unpressed
                    TvStopBeltMeasurement()
                    TiltViewStatus = eTiltViewStatus.Idle
                End If

            Case 4 ' options
                If e.Button.Pushed Then

                    If TiltViewStatus <> eTiltViewStatus.Idle Then
                        ToolBarButton5.Pushed = False
                        Return
                    End If
                    TiltViewStatus = eTiltViewStatus.OptionDialog
                    ' The dialog is given the same Settings, Core and Bif instances the main form
                    ' uses.
                    OptionsDialog.Settings = Settings
                    OptionsDialog.Core = Core
                    OptionsDialog.Bif = Bif
                    OptionsDialog.Owner = Me
                    OptionsDialog.Label9.Text = Revision

                    ' The stored key's length selects its format. A 12-character key shows as
                    ' three groups of 4. A 26-character key shows as six groups of 4 plus 2, so
                    ' "AAAABBBBCCCCDDDDEEEEFFFFGG" becomes "AAAA-BBBB-CCCC-DDDD-EEEE-FFFF-GG".
                    ' Lock is shown as two groups of 4. Any other length leaves both text boxes
                    ' unchanged.
                    Dim RegistryKey As String = RegistryLicenseString
                    If IsSiteLicense Then
                        OptionsDialog.TextBox10.Text = "Site license."
                    ElseIf RegistryKey.Length = 12 Then
                        OptionsDialog.TextBox9.Text = Lock.Substring(0, 4) & "-" & Lock.Substring(4, 4)
                        OptionsDialog.TextBox10.Text = RegistryKey.Substring(0, 4) & "-" & RegistryKey.Substring(4, 4) & "-" & RegistryKey.Substring(8, 4)
                    ElseIf RegistryKey.Length = 26 Then
                        OptionsDialog.TextBox9.Text = Lock.Substring(0, 4) & "-" & Lock.Substring(4, 4)
                        OptionsDialog.TextBox10.Text = RegistryKey.Substring(0, 4) & "-" & RegistryKey.Substring(4, 4) & "-" & RegistryKey.Substring(8, 4) & _
                                                       "-" & RegistryKey.Substring(12, 4) & "-" & RegistryKey.Substring(16, 4) & "-" & RegistryKey.Substring(20, 4) & "-" & RegistryKey.Substring(24, 2)
                    End If
                    OptionsDialog.ShowDialog()
                    e.Button.Pushed = False
                    TiltViewStatus = eTiltViewStatus.Idle
                Else

                End If
        End Select

    End Sub

    ''' <summary>
    ''' Clears the list and lets Core rebuild ScannedSensors. During Core.SensorScan,
    ''' SensorScanProgress fills ListView1 and advances the progress bar.
    ''' </summary>
    Public Sub TvScanSensors() ' Called after Form_Load and (also by) Option Dialog 

        ListView1.Items.Clear()
        ProgressBar1.Minimum = 0
        ' The bar's range of 0 to 9 is advanced by one on each SensorScanProgress callback.
        ProgressBar1.Maximum = 9
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True
        StatusBar1.Panels.Item(0).Text = ""
        ' The warnings collect over all sensors of this scan.
        MustShowOutdateWarning = False
        MustShowOldtimerWarning = False
        Me.Refresh()
        Core.SensorScan()
        ProgressBar1.Visible = False
        ' NumSensors.Total is filled in by Core.SensorScan.
        If clIXRARIX1400Core.NumSensors.Total = 0 Then
            StatusBar1.Panels.Item(0).Text = "No 1401/2/3/4/5-sensors found."
        Else
            StatusBar1.Panels.Item(0).Text = clIXRARIX1400Core.NumSensors.Total.ToString & " Sensors total."
        End If
    End Sub

    ''' <summary>
    ''' Creates one bubble form for each tilt sensor in ScannedSensors. Each form is set up from the
    ''' sensor's TEDS and the BUBBLE settings, placed from the saved layout and wired to the
    ''' sensor's TiltMeasured event. CSV and DuPos subscribers are added in later passes, and the
    ''' measurement cycles start only at the end.
    ''' </summary>
    Private Sub TvStartTiltMeasurement()
        Dim i, NumSensors As Integer
        Dim split() As String
        Dim ts As clIXRARIXTiltSensor
        Dim CalibrateSensorsList As String = ""
        Dim ReasonableCalDateInterval As Integer 'tilts interval
        Dim CalIntervalString As String

        NumSensors = 0

        ' NumSensors counts tilt sensors only, so bubble indices differ from ScannedSensors
        ' indices. SensorIndex keeps the link between them.
        For i = 0 To clIXRARIX1400Core.ScannedSensors.Length - 1
            If (TypeOf clIXRARIX1400Core.ScannedSensors(i).Sensor Is clIXRARIX1401AT) Or _
                (TypeOf clIXRARIX1400Core.ScannedSensors(i).Sensor Is clIXRARIX1402) Then
                ts = DirectCast(clIXRARIX1400Core.ScannedSensors(i).Sensor, clIXRARIXTiltSensor)
                NumSensors += 1
                ' ReDim Preserve sets the array to this run's count. Entries left from an earlier
                ' run beyond that count are dropped, and lower ones are replaced.
                ReDim Preserve TiltBubbles(NumSensors - 1)
                TiltBubbles(NumSensors - 1) = New fTiltBubble
                Me.AddOwnedForm(TiltBubbles(NumSensors - 1))
                TiltBubbles(NumSensors - 1).Show()
                TiltBubbles(NumSensors - 1).Refresh()

                ' When the cached TEDS are not valid, they are read from the sensor under a wait
                ' cursor. The location, user string, centre and tolerance set below come from
                ' them.
                If Not ts.IsTedsValid Then
                    Me.Cursor = Cursors.WaitCursor
                    ts.ReadTedsFromSensor()
                    Me.Cursor = Cursors.Default
                End If

                ' Do we need this? May confuse the user..
                If Settings.GetItem("BUBBLE", "BIGLOCATION", "ON") <> "ON" Then
                    TiltBubbles(NumSensors - 1).LocationVisible = False
                End If
                If Settings.GetItem("BUBBLE", "USERSTRING", "ON") <> "ON" Then
                    TiltBubbles(NumSensors - 1).UserStrVisible = False
                End If
                If Settings.GetItem("BUBBLE", "BIGDIGITS", "ON") <> "ON" Then
                    TiltBubbles(NumSensors - 1).BigDigitsVisible = False
                End If
                If Settings.GetItem("BUBBLE", "STATUSBAR", "ON") <> "ON" Then
                    TiltBubbles(NumSensors - 1).StatusBarVisible = False
                End If

                CalIntervalString = ""
                ReasonableCalDateInterval = 1 ' default
                ' Only "0", "1" and "2" are recognised. Any other value, such as the 3 written by
                ' CreateDefaultIni, keeps the default of 1 year. The value 0 turns the
                ' recalibration warning off.
                CalIntervalString = Settings.GetItem("TILT", "CALWARNINTERVAL", "1")
                If CalIntervalString = "0" Then ReasonableCalDateInterval = 0
                If CalIntervalString = "1" Then ReasonableCalDateInterval = 1
                If CalIntervalString = "2" Then ReasonableCalDateInterval = 2

                TiltBubbles(NumSensors - 1).RoundStyle = Settings.GetItem("BUBBLE", "ROUNDSTYLE", "0.1")

                TiltBubbles(NumSensors - 1).SensorIndex = i
                TiltBubbles(NumSensors - 1).LocationString = ts.BaseTeds.Location
                TiltBubbles(NumSensors - 1).UserString = ts.BaseTeds.UserStr
                TiltBubbles(NumSensors - 1).CenterX = ts.TiltTeds.CenterX
                TiltBubbles(NumSensors - 1).CenterY = ts.TiltTeds.CenterY
                TiltBubbles(NumSensors - 1).Tolerance = ts.TiltTeds.LevelTol

                If TypeOf clIXRARIX1400Core.ScannedSensors(i).Sensor Is clIXRARIX1401AT Then
                    TiltBubbles(NumSensors - 1).SensorTypeSerial = "1401AT" & ts.BaseTeds.Serial
                Else
                    TiltBubbles(NumSensors - 1).SensorTypeSerial = "1402" & ts.BaseTeds.Serial
                End If


                ' The bubble shows the date the calibration falls due, which is the last
                ' calibration date plus the interval. For example, a calibration on 10 March with
                ' an interval of 1 shows 10 March of the following year.
                TiltBubbles(NumSensors - 1).SensorCalDate = ts.BaseTeds.CalDate.AddYears(ReasonableCalDateInterval).ToString("yyyy-MM-dd")
                ' Initial display update with index -1 and zero values, made before any reading
                ' arrives.
                TiltBubbles(NumSensors - 1).UpdateDisplay(-1, 0, 0, 0)

                ' From here on, each TiltMeasured event from this sensor reaches this bubble's
                ' UpdateDisplay. TvStopTiltMeasurement removes the same delegate.
                AddHandler ts.TiltMeasured, AddressOf TiltBubbles(NumSensors - 1).UpdateDisplay
                ' ViewPointChanged is a shared event, so this adds one more subscription per
                ' bubble. TvStopTiltMeasurement removes one per bubble, keeping the counts paired.
                ' Until then, each raise runs TiltBubbles_ViewPointChanged once per subscription.
                AddHandler fTiltBubble.ViewPointChanged, AddressOf TiltBubbles_ViewPointChanged
                ' The default position steps down per sensor. VB evaluates + before &, so for the
                ' second sensor 100 + "40" gives 140 and the default becomes "140,100". The string
                ' format is "Top,Left".
                split = GetSettingBubTopLeft(ts.BaseTeds.Location, 100 + (20 * NumSensors).ToString & ",100").Split(","c)
                TiltBubbles(NumSensors - 1).Top = Integer.Parse(split(0))
                TiltBubbles(NumSensors - 1).Left = Integer.Parse(split(1))
                ' The size string format is "Width,Height", defaulting to 300 by 300.
                split = GetSettingBubFormSize(ts.BaseTeds.Location, "300,300").Split(","c)
                TiltBubbles(NumSensors - 1).Width = Integer.Parse(split(0))
                TiltBubbles(NumSensors - 1).Height = Integer.Parse(split(1))
                TiltBubbles(NumSensors - 1).Refresh()

                'Is Calibration required? Check reasonable date?
                If ReasonableCalDateInterval > 0 Then
                    ' For example, with an interval of 2 and a last calibration three years ago,
                    ' the due date is in the past. The sensor is then listed with its last
                    ' calibration date, its type plus serial, and its location.
                    If ts.BaseTeds.CalDate.AddYears(ReasonableCalDateInterval) < Now Then
                        CalibrateSensorsList = CalibrateSensorsList & _
                                                ts.BaseTeds.CalDate.ToString("yyyy-MM-dd") & "  " & _
                                                clIXRARIX1400Core.ScannedSensors(i).Type.ToString & ts.BaseTeds.Serial & "  " & _
                                                ts.BaseTeds.Location & vbCrLf
                    End If
                End If

            End If
        Next i

        If CalibrateSensorsList <> "" Then
            MsgBox("These Sensors should be recalibrated:" & vbCrLf & vbCrLf & _
                    CalibrateSensorsList & vbCrLf & _
                    "(Date shown is date of last calibration)", MsgBoxStyle.Exclamation, _
                    "Calibration Date Warning")
        End If

        ' The CSV pass repeats the tilt filter so that each exporter records its ScannedSensors
        ' index. Files go under RootDirectory\TiltRecorder, one exporter per sensor location.
        If Settings.GetItem("TILT", "CSVRECORDER", "OFF") = "ON" Then
            'start CSV (comma separated values) recorder
            NumSensors = 0
            For i = 0 To clIXRARIX1400Core.ScannedSensors.Length - 1
                If (TypeOf clIXRARIX1400Core.ScannedSensors(i).Sensor Is clIXRARIX1401AT) Or _
                    (TypeOf clIXRARIX1400Core.ScannedSensors(i).Sensor Is clIXRARIX1402) Then
                    ts = DirectCast(clIXRARIX1400Core.ScannedSensors(i).Sensor, clIXRARIXTiltSensor)
                    NumSensors += 1
                    ReDim Preserve TiltCsvExport(NumSensors - 1)

                    TiltCsvExport(NumSensors - 1) = New clCsvTiltExport(Path.Combine(RootDirectory, "TiltRecorder"), ts.BaseTeds.Location)
                    TiltCsvExport(NumSensors - 1).SensorIndex = i
                    AddHandler ts.TiltMeasured, AddressOf TiltCsvExport(NumSensors - 1).Update
                End If
            Next i
        End If

        ' DuPos.Update is subscribed to every tilt sensor, so the server receives readings from
        ' all of them.
        If DuPos.IsTVserverRunning Then
            For i = 0 To clIXRARIX1400Core.ScannedSensors.Length - 1
                If (TypeOf clIXRARIX1400Core.ScannedSensors(i).Sensor Is clIXRARIX1401AT) Or _
                    (TypeOf clIXRARIX1400Core.ScannedSensors(i).Sensor Is clIXRARIX1402) Then
                    ts = DirectCast(clIXRARIX1400Core.ScannedSensors(i).Sensor, clIXRARIXTiltSensor)
                    AddHandler ts.TiltMeasured, AddressOf DuPos.Update
                End If
            Next i
        End If

        ' The cycles start only after every subscriber is attached, so no reading is produced
        ' before the bubbles, recorders and server are listening.
        Core.BeginTiltMeasurementCycles()
    End Sub

    ''' <summary>
    ''' Undoes TvStartTiltMeasurement. It detaches the CSV recorders, DuPos and the bubbles, stores
    ''' each bubble's position and size by sensor location, and writes them to TiltView.cfg.
    ''' </summary>
    Private Sub TvStopTiltMeasurement()
        Dim SettingName As String
        Dim s As clIXRARIXTiltSensor

        ' Sequence is important! Stops timer in CORE first!
        Core.EndTiltMeasurementCycles()

        ' CSVRECORDER is read again here. For TiltCsvExport to hold this run's exporters, the
        ' setting has to match what it was when the run started.
        If Settings.GetItem("TILT", "CSVRECORDER", "OFF") = "ON" Then
            For Each tce As clCsvTiltExport In TiltCsvExport
                s = DirectCast(clIXRARIX1400Core.ScannedSensors(tce.SensorIndex).Sensor, clIXRARIXTiltSensor)
                tce.Close()
                RemoveHandler s.TiltMeasured, AddressOf tce.Update
            Next
        End If

        If DuPos.IsTVserverRunning Then
            For i As Integer = 0 To clIXRARIX1400Core.ScannedSensors.Length - 1
                If (TypeOf clIXRARIX1400Core.ScannedSensors(i).Sensor Is clIXRARIX1401AT) Or _
                    (TypeOf clIXRARIX1400Core.ScannedSensors(i).Sensor Is clIXRARIX1402) Then
                    s = DirectCast(clIXRARIX1400Core.ScannedSensors(i).Sensor, clIXRARIXTiltSensor)
                    RemoveHandler s.TiltMeasured, AddressOf DuPos.Update
                End If
            Next i
        End If


        For Each t As fTiltBubble In TiltBubbles
            s = DirectCast(clIXRARIX1400Core.ScannedSensors(t.SensorIndex).Sensor, clIXRARIXTiltSensor)
            RemoveHandler s.TiltMeasured, AddressOf t.UpdateDisplay
            RemoveHandler fTiltBubble.ViewPointChanged, AddressOf TiltBubbles_ViewPointChanged

            ' Position and size are saved as "Top,Left" and "Width,Height", the same order
            ' TvStartTiltMeasurement parses. Sensors that share a location share one entry, and
            ' the last bubble processed wins.
            SettingName = t.Top.ToString & "," & t.Left.ToString
            If BubbleTopLeftDictionary.ContainsKey(s.BaseTeds.Location) = True Then
                BubbleTopLeftDictionary.Item(s.BaseTeds.Location) = SettingName
            Else
                BubbleTopLeftDictionary.Add(s.BaseTeds.Location, SettingName)
            End If

            SettingName = t.Width.ToString & "," & t.Height.ToString
            If BubbleFormSizeDictionary.ContainsKey(s.BaseTeds.Location) = True Then
                BubbleFormSizeDictionary.Item(s.BaseTeds.Location) = SettingName
            Else
                BubbleFormSizeDictionary.Add(s.BaseTeds.Location, SettingName)
            End If

            t.Close()
        Next
        ' The whole cfg file is rewritten from the dictionaries on every stop.
        SaveConfigDictionaries() ' write dictionaries to cfg file
        ' Also releases the toolbar button when the stop comes from SensorList_Click rather than
        ' from the button itself.
        ToolBar1.Buttons.Item(0).Pushed = False

    End Sub

    ''' <summary>
    ''' Belt counterpart of TvStartTiltMeasurement. It creates one scale form per 1403, positions it
    ''' from the BELTTOPLEFT section of Settings, issues the calibration warning and starts the belt
    ''' cycles.
    ''' </summary>
    Private Sub TvStartBeltMeasurement()
        Dim i, NumSensors As Integer
        Dim BeltSensor As clIXRARIX1403
        Dim split() As String
        Dim CalibrateSensorsList As String = ""
        Dim ReasonableCalDateInterval As Integer ' yearly
        Dim CalIntervalString As String

        ' BeltTension.ini is read from the executable's directory, not from ProgramData.
        BeltLoadCells.ReadFromIni(Path.Combine(Application.StartupPath, "BeltTension.ini"))

        NumSensors = 0

        For i = 0 To clIXRARIX1400Core.ScannedSensors.Length - 1
            If TypeOf clIXRARIX1400Core.ScannedSensors(i).Sensor Is clIXRARIX1403 Then
                BeltSensor = DirectCast(clIXRARIX1400Core.ScannedSensors(i).Sensor, clIXRARIX1403)
                NumSensors += 1
                ReDim Preserve BeltTensionScales(NumSensors - 1)

                If Not BeltSensor.IsTedsValid Then
                    Me.Cursor = Cursors.WaitCursor
                    BeltSensor.ReadTedsFromSensor()
                    Me.Cursor = Cursors.Default
                End If
                ' A positive ScaleNewton in the sensor's TEDS gives the scale a factor computed
                ' from that value. Otherwise the scale is built from the load cell table.
                If BeltSensor.Teds1403.ScaleNewton > 0 Then
                    BeltTensionScales(NumSensors - 1) = New fBeltTensionScale(Me, 6400 / BeltSensor.Teds1403.ScaleNewton)
                Else
                    BeltTensionScales(NumSensors - 1) = New fBeltTensionScale(Me, BeltLoadCells)
                End If

                Me.AddOwnedForm(BeltTensionScales(NumSensors - 1))
                BeltTensionScales(NumSensors - 1).Show()
                BeltTensionScales(NumSensors - 1).Refresh()
                ' SensorIndex links the form back to ScannedSensors for TvStopBeltMeasurement.
                BeltTensionScales(NumSensors - 1).SensorIndex = i
                BeltTensionScales(NumSensors - 1).LocationString = BeltSensor.BaseTeds.Location
                BeltTensionScales(NumSensors - 1).UpdateDisplay(0, 0)

                BeltTensionScales(NumSensors - 1).BigDigitsVisible = True
                ' The form's UpdateDisplay receives each MeasurementResult until
                ' TvStopBeltMeasurement removes it.
                AddHandler BeltSensor.MeasurementResult, AddressOf BeltTensionScales(NumSensors - 1).UpdateDisplay
                ' Uses the same "Top,Left" format as the bubbles, but the value is kept in
                ' Settings under BELTTOPLEFT, keyed by location, rather than in TiltView.cfg.
                split = Settings.GetItem("BELTTOPLEFT", BeltSensor.BaseTeds.Location, "100,100").Split(","c)
                BeltTensionScales(NumSensors - 1).Top = Integer.Parse(split(0))
                BeltTensionScales(NumSensors - 1).Left = Integer.Parse(split(1))
                BeltTensionScales(NumSensors - 1).Refresh()
                'Is Calibration required? Check reasonable date?

                CalIntervalString = ""
                ReasonableCalDateInterval = 1 ' default
                ' Same rule as the tilt warning: only "0", "1" and "2" change the 1-year default.
                CalIntervalString = Settings.GetItem("BELTTENSION", "CALWARNINTERVAL", "1")
                If CalIntervalString = "0" Then ReasonableCalDateInterval = 0
                If CalIntervalString = "1" Then ReasonableCalDateInterval = 1
                If CalIntervalString = "2" Then ReasonableCalDateInterval = 2

                If ReasonableCalDateInterval > 0 Then
                    If BeltSensor.BaseTeds.CalDate.AddYears(ReasonableCalDateInterval) < Now Then
                        CalibrateSensorsList = CalibrateSensorsList & _
                                                BeltSensor.BaseTeds.CalDate.ToString("yyyy-MM-dd") & "  " & _
                                                clIXRARIX1400Core.ScannedSensors(i).Type.ToString & BeltSensor.BaseTeds.Serial & "  " & _
                                                BeltSensor.BaseTeds.Location & vbCrLf
                    End If
                End If
            End If
        Next i

        If CalibrateSensorsList <> "" Then
            MsgBox("These Sensors should be recalibrated:" & vbCrLf & vbCrLf & _
                    CalibrateSensorsList & vbCrLf & _
                    "(Date shown is date of last calibration)", MsgBoxStyle.Exclamation, _
                    "Calibration Date Warning")
        End If
        Core.BeginBeltMeasurementCycles()
    End Sub


    Private Sub TvStopBeltMeasurement()
        Dim SettingName As String
        Dim s As clIXRARIX1403
        ' The cycles are ended before the handlers are removed and the forms closed.
        Core.EndBeltMeasurementCycles()

        For Each t As fBeltTensionScale In BeltTensionScales
            s = DirectCast(clIXRARIX1400Core.ScannedSensors(t.SensorIndex).Sensor, clIXRARIX1403)
            RemoveHandler s.MeasurementResult, AddressOf t.UpdateDisplay

            SettingName = t.Top.ToString & "," & t.Left.ToString
            ' Written to Settings only. TvStartBeltMeasurement reads it back from the same object.
            Settings.PutItem("BELTTOPLEFT", s.BaseTeds.Location, SettingName)


            t.Close()
        Next
        ToolBar1.Buttons.Item(3).Pushed = False

    End Sub

    ''' <summary>
    ''' A click on a listed sensor while Idle opens that sensor's setup dialog. If Core still
    ''' reports a running tilt measurement, that measurement is stopped first.
    ''' </summary>
    Private Sub SensorList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.Click
        If ListView1 Is Nothing Then Return
        If ListView1.SelectedItems Is Nothing Then Return
        If ListView1.SelectedItems.Count <= 0 Then Return

        If TiltViewStatus = eTiltViewStatus.Idle Then
            If ListView1.SelectedItems.Item(0) IsNot Nothing Then

                If Core.TvStatus = clIXRARIX1400Core.eTvStatus.TiltMeasure Then
                    TvStopTiltMeasurement()
                End If
                ' The list row index is used as the ScannedSensors index. This holds because
                ' SensorScanProgress adds one row per sensor in index order.
                EditTedsRequest(ListView1.SelectedIndices.Item(0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' A mouse press below the listed items, or on any index beyond the sensor count, triggers a
    ''' rescan. For example, with 3 sensors a press on empty space finds no item, so ListIndex is
    ''' 99, and 99 &gt; 2 rescans. With 0 sensors, any press rescans.
    ''' </summary>
    Private Sub ListView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseDown
        Dim ListIndex As Integer
        Dim aListItem As ListViewItem

        If TiltViewStatus <> eTiltViewStatus.Idle Then
            Return
        End If

        ' Preset to the sensor count so that, if GetItemAt throws, the index still triggers a
        ' rescan.
        ListIndex = clIXRARIX1400Core.NumSensors.Total
        Try
            aListItem = ListView1.GetItemAt(e.X, e.Y)
            If (aListItem IsNot Nothing) Then
                ListIndex = aListItem.Index
            Else
                ListIndex = 99
            End If
        Catch ex As Exception

        End Try

        If ListIndex > (clIXRARIX1400Core.NumSensors.Total - 1) Then ' refresch if clicked on unlisted entries
            TvScanSensors()
            Return
        End If
    End Sub

    ''' <summary>
    ''' Returns False for an empty firmware revision. Otherwise it returns the negation of
    ''' IsFirmwareLater(Revision, FirmwareRevision). SensorScanProgress marks a sensor as outdated
    ''' when this returns True.
    ''' </summary>
    Private Function CheckOutdated(ByVal Sensor As clIXRARIX1400Sensor) As Boolean

        If Sensor.FirmwareRevision = "" Then
            Return False
        End If

        If clIXRARIX1400Core.IsFirmwareLater(Revision, Sensor.FirmwareRevision) Then
            Return False
        Else
            Return True
        End If

    End Function

    ' Called from core after IsPresent method
    Public Sub SensorScanProgress(ByVal SensorIndex As Integer) Handles Core.SensorScanProgress
        Dim IsOutdated As Boolean ' True if firmware has later version

        ' Every callback advances the bar, including ones with a negative index, which add no row.
        ProgressBar1.Value += 1
        If SensorIndex >= 0 Then
            ' A five-character serial with a leading zero is shown without that zero, so "01234"
            ' appears as "1234". All other serials are shown unchanged.
            If clIXRARIX1400Core.ScannedSensors(SensorIndex).Serial.Length = 5 Then
                If clIXRARIX1400Core.ScannedSensors(SensorIndex).Serial.StartsWith("0") Then
                    ListView1.Items.Add(clIXRARIX1400Core.ScannedSensors(SensorIndex).Serial.Substring(1))
                Else
                    ListView1.Items.Add(clIXRARIX1400Core.ScannedSensors(SensorIndex).Serial)
                End If
            Else
                ListView1.Items.Add(clIXRARIX1400Core.ScannedSensors(SensorIndex).Serial)
            End If

            ' Image 0 marks a current 1402 or 1404, and image 1 an outdated one, which also gets a
            ' yellow serial cell. Image 2 marks the older 1401 types, which also set the oldtimer
            ' warning. A 1403 or unknown sensor gets no image index here.
            Select Case clIXRARIX1400Core.ScannedSensors(SensorIndex).Type
                Case clIXRARIX1400Core.eSensorTypes.IXRARIX1401AT
                    ' Items(SensorIndex) assumes the row just added carries the sensor's index. So
                    ' after ListView1 is cleared, callbacks must arrive for 0, 1, 2 and so on, in
                    ' order.
                    ListView1.Items(SensorIndex).SubItems.Add("Tilt")
                    ListView1.Items(SensorIndex).ImageIndex = 2
                    MustShowOldtimerWarning = True
                Case clIXRARIX1400Core.eSensorTypes.IXRARIX1402
                    ListView1.Items(SensorIndex).SubItems.Add("Tilt")
                    IsOutdated = CheckOutdated(clIXRARIX1400Core.ScannedSensors(SensorIndex).Sensor)
                    If IsOutdated Then ' Sensor firmware less then TiltView SW: show Warning
                        ListView1.Items(SensorIndex).SubItems(0).BackColor = Color.LightYellow
                        ListView1.Items(SensorIndex).ImageIndex = 1
                        MustShowOutdateWarning = True
                    Else
                        ListView1.Items(SensorIndex).ImageIndex = 0
                    End If
                Case clIXRARIX1400Core.eSensorTypes.IXRARIX1401T
                    ListView1.Items(SensorIndex).SubItems.Add("Tilt")
                    ListView1.Items(SensorIndex).ImageIndex = 2
                    MustShowOldtimerWarning = True
                Case clIXRARIX1400Core.eSensorTypes.IXRARIX1401H
                    ListView1.Items(SensorIndex).SubItems.Add("Temp/Humi")
                    ListView1.Items(SensorIndex).ImageIndex = 2
                    MustShowOldtimerWarning = True
                Case clIXRARIX1400Core.eSensorTypes.IXRARIX1404
                    ListView1.Items(SensorIndex).SubItems.Add("Temp/Humi")
                    IsOutdated = CheckOutdated(clIXRARIX1400Core.ScannedSensors(SensorIndex).Sensor)
                    If IsOutdated Then ' Sensor firmware less then TiltView SW: show Warning
                        ListView1.Items(SensorIndex).SubItems(0).BackColor = Color.LightYellow
                        ListView1.Items(SensorIndex).ImageIndex = 1
                        MustShowOutdateWarning = True
                    Else
                        ListView1.Items(SensorIndex).ImageIndex = 0
                    End If
                Case clIXRARIX1400Core.eSensorTypes.IXRARIX1403
                    ListView1.Items(SensorIndex).SubItems.Add("Belt")
                Case clIXRARIX1400Core.eSensorTypes.Unknown
                    ListView1.Items(SensorIndex).SubItems.Add("unknown")
            End Select

            ListView1.Refresh()
        End If

    End Sub


    ' Either request by double clicking entries in ListView1, or by checking the sensors at startup
    Public Sub EditTedsRequest(ByVal idx As Int32)

        ' Opens the setup dialog that matches the sensor's type. A type with no branch, such as
        ' Unknown, opens nothing. idx must be a valid ScannedSensors index.
        If clIXRARIX1400Core.NumSensors.Total = 0 Then
            Return
        End If

        If clIXRARIX1400Core.ScannedSensors(idx).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1401AT Then
            TiltSetupDialog.ShowDialog(Me, DirectCast(clIXRARIX1400Core.ScannedSensors(idx).Sensor, clIXRARIXTiltSensor))
        ElseIf clIXRARIX1400Core.ScannedSensors(idx).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1402 Then
            TiltSetupDialog.ShowDialog(Me, DirectCast(clIXRARIX1400Core.ScannedSensors(idx).Sensor, clIXRARIXTiltSensor))
        ElseIf clIXRARIX1400Core.ScannedSensors(idx).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1401H Then
            LoggerSetupDialog.ShowDialog(Me, DirectCast(clIXRARIX1400Core.ScannedSensors(idx).Sensor, clIXRARIX1401H))
        ElseIf clIXRARIX1400Core.ScannedSensors(idx).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1404 Then
            Logger1404SetupDialog.ShowDialog(Me, DirectCast(clIXRARIX1400Core.ScannedSensors(idx).Sensor, clIXRARIX1404))
        ElseIf clIXRARIX1400Core.ScannedSensors(idx).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1403 Then
            BeltSetupDialog.ShowDialog(Me, DirectCast(clIXRARIX1400Core.ScannedSensors(idx).Sensor, clIXRARIX1403))
        End If

    End Sub

    ''' <summary>
    ''' Only a non-empty error text is shown. Readings without errors leave the status bar
    ''' unchanged.
    ''' </summary>
    Public Sub IXRARIX1401ATMeasurementTaken(ByVal idx As Int32, ByVal tx As Single, ByVal ty As Single, ByVal tc As Single, ByVal errs As String)
        If errs = "" Then
            Return
        End If

        StatusBar1.Panels.Item(0).Text = "Error: " & errs

    End Sub

    ''' <summary>
    ''' Same as above, for any sensor object. The type test does not change the result.
    ''' </summary>
    Public Sub TiltMeasurementTaken(ByVal Sensor As Object, ByVal idx As Int32, ByVal tx As Single, ByVal ty As Single, ByVal tc As Single, ByVal errs As String)
        If TypeOf Sensor Is clIXRARIX1401AT Then
        End If

        If errs = "" Then
            Return
        End If

        StatusBar1.Panels.Item(0).Text = "Error: " & errs

    End Sub

    Private WithEvents WasteTimer As New System.Windows.Forms.Timer
    Private WasteCompleted As Boolean
    ''' <summary>
    ''' Waits about ms milliseconds while keeping the UI responsive. The loop pumps messages and
    ''' sleeps 50 ms at a time until the timer's first tick sets WasteCompleted, so the wait can
    ''' overrun by up to one sleep. A Timer needs a positive Interval.
    ''' </summary>
    Private Sub WasteTime(ByVal ms As Int32)
        WasteTimer.Interval = ms
        WasteCompleted = False
        WasteTimer.Start()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop While WasteCompleted = False
    End Sub

    ''' <summary>
    ''' Stopping the timer first makes the tick count only once per WasteTime call.
    ''' </summary>
    Private Sub WasteTimerTick(ByVal myObject As Object, ByVal myEventArgs As System.EventArgs) Handles WasteTimer.Tick
        WasteTimer.Stop()
        WasteCompleted = True
    End Sub

    ''' <summary>
    ''' Applies one bubble's driver-side view choice to every bubble of the current run.
    ''' </summary>
    Private Sub TiltBubbles_ViewPointChanged(ByVal IsViewFromDriverside As Boolean)
        Dim i As Integer

        For i = 0 To TiltBubbles.Length - 1
            TiltBubbles(i).IsViewFromDriverside = IsViewFromDriverside
        Next i
    End Sub

    ''' <summary>
    ''' Reads one measurement from the first scanned sensor when it is a 1401H or a 1404.
    ''' ScannedSensors must hold at least one entry.
    ''' </summary>
    Private Sub StatusBar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim l1 As clIXRARIX1401H
        Dim l2 As clIXRARIX1404

        If clIXRARIX1400Core.ScannedSensors(0).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1401H Then
            l1 = DirectCast(clIXRARIX1400Core.ScannedSensors(0).Sensor, clIXRARIX1401H)
            Dim test() As Single
            test = DirectCast(clIXRARIX1400Core.ScannedSensors(0).Sensor, clIXRARIXLogger).ReadMeasurement(clIXRARIXLogger.eLogSensor.Temp Or clIXRARIXLogger.eLogSensor.Humi)
        ElseIf clIXRARIX1400Core.ScannedSensors(0).Type = clIXRARIX1400Core.eSensorTypes.IXRARIX1404 Then
            l2 = DirectCast(clIXRARIX1400Core.ScannedSensors(0).Sensor, clIXRARIX1404)
            ' If LogSensors shares any bit with All, temperature, humidity and pressure are read.
            ' Otherwise only temperature is read.
            If (l2.LoggerTeds.LogSensors And clIXRARIXLogger.eLogSensor.All) Then
                Dim test() As Single = DirectCast(clIXRARIX1400Core.ScannedSensors(0).Sensor, clIXRARIXLogger).ReadMeasurement(clIXRARIXLogger.eLogSensor.Temp Or clIXRARIXLogger.eLogSensor.Humi Or clIXRARIXLogger.eLogSensor.Press)
            Else
                Dim test() As Single = DirectCast(clIXRARIX1400Core.ScannedSensors(0).Sensor, clIXRARIXLogger).ReadMeasurement(clIXRARIXLogger.eLogSensor.Temp)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each bus-line button sets Bif.BusLine and clears the list, because the listed sensors came
    ''' from the previous line. A new scan is needed to fill the list again.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        Bif.BusLine = 1
        ListView1.Items.Clear()
    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        Bif.BusLine = 2
        ListView1.Items.Clear()
    End Sub

    Private Sub RadioButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.CheckedChanged
        Bif.BusLine = 3
        ListView1.Items.Clear()
    End Sub

    Private Sub RadioButton4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton4.CheckedChanged
        Bif.BusLine = 4
        ListView1.Items.Clear()
    End Sub

    Private Sub ListView1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.MouseHover
        ' The outdated-firmware tip takes precedence. The oldtimer tip shows only when the last
        ' scan found no outdated sensor. Either tip stays for 4 seconds, placed 20 right and 80 up
        ' from the list's corner.
        If MustShowOutdateWarning Then
            ToolTip1.ToolTipTitle = "TiltView " & Revision & " is outdated."
            ToolTip1.Show("", ListView1, 0)
            ToolTip1.Show("Please check for an up to date version" & vbCrLf & _
            "at www.sensorvendor.example.", ListView1, 20, -80, 4000)
        ElseIf MustShowOldtimerWarning Then
            ToolTip1.ToolTipTitle = "Sensor is an oldtimer."
            ToolTip1.Show("", ListView1, 0)
            ToolTip1.Show("Support for oldtimer sensors is limited" & vbCrLf & _
            "and may end in future versions of TiltView.", ListView1, 20, -80, 4000)
        End If

    End Sub

    Private Sub fTVmain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Alt+M or Alt+Down minimizes the window. KeyPreview, set in TV_Load, lets the form see
        ' these keys before the focused control does.
        If (e.KeyCode = System.Windows.Forms.Keys.M OrElse e.KeyCode = System.Windows.Forms.Keys.Down) AndAlso e.Alt Then
            Me.WindowState = FormWindowState.Minimized
        End If
    End Sub
    Private Sub fSplash_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Splash.KeyDown
        ' Each key press flips SplashHold, so one press holds the splash open and a second press
        ' releases it.
        SplashHold = Not SplashHold
    End Sub
    Private Sub AboutLinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        Dim mailToLink As String
        Dim mailMsg As String

        ' %0D%0A is the URL-encoded CR LF that makes line breaks in the mailto body. The vbCrLf
        ' after each one also ends up inside the link text.
        mailMsg = "Hello IXRARIX-Team,%0D%0A" & vbCrLf & _
                          "I have questions/suggestions:%0D%0A" & vbCrLf & _
                          "%0D%0A" & vbCrLf & _
                          "Revision: " & Revision & "%0D%0A" & vbCrLf

        ' The license parts come from the options dialog text boxes, which are filled when the
        ' options dialog is opened from the toolbar.
        mailMsg &= "License first part: " & OptionsDialog.TextBox9.Text & "%0D%0A" & vbCrLf & _
                   "License last part: " & OptionsDialog.TextBox10.Text & "%0D%0A" & vbCrLf

        ' Process.Start hands the mailto link to the system's default mail handler.
        mailToLink = ("mailto: service@sensorvendor.example ?subject=TiltView &body=" & mailMsg)
        Process.Start(mailToLink)
    End Sub
    Private Sub PromptLinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        Dim mailToLink As String
        Dim mailMsg As String

        mailMsg = "Hello IXRARIX-Team,%0D%0A" & vbCrLf & _
                          "Please provide a license code.%0D%0A" & vbCrLf & _
                          "Purchasing details: <tbd by customer>%0D%0A" & vbCrLf & _
                          "%0D%0A" & vbCrLf & _
                          "Revision: " & Revision & "%0D%0A" & vbCrLf

        ' Takes the lock shown in the two text boxes of the license prompt.
        mailMsg &= "License first part: " & License.TextBox5.Text & "-" & License.TextBox6.Text & "%0D%0A" & vbCrLf

        mailToLink = ("mailto: service@sensorvendor.example ?subject=TiltView License &body=" & mailMsg)
        Process.Start(mailToLink)
    End Sub
    ''' <summary>
    ''' s is the request text, and l1 and l2 are the old lock and key. t holds the hex ticks of the
    ''' registry key's last write, and newl1 is the lock for the current product string.
    ''' </summary>
    Private Sub SendUpgradeMail(ByVal s As String, ByVal l1 As String, ByVal l2 As String, ByVal t As String, ByVal newl1 As String)
        Dim mailToLink As String
        Dim mailMsg As String

        mailMsg = "Hello IXRARIX-Team,%0D%0A" & vbCrLf & s & "%0D%0A" & vbCrLf & _
                          "%0D%0A" & vbCrLf & _
                          "Revision: " & Revision & "%0D%0A" & vbCrLf
        mailMsg &= "Old license first part: " & l1 & "%0D%0A" & vbCrLf & _
                   "Old license last part: " & l2 & " - " & t & "%0D%0A" & vbCrLf
        mailMsg &= "New license first part: " & newl1 & "%0D%0A" & vbCrLf
        mailToLink = ("mailto: service@sensorvendor.example ?subject=TiltView License &body=" & mailMsg)
        ' The same body is also placed on the clipboard before the mail window opens.
        Clipboard.SetText(mailMsg)
        Process.Start(mailToLink)
    End Sub

    ''' <summary>
    ''' Returns True only when both the ProgramData TiltView directory and the TiltView.ini inside
    ''' it exist.
    ''' </summary>
    Private Function IsIniRelocated() As Boolean
        Dim DirExists As Boolean = False
        Dim FileExists As Boolean = False

        Dim PathString As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRARIX", "TiltView")

        DirExists = My.Computer.FileSystem.DirectoryExists(PathString)

        If DirExists Then
            FileExists = My.Computer.FileSystem.FileExists(Path.Combine(PathString, "TiltView.ini"))
        End If

        If DirExists AndAlso FileExists Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Moves settings from an INI beside the executable into ProgramData. The bubble layout
    ''' sections go to TiltView.cfg, and the rest of the file is moved if any section remains. In
    ''' every other case a default INI is written there. If the INI is already relocated, nothing is
    ''' done.
    ''' </summary>
    Private Sub IniRelocation()
        If IsIniRelocated() Then
            Exit Sub
        End If
        ProgramDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRARIX", "TiltView")

        ' The ProgramData directory is expected to exist from installation or from
        ' InstallLicenseAsAdmin. Without it, the program ends.
        If Not My.Computer.FileSystem.DirectoryExists(ProgramDataPath) Then
            MsgBox("Directory" & ProgramDataPath & vbCrLf & _
                   "does not exist. It is normally created" & vbCrLf & _
                   "during a proper installation. App ends." & vbCrLf, MsgBoxStyle.Critical, "Setup Error")
            End
        End If

        'There may be an existing INI still in the app root directory.
        If My.Computer.FileSystem.FileExists(Path.Combine(Application.StartupPath, "TiltView.ini")) Then
            Try
                Dim ReadIni As New clSettings(clSettings.eStorageMethod.INI, Path.Combine(Application.StartupPath, "TiltView.ini"))
                ReadIni.Load()
                ' When a section repeats a key, the first occurrence wins.
                BubbleTopLeftDictionary.Clear()
                Dim tsBubTopLeft As clSettings.tSection = ReadIni.GetSection("BUBTOPLEFT")
                Dim ic As Integer
                For ic = 0 To tsBubTopLeft.ItemCount - 1
                    If BubbleTopLeftDictionary.ContainsKey(tsBubTopLeft.Item(ic).Key) = False Then
                        BubbleTopLeftDictionary.Add(tsBubTopLeft.Item(ic).Key, tsBubTopLeft.Item(ic).Value)
                    End If
                Next

                BubbleFormSizeDictionary.Clear()
                Dim tsFormSize As clSettings.tSection = ReadIni.GetSection("BUBFORMSIZE")
                For ic = 0 To tsFormSize.ItemCount - 1
                    If BubbleFormSizeDictionary.ContainsKey(tsFormSize.Item(ic).Key) = False Then
                        BubbleFormSizeDictionary.Add(tsFormSize.Item(ic).Key, tsFormSize.Item(ic).Value)
                    End If
                Next
                ' The layout is written to TiltView.cfg first. Then the sections are removed and
                ' the stripped INI is saved, so the file is moved without them.
                SaveConfigDictionaries()
                ReadIni.RemoveSection("BUBTOPLEFT")
                ReadIni.RemoveSection("BUBFORMSIZE")
                ReadIni.Save()

                'Relocate File, if containing settings
                If ReadIni.SectionCount > 0 Then
                    ' SectionCount is taken after the removal. Only a file with other sections
                    ' left is moved. Otherwise a default INI is created and the old file is
                    ' deleted.
                    My.Computer.FileSystem.MoveFile(Path.Combine(Application.StartupPath, "TiltView.ini"), Path.Combine(ProgramDataPath, "TiltView.ini"))
                    MsgBox("INI file was relocated successfully to the" & vbCrLf & _
                           "ProgramData directory as required by Microsoft standards." & vbCrLf, MsgBoxStyle.Information, "Success")
                Else ' file seems to be empty
                    CreateDefaultIni(Path.Combine(ProgramDataPath, "TiltView.ini"))
                    My.Computer.FileSystem.DeleteFile(Path.Combine(Application.StartupPath, "TiltView.ini"))
                    MsgBox("Empty INI file detected. A new default INI file was created in the" & vbCrLf & _
                           "ProgramData directory as required by Microsoft standards." & vbCrLf, MsgBoxStyle.Information, "Information")
                End If
            Catch ex As Exception
                ' Any failure in the steps above ends with a default INI written to ProgramData,
                ' replacing any file already at that path.
                CreateDefaultIni(Path.Combine(ProgramDataPath, "TiltView.ini"))
                MsgBox("The INI file " & Path.Combine(Application.StartupPath, "TiltView.ini") & vbCrLf & _
                       "could not be relocated: " & ex.Message & vbCrLf & _
                       "A new default INI file was created in the ProgramData directory." & vbCrLf, MsgBoxStyle.Exclamation, "Error")
            End Try
        Else ' File does not exist in any case. Create default.
            CreateDefaultIni(Path.Combine(ProgramDataPath, "TiltView.ini"))
        End If

    End Sub
    ''' <summary>
    ''' StreamWriter(PathName) creates the file or overwrites an existing one. Each
    ''' WriteLine(vbCrLf) writes two line breaks, leaving a blank line between sections. The section
    ''' and key names must match those read elsewhere, such as BUSIF PORT and TILT CALWARNINTERVAL.
    ''' </summary>
    Private Sub CreateDefaultIni(ByVal PathName As String)
        Dim DefStreamWriter As New StreamWriter(PathName)
        DefStreamWriter.WriteLine("[TILTVIEW]")
        DefStreamWriter.WriteLine("TESTTEMPLATE=TEST")
        DefStreamWriter.WriteLine("ROOTDIR=C:\TiltViewData")
        DefStreamWriter.WriteLine("DEBUGWINDOW=OFF")
        DefStreamWriter.WriteLine(vbCrLf)
        DefStreamWriter.WriteLine("[SITELICENSE]")
        DefStreamWriter.WriteLine("COMPANYNAME=IXRARIX")
        DefStreamWriter.WriteLine("SITELOCATION=SPRINGFIELD")
        DefStreamWriter.WriteLine("LICENSEKEY=X")
        DefStreamWriter.WriteLine(vbCrLf)
        DefStreamWriter.WriteLine("[BUSIF]")
        DefStreamWriter.WriteLine("PORT=HID")
        DefStreamWriter.WriteLine("BUSSCANMAX=6")
        DefStreamWriter.WriteLine(vbCrLf)
        DefStreamWriter.WriteLine("[TILT]")
        DefStreamWriter.WriteLine("CSVRECORDER=OFF")
        DefStreamWriter.WriteLine("CALWARNINTERVAL=3")
        DefStreamWriter.WriteLine(vbCrLf)
        DefStreamWriter.WriteLine("[TEMP/HUMI]")
        DefStreamWriter.WriteLine("QUICKLOOK=ON")
        DefStreamWriter.WriteLine("DEFAULTREADTIME=4 h")
        DefStreamWriter.WriteLine(vbCrLf)
        DefStreamWriter.WriteLine("[FTPEXPORT]")
        DefStreamWriter.WriteLine("HOST=192.168.1.36")
        DefStreamWriter.WriteLine("USER=Jordan")
        DefStreamWriter.WriteLine("PASSWORD=7")
        DefStreamWriter.WriteLine("BASEDIR=divaqui")
        DefStreamWriter.WriteLine("DIRPOSTFIX=0A")
        DefStreamWriter.WriteLine(vbCrLf)
        DefStreamWriter.WriteLine("[DUPOS]")
        DefStreamWriter.WriteLine("SERVER=OFF")
        DefStreamWriter.WriteLine(vbCrLf)
        DefStreamWriter.WriteLine("[BUBBLE]")
        DefStreamWriter.WriteLine("BIGLOCATION=ON")
        DefStreamWriter.WriteLine("USERSTRING=ON")
        DefStreamWriter.WriteLine("BIGDIGITS=ON")
        DefStreamWriter.WriteLine("STATUSBAR=ON")
        DefStreamWriter.WriteLine("ROUNDSTYLE=0.1")
        DefStreamWriter.WriteLine(vbCrLf)

        DefStreamWriter.Close()
    End Sub


    ''' <summary>
    ''' Overwrites TiltView.cfg in ProgramData with two sections. Each section has one "key=value"
    ''' line per dictionary entry, in the dictionary's enumeration order.
    ''' ReadSettingsFillDictionaries parses the same format.
    ''' </summary>
    Private Sub SaveConfigDictionaries()
        Dim WritePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRARIX", "TiltView", "TiltView.cfg")
        Dim FileToWrite As New StreamWriter(WritePath, False)
        FileToWrite.WriteLine(vbCrLf)

        FileToWrite.WriteLine("[BUBTOPLEFT]")
        For Each KeyVal As KeyValuePair(Of String, String) In BubbleTopLeftDictionary
            FileToWrite.WriteLine(KeyVal.Key & "=" & KeyVal.Value)
        Next
        FileToWrite.WriteLine(vbCrLf)

        FileToWrite.WriteLine("[BUBFORMSIZE]")
        For Each KeyVal As KeyValuePair(Of String, String) In BubbleFormSizeDictionary
            FileToWrite.WriteLine(KeyVal.Key & "=" & KeyVal.Value)
        Next

        FileToWrite.Close()
    End Sub
    ''' <summary>
    ''' Falls back to DefaultString when no layout is stored for that location.
    ''' </summary>
    Private Function GetSettingBubTopLeft(ByVal BubbleName As String, ByVal DefaultString As String) As String
        If BubbleTopLeftDictionary.ContainsKey(BubbleName) = True Then
            Return BubbleTopLeftDictionary(BubbleName)
        Else
            Return DefaultString
        End If
    End Function
    ''' <summary>
    ''' Same lookup as GetSettingBubTopLeft, for the "Width,Height" size string.
    ''' </summary>
    Private Function GetSettingBubFormSize(ByVal BubbleName As String, ByVal DefaultString As String) As String
        If BubbleFormSizeDictionary.ContainsKey(BubbleName) = True Then
            Return BubbleFormSizeDictionary(BubbleName)
        Else
            Return DefaultString
        End If
    End Function
    ' Settings are read from file only once at program start
    Private Sub ReadSettingsFillDictionaries()
        ' Parses TiltView.cfg. A "[name]" line sets the current section, and lines starting with
        ' ";" or lacking "=" are skipped. Only BUBTOPLEFT and BUBFORMSIZE entries are kept.
        Dim strLine, key, value, CurrentSection As String
        Dim SignIdx As Integer
        Dim ReadStream As StreamReader = Nothing
        Dim PathName As String

        CurrentSection = ""

        BubbleTopLeftDictionary.Clear()
        BubbleFormSizeDictionary.Clear()


        Try
            PathName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IXRARIX", "TiltView", "TiltView.cfg")

            ' A missing or unreadable file leaves both dictionaries empty, so every bubble uses
            ' its default position and size.
            ReadStream = New StreamReader(PathName)
        Catch ex As Exception
            ' Normally: File not found; we can handle this like an empty file.
            Return
        End Try

        Do
            strLine = ReadStream.ReadLine
            If strLine Is Nothing Then Exit Do
            ' Empty lines are skipped.
            If strLine.Length < 1 Then Continue Do
            If strLine(0) = "[" Then ' Extract name of section
                SignIdx = strLine.IndexOf("]")
                ' The section name is the text between "[" and the first "]".
                CurrentSection = strLine.Substring(1, SignIdx - 1)
                Continue Do
            End If
            If strLine.StartsWith(";") Then ' comment
                Continue Do
            End If
            SignIdx = strLine.IndexOf("=")
            If SignIdx < 0 Then ' missing assignment 
                Continue Do
            End If
            ' Only leading spaces of the key and trailing spaces of the value are removed. For
            ' example, "  Front = 140,100 " gives the key "Front " and the value " 140,100".
            key = strLine.Substring(0, SignIdx)
            key = key.TrimStart(" "c)
            value = strLine.Substring(SignIdx + 1)
            value = value.TrimEnd(" "c)

            If CurrentSection = "BUBTOPLEFT" Then
                ' A key that appears twice keeps its first value.
                If BubbleTopLeftDictionary.ContainsKey(key) = False Then
                    BubbleTopLeftDictionary.Add(key, value)
                End If
            ElseIf CurrentSection = "BUBFORMSIZE" Then
                If BubbleFormSizeDictionary.ContainsKey(key) = False Then
                    BubbleFormSizeDictionary.Add(key, value)
                End If
            Else
                ' Ignore unsupported section(s)
            End If
        Loop

        ReadStream.Close()
    End Sub


End Class

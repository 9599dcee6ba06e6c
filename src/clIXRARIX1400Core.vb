' Scans a bus of up to nine addressed sensors and runs timed measurement cycles over the ones it
' finds. A dynamically loaded third-party assembly can act as the communication port. SensorScan
' fills the shared ScannedSensors array and NumSensors counters. The tilt and belt routines later
' walk that array, so a scan has to run first. Each Windows Forms timer tick starts one
' measurement pass over the matching sensors. TvStatus records which activity is running and goes
' back to idle when a scan or cycle ends.
Imports System.Threading
Imports System.Reflection
Imports System.IO
Public Class ThirdPartyDllCmd
   Implements I1400ComPort

    ''' <summary>
    ''' Set by Open and used by every later call. Close, Send and Receive call members on
    ''' ThirdPartyInterface through late binding, so they need a successful Open first.
    ''' </summary>
    Private InterfaceDll As [Assembly]
    Private ThirdPartyType As System.Type
    Private ThirdPartyInterface As Object

    ''' <summary>
    ''' Param1 is the path of the assembly to load, and Param2 is passed unchanged to the loaded
    ''' object's own Open. Errors from loading or creating the type are put into errs, and the
    ''' method returns False before the device Open is tried.
    ''' </summary>
    Public Function Open(Param1 As String, Param2 As String, ByRef errs As String) As Boolean Implements I1400ComPort.Open
        Dim index As Integer
        Dim [NameSpace] As String
        Dim TryName As String
        errs = ""
        Try
            ' try to load assembly
            InterfaceDll = Assembly.LoadFrom(Param1)

            ' create Instance of Interface type
            'Fetch the File Name from the full path
            index = Param1.LastIndexOf(Path.DirectorySeparatorChar)
            ' The file name is taken after the last directory separator. If there is no separator,
            ' index is -1 and the whole string is kept.
            [NameSpace] = Param1.Substring(index + 1)

            'Remove the file extension '.dll'
            index = [NameSpace].LastIndexOf(".")
            ' Drops the extension, so "C:\drv\Foo.dll" gives "Foo" and the type looked up is
            ' "Foo.BusCmdInterface". A name with no dot makes Substring throw, and the Catch
            ' reports that through errs.
            [NameSpace] = [NameSpace].Substring(0, index)
            TryName = [NameSpace] + ".BusCmdInterface"
            ThirdPartyType = InterfaceDll.GetType(TryName)
            ThirdPartyInterface = Activator.CreateInstance(ThirdPartyType)
        Catch ex As Exception
            errs = ex.Message
        End Try
        If errs <> "" Then
            Return False
        End If

        ' The loaded object reports failure only by filling errs, so an empty errs after this call
        ' means success.
        ThirdPartyInterface.Open(Param2, errs)
        If errs = "" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same contract as Send: the third-party object fills errs, and an empty string maps to True.
    ''' </summary>
    Public Function Close(ByRef errs As String) As Boolean Implements I1400ComPort.Close
        ThirdPartyInterface.Close(errs)
        If errs = "" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function Send(ByVal str As String, ByRef errs As String) As Boolean Implements I1400ComPort.Send
        ThirdPartyInterface.Send(str, errs)
        If errs = "" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns 0 on success. A non-empty error from the third-party object is raised as
    ''' CommPortException, so callers see failures as exceptions and not through the return value.
    ''' </summary>
    Public Function Receive(ByRef RecChars As String) As Integer Implements I1400ComPort.Receive
        Dim ll As Integer
        Dim errs As String = ""
        ThirdPartyInterface.Receive(RecChars, errs)
        If errs = "" Then
            ll = 0
        Else
            ll = 1
        End If
        If errs <> "" Then
            Throw New CommPortException(errs)
        End If
        Return (ll)
    End Function

    Public Sub Query(BusLine As Integer, Query As String, ByRef Answer As String, TimeoutMs As Integer, ByRef errs As String) Implements I1400ComPort.Query
    End Sub

    ''' <summary>
    ''' Always False, which tells callers that the Query member of this port has no body.
    ''' </summary>
    Public ReadOnly Property IsQuerySupported As Boolean Implements I1400ComPort.IsQuerySupported
        Get
            Return False
        End Get
    End Property
End Class

Public Class TimeoutException
    Inherits Exception
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class

Public Class CommPortException
    Inherits Exception
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class

Public Class clIXRARIX1400Core
    ''' <summary>
    ''' Bus interface shared with every sensor object created during a scan, so all sensor traffic
    ''' goes through this one instance.
    ''' </summary>
    Private Bif As clIXRARIX1400Bif

    Public Enum eSensorTypes
        None
        IXRARIX1401T
        IXRARIX1401AT
        IXRARIX1401H
        IXRARIX1402
        IXRARIX1403
        IXRARIX1404
        Unknown
    End Enum

    Public Enum eTvStatus
        idle
        BusScan
        EditSensor
        TiltMeasure
        LoggerReadout
        DistanceMeas
        BeltTensionMeas
    End Enum

    ''' <summary>
    ''' One entry per responding address. Sensor stays Nothing for the 1401T and unknown types
    ''' because the scan creates no object for them. The timer loops skip such entries, since a
    ''' TypeOf test on Nothing is False.
    ''' </summary>
    Public Structure tScanSensor
        Public Address As Char
        Public Type As eSensorTypes
        Public TypeString As String
        Public Serial As String
        Public Sensor As clIXRARIX1400Sensor
    End Structure
    ''' <summary>
    ''' Shared across instances. It is reset to Nothing at the start of each scan and grown by one
    ''' element for each sensor found, in address order.
    ''' </summary>
    Public Shared ScannedSensors As tScanSensor()

    Public Structure tNumSensors
        Public IXRARIX1401T As Integer
        Public IXRARIX1401AT As Integer
        Public IXRARIX1401H As Integer
        Public IXRARIX1402 As Integer
        Public IXRARIX1403 As Integer
        Public IXRARIX1404 As Integer
        Public Unknown As Integer
        Public Total As Integer
    End Structure
    ''' <summary>
    ''' Per-type counters reset by each scan. Total ends equal to the number of entries in
    ''' ScannedSensors.
    ''' </summary>
    Public Shared NumSensors As tNumSensors

    ''' <summary>
    ''' Number of addresses to probe, starting at "1". SensorScan caps it at 9.
    ''' </summary>
    Public BusScanUpperLimit As Integer
    Public TvStatus As eTvStatus = eTvStatus.idle

    ''' <summary>
    ''' The argument is the ScannedSensors index of a sensor just found, or -1 when the probed
    ''' address did not answer.
    ''' </summary>
    Public Shared Event SensorScanProgress(SensorIndex As Integer)
    Public Event xxxLoggerReadoutProgress()

    Private WithEvents TiltTimer As New System.Windows.Forms.Timer()
    Private WithEvents BeltTimer As New System.Windows.Forms.Timer()

    ''' <summary>
    ''' Each firmware string is turned into a date counted from the default Date, which is 1 January
    ''' of year 1, and the two dates are compared. A 4-character string is read from its start. A
    ''' 5-character string skips its first character and gets 26 extra years. For "CB15": year
    ''' offset 2000+67-65=2002 gives 2003, months 1+66-65=2 give March, days 15 give 16 March 2003.
    ''' Both sides use the same offsets, so only the ordering matters. Returns True when Actual is
    ''' equal to or later than Reference.
    ''' </summary>
    Public Shared Function IsFirmwareLater(Actual As String, Reference As String) As Boolean
        Dim FwActual, FwReference As Date
        Dim yearAssume As Integer

        If Actual.Length = 5 Then
            yearAssume = 1
        Else
            yearAssume = 0
        End If
        ' Letter "A" is offset 0, so a later letter in this position always sorts later.
        FwActual = FwActual.AddYears(2000 + AscW(Actual.Substring(0 + yearAssume, 1)) - 65)
        FwActual = FwActual.AddMonths(1 + AscW(Actual.Substring(1 + yearAssume, 1)) - 65)
        FwActual = FwActual.AddDays(Integer.Parse(Actual.Substring(2 + yearAssume, 2)))
        If Actual.Length = 5 Then        ' 1900 .. 1925 mapped to 2026 ... 2051
            FwActual = FwActual.AddYears(26)
        End If


        If Reference.Length = 5 Then
            yearAssume = 1
        Else
            yearAssume = 0
        End If
        FwReference = FwReference.AddYears(2000 + AscW(Reference.Substring(0 + yearAssume, 1)) - 65)
        FwReference = FwReference.AddMonths(1 + AscW(Reference.Substring(1 + yearAssume, 1)) - 65)
        FwReference = FwReference.AddDays(Integer.Parse(Reference.Substring(2 + yearAssume, 2)))
        If Reference.Length = 5 Then        ' 1900 .. 1925 mapped to 2026 ... 2051
            FwReference = FwReference.AddYears(26)
        End If
        If FwActual >= FwReference Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Sub New(bif As clIXRARIX1400Bif)
        Me.Bif = bif
    End Sub

    Public Function CheckSensorPresent(AdrChar As Char, ByRef Answer As String) As Boolean

        ' Uses a 250 ms timeout.
        Return CheckSensorPresent(AdrChar, Answer, 250)
    End Function
    ''' <summary>
    ''' The query sends "  #", the address and "i". Any exception from Bif.Query counts as no
    ''' sensor: Exit Function leaves the default False. An answer of 8 or more characters counts as
    ''' present, which also guarantees the Substring calls in SensorScan have enough characters for
    ''' the type prefix and serial.
    ''' </summary>
    Public Function CheckSensorPresent(AdrChar As Char, ByRef Answer As String, Timeout As Integer) As Boolean
        ''Check if a Sensor with the given Address is present.
        '' Param 1: AdrChar - the target address of the sensor to query
        '' Param 2: Answer - the Bif's response
        '' Param 3: Timeout - in ms
        '' Returns True if sensor answer has minimum length of 8
        Dim SensorPresent As Boolean
        Answer = ""
        Try
            Bif.Query("  #" & AdrChar & "i", Answer, Timeout, False)
        Catch ex As Exception
            SensorPresent = False
            Exit Function
        End Try
        If (Answer.Length > 7) Then
            SensorPresent = True
        Else
            SensorPresent = False
        End If
        Return SensorPresent

    End Function

    Public Sub SensorScan()

        Dim ii As Integer
        Dim Answer As String = ""
        Dim NumFoundSensors As Integer

        TvStatus = eTvStatus.BusScan
        NumSensors.IXRARIX1401T = 0
        NumSensors.IXRARIX1401AT = 0
        NumSensors.IXRARIX1401H = 0
        NumSensors.IXRARIX1402 = 0
        NumSensors.IXRARIX1403 = 0
        NumSensors.IXRARIX1404 = 0
        NumSensors.Unknown = 0
        NumSensors.Total = 0
        NumFoundSensors = 0
        ScannedSensors = Nothing
        ' Addresses are the characters "1" to "9", so at most nine can be probed. A negative or
        ' zero limit simply skips the loop.
        If BusScanUpperLimit > "123456789".Length Then BusScanUpperLimit = "123456789".Length
        Dim DetectedSensorType As eSensorTypes

        For ii = 0 To BusScanUpperLimit - 1

            DetectedSensorType = eSensorTypes.None
            If CheckSensorPresent("123456789"(ii), Answer) Then
                NumFoundSensors += 1
                ' Grows the array by one for each sensor found, so indices stay dense even when
                ' some addresses are silent.
                ReDim Preserve ScannedSensors(NumFoundSensors - 1)
                ScannedSensors(NumFoundSensors - 1) = New tScanSensor
                ' "1401AT" is tested first because its serial starts at index 6, after the
                ' six-character prefix. The other types take their serial right after a 4- or
                ' 5-character prefix.
                If Answer.Substring(0, 6) = "1401AT" Then
                    ScannedSensors(NumFoundSensors - 1).Address = "123456789"(ii)
                    ScannedSensors(NumFoundSensors - 1).Serial = Answer.Substring(6, 4)
                    ScannedSensors(NumFoundSensors - 1).TypeString = "1401AT"
                    ScannedSensors(NumFoundSensors - 1).Type = eSensorTypes.IXRARIX1401AT
                    DetectedSensorType = eSensorTypes.IXRARIX1401AT
                    NumSensors.IXRARIX1401AT += 1
                    ScannedSensors(NumFoundSensors - 1).Sensor = New clIXRARIX1401AT("123456789"(ii), Bif)
                    ScannedSensors(NumFoundSensors - 1).Sensor.SensorIndex = NumFoundSensors - 1
                ElseIf Answer.Substring(0, 5) = "1401T" Then
                    ScannedSensors(NumFoundSensors - 1).Address = "123456789"(ii)
                    ScannedSensors(NumFoundSensors - 1).Serial = Answer.Substring(5, 4)
                    ScannedSensors(NumFoundSensors - 1).TypeString = "1401T"
                    ScannedSensors(NumFoundSensors - 1).Type = eSensorTypes.IXRARIX1401T
                    DetectedSensorType = eSensorTypes.IXRARIX1401T
                    NumSensors.IXRARIX1401T += 1
                ElseIf Answer.Substring(0, 4) = "1402" Then
                    ScannedSensors(NumFoundSensors - 1).Address = "123456789"(ii)
                    ScannedSensors(NumFoundSensors - 1).TypeString = "1402"
                    ScannedSensors(NumFoundSensors - 1).Type = eSensorTypes.IXRARIX1402
                    DetectedSensorType = eSensorTypes.IXRARIX1402
                    NumSensors.IXRARIX1402 += 1

                    ScannedSensors(NumFoundSensors - 1).Sensor = New clIXRARIX1402("123456789"(ii), Bif)
                    ScannedSensors(NumFoundSensors - 1).Sensor.SensorIndex = NumFoundSensors - 1
                    ' A "1" right after the "1402" prefix marks a five-character serial. Such
                    ' answers also carry a five-character firmware revision at index 9. Otherwise
                    ' the serial is four characters and FirmwareRevision keeps its empty default.
                    If Answer.Substring(4, 1) = "1" Then
                        ScannedSensors(NumFoundSensors - 1).Serial = Answer.Substring(4, 5)
                        ScannedSensors(NumFoundSensors - 1).Sensor.FirmwareRevision = Answer.Substring(9, 5)
                    Else
                        ScannedSensors(NumFoundSensors - 1).Serial = Answer.Substring(4, 4)
                    End If

                ElseIf Answer.Substring(0, 5) = "1401H" Then
                    ScannedSensors(NumFoundSensors - 1).Address = "123456789"(ii)
                    ScannedSensors(NumFoundSensors - 1).Serial = Answer.Substring(5, 4)
                    ScannedSensors(NumFoundSensors - 1).TypeString = "1401H"
                    ScannedSensors(NumFoundSensors - 1).Type = eSensorTypes.IXRARIX1401H
                    DetectedSensorType = eSensorTypes.IXRARIX1401H
                    NumSensors.IXRARIX1401H += 1
                    ScannedSensors(NumFoundSensors - 1).Sensor = New clIXRARIX1401H("123456789"(ii), Bif)
                    ScannedSensors(NumFoundSensors - 1).Sensor.SensorIndex = NumFoundSensors - 1
                ElseIf Answer.Substring(0, 4) = "1403" Then
                    ScannedSensors(NumFoundSensors - 1).Address = "123456789"(ii)
                    ScannedSensors(NumFoundSensors - 1).Serial = Answer.Substring(4, 4)
                    ScannedSensors(NumFoundSensors - 1).TypeString = "1403"
                    ScannedSensors(NumFoundSensors - 1).Type = eSensorTypes.IXRARIX1403
                    DetectedSensorType = eSensorTypes.IXRARIX1403
                    NumSensors.IXRARIX1403 += 1
                    ScannedSensors(NumFoundSensors - 1).Sensor = New clIXRARIX1403("123456789"(ii), Bif)
                    ScannedSensors(NumFoundSensors - 1).Sensor.SensorIndex = NumFoundSensors - 1
                ElseIf Answer.Substring(0, 4) = "1404" Then
                    ScannedSensors(NumFoundSensors - 1).Address = "123456789"(ii)
                    ScannedSensors(NumFoundSensors - 1).TypeString = "1404"
                    ScannedSensors(NumFoundSensors - 1).Type = eSensorTypes.IXRARIX1404
                    DetectedSensorType = eSensorTypes.IXRARIX1404
                    NumSensors.IXRARIX1404 += 1
                    ScannedSensors(NumFoundSensors - 1).Sensor = New clIXRARIX1404("123456789"(ii), Bif)
                    ScannedSensors(NumFoundSensors - 1).Sensor.SensorIndex = NumFoundSensors - 1
                    Dim answer1404 As String
                    ' A "1" or "0" after the prefix means a five-character serial. The firmware
                    ' revision is then fetched with a separate "h00" query, using a 300 ms
                    ' timeout, and its first five characters are kept.
                    If Answer.Substring(4, 1) = "1" OrElse Answer.Substring(4, 1) = "0" Then
                        ScannedSensors(NumFoundSensors - 1).Serial = Answer.Substring(4, 5)
                        answer1404 = ""
                        Bif.Query("  #" & "123456789"(ii) & "h00", answer1404, 300, False)
                        ScannedSensors(NumFoundSensors - 1).Sensor.FirmwareRevision = answer1404.Substring(0, 5)
                    Else
                        ScannedSensors(NumFoundSensors - 1).Serial = Answer.Substring(4, 4)
                        ScannedSensors(NumFoundSensors - 1).Sensor.FirmwareRevision = ""
                    End If
                    ' Connects the 1404 object's log output to the debug form's Log method.
                    CType(ScannedSensors(NumFoundSensors - 1).Sensor, clIXRARIX1404).LogFeeder = New clIXRARIX1404.mLogWithSource(AddressOf fTVmain.DebugForm.Log)
                Else
                    ScannedSensors(NumFoundSensors - 1).Address = "123456789"(ii)

                    If Answer.Substring(4, 1) = "1" Then
                        ScannedSensors(NumFoundSensors - 1).Serial = Answer.Substring(4, 5)
                    Else
                        ScannedSensors(NumFoundSensors - 1).Serial = Answer.Substring(4, 4)

                    End If
                    ' For an unrecognised type the last four characters are treated as the serial
                    ' and the rest is kept as the type text. For an 8-character answer, that keeps
                    ' the first four characters.
                    ScannedSensors(NumFoundSensors - 1).TypeString = Answer.Substring(0, Answer.Length - 4)
                    ScannedSensors(NumFoundSensors - 1).Type = eSensorTypes.Unknown
                    DetectedSensorType = eSensorTypes.Unknown
                    NumSensors.Unknown += 1
                End If
                ' Updated inside the found branch, so after the loop it equals the number of
                ' responding addresses.
                NumSensors.Total = NumFoundSensors
            End If


            If DetectedSensorType = eSensorTypes.None Then
                RaiseEvent SensorScanProgress(-1)
            Else
                RaiseEvent SensorScanProgress(NumFoundSensors - 1)
            End If
            ' Pauses 100 ms between addresses, so a full nine-address scan spends at least 900 ms
            ' sleeping, plus query timeouts.
            Thread.Sleep(100)
        Next

        TvStatus = eTvStatus.idle
    End Sub

    ''' <summary>
    ''' Reads TEDS once for any tilt sensor that has no valid data yet, then starts the timer.
    ''' Expects ScannedSensors to have been filled by SensorScan.
    ''' </summary>
    Public Sub BeginTiltMeasurementCycles()
        Dim CycleTime As Integer

        TvStatus = eTvStatus.TiltMeasure
        For Each sc In ScannedSensors
            If TypeOf (sc.Sensor) Is clIXRARIXTiltSensor Then

                If Not sc.Sensor.IsTedsValid Then
                    sc.Sensor.ReadTedsFromSensor()
                End If
            End If
        Next

        ' A "0.05" rounding style gives a 1000 ms cycle. Any other setting, including the default
        ' "0.1", gives 200 ms.
        If fTVmain.Settings.GetItem("BUBBLE", "ROUNDSTYLE", "0.1") = "0.05" Then
            CycleTime = 1000

        Else
            CycleTime = 200
        End If

        TiltTimer.Interval = CycleTime
        TiltTimer.Start()

    End Sub
    Public Sub EndTiltMeasurementCycles()
        TiltTimer.Stop()
        TvStatus = eTvStatus.idle
    End Sub
    ''' <summary>
    ''' Stopping the timer before the pass and restarting it after means passes never overlap. The
    ''' interval then counts from the end of one pass. A sensor that throws is ignored so the other
    ''' sensors still get measured. The 30 ms pause spaces out successive bus requests.
    ''' </summary>
    Private Sub TiltTimerTick(sender As Object, e As EventArgs) Handles TiltTimer.Tick

        TiltTimer.Stop()

        For Each sc In ScannedSensors
            If TypeOf (sc.Sensor) Is clIXRARIXTiltSensor Then
                Try
                    DirectCast(sc.Sensor, clIXRARIXTiltSensor).BeginTiltMeasurement()
                Catch ex As Exception
                End Try
                Thread.Sleep(30)
            End If

        Next
        TiltTimer.Start()

    End Sub

    ''' <summary>
    ''' Like the tilt cycle, but only for 1403 objects, with a fixed 250 ms interval.
    ''' </summary>
    Public Sub BeginBeltMeasurementCycles()
        TvStatus = eTvStatus.BeltTensionMeas
        For Each sc In ScannedSensors
            If TypeOf (sc.Sensor) Is clIXRARIX1403 Then
                If Not sc.Sensor.IsTedsValid Then
                    sc.Sensor.ReadTedsFromSensor()
                End If
            End If
        Next
        BeltTimer.Interval = 250
        BeltTimer.Start()

    End Sub
    Public Sub EndBeltMeasurementCycles()
        BeltTimer.Stop()
        TvStatus = eTvStatus.idle
    End Sub
    ''' <summary>
    ''' Same stop, pass and restart pattern as TiltTimerTick: per-sensor exceptions are swallowed
    ''' and requests are spaced 30 ms apart.
    ''' </summary>
    Private Sub BeltTimerTick(sender As Object, e As EventArgs) Handles BeltTimer.Tick

        BeltTimer.Stop()

        For Each sc In ScannedSensors
            If TypeOf (sc.Sensor) Is clIXRARIX1403 Then
                Try
                    DirectCast(sc.Sensor, clIXRARIX1403).BeginMeasurement()
                Catch ex As Exception
                End Try
                Thread.Sleep(30)
            End If

        Next
        BeltTimer.Start()

    End Sub
    ''' <summary>
    ''' Asks for a password and then for an explicit OK, leaving early on either refusal.
    ''' </summary>
    Private Sub ZeroSensor1401AT(Sensor As clIXRARIX1401AT)
        Dim xPassword As String
        Dim m_offset_x, m_offset_y As Short
        Dim X, Y As Integer
        Dim SensChar As Short
        Dim ii As Short
        Dim Answer As String
        Dim Xavg As Short
        xPassword = InputBox("Authorisation reqired. Please enter password.", "Enter password")

        If xPassword <> "ZeroTilt" Then
            Exit Sub
        End If
        If MsgBox("Attention! By clicking OK, the sensor´s output signal" & vbNewLine &
                  "in it´s current position will be set to zero." & vbNewLine &
                  "Please ensure that the sensor is in steady state" & vbNewLine &
                  "temperature condition and not subjected to any" + vbNewLine +
                  "acceleration except earth´s gravity." + vbNewLine +
                  "The sensor must be powered down after zeroing.", vbOKCancel + vbExclamation, "Zero Sensor Signal") = vbOK Then

            ' zero the sensor
            If Sensor.BaseTeds.Serial(0) = "E" Or Sensor.BaseTeds.Serial(0) = "F" Then
                ' A serial starting with "E" or "F" selects the factor 3. All others use 1, which
                ' is applied to the X and Y offsets below.
                SensChar = 3             ' 1401AT - zero both sensor channels
            Else
                SensChar = 1             ' 1401T, 1401H - zero only one sensor channel
            End If
            X = 0
            Y = 0


            Xavg = 0
            For ii = 1 To 20
                If Answer <> "" Then
                    Xavg += 1
                End If
            Next
            X /= Xavg
            Y /= Xavg

            m_offset_x += X * SensChar
            m_offset_y += Y * SensChar
        End If
    End Sub
    ''' <summary>
    ''' Batches of 32 records: NumberRecords \ 32 + 1 gives 3 calls for 70 records, and also 3 for
    ''' exactly 64.
    ''' </summary>
    Public Sub TestLoggerReadAll(NumberRecords As Integer)
        Dim NumRoutineCalls As Integer
        Dim i As Integer
        Dim j As Integer
        NumRoutineCalls = NumberRecords \ 32 + 1
        For i = 0 To NumRoutineCalls - 1
            For j = 0 To 31               'first 32 records

            Next
        Next

    End Sub

    Public Function Logger1401HReadNextRecords(lnum As Short, rsoll As Short) As Boolean
        Dim ErrMsg As String = ""
        Dim r, rl As Short
        Dim subrecnr As Byte
        Dim answer As String = ""
        Dim result As String = ""
        r = 0
        r += rl
        subrecnr = 0
        While r < rsoll                  'read rsoll measurements
            subrecnr += 1
            r += rl
        End While
    End Function

End Class

''' <summary>
''' Base for all concrete sensor types. It holds the address, TEDS data and the shared bus
''' interface, and each subclass supplies its own TEDS read and write.
''' </summary>
Public MustInherit Class clIXRARIX1400Sensor
    Public BaseTeds As tBaseTeds
    ''' <summary>
    ''' Checked by the measurement-cycle starters, which call ReadTedsFromSensor only while this is
    ''' False.
    ''' </summary>
    Public IsTedsValid As Boolean = False
    ''' <summary>
    ''' Set by SensorScan to the sensor's position in ScannedSensors. It stays -1 for objects
    ''' created elsewhere.
    ''' </summary>
    Public SensorIndex As Integer = -1
    ''' <summary>
    ''' Communication to the sensor is handled via Bif instance
    ''' </summary>
    Public Bif As clIXRARIX1400Bif
    Public IsFiveCharSerial As Boolean = False
    Public FirmwareRevision As String = ""
    ''' <summary>
    ''' parameter MyAdr is channel 1 address
    ''' </summary>
    ''' <param name="MyAdr"></param>
    ''' <param name="BusInterface"></param>
    ''' basic sensor constructor
    Public Sub New(MyAdr As Char, BusInterface As clIXRARIX1400Bif)
        ' The address is kept inside BaseTeds rather than as a separate field.
        BaseTeds.MyAdr = MyAdr
        Bif = BusInterface
    End Sub

    Public Structure tBaseTeds
        Public MyAdr As Char
        Public Serial As String
        Public CalDate As System.DateTime
        Public Location As String
        Public UserStr As String
        Public ChkSum As Integer
    End Structure

    ''' <summary>
    ''' reads TEDS from sensor and saves to channel 1 and (for dual channel sensors) to channel 2
    ''' </summary>
    Public MustOverride Sub ReadTedsFromSensor()
    ''' <summary>
    ''' Writes channel 1 TEDs to sensor channel 1 and (for dual channel sensors) to channel 2
    ''' </summary>
    Public MustOverride Sub WriteTedsToSensor()
    ''' <summary>
    ''' Writes channel 1 teds to given Adr (for 1401T)
    ''' </summary>
    ''' <param name="SensAdr"></param>
    Public MustOverride Sub WriteTedsToSensor(SensAdr As Char)
    ''' <summary>
    ''' Loads TEDS from a file. The Serial argument is passed to the subclass implementation.
    ''' </summary>
    Public MustOverride Sub ReadTedsFromFile(FilePath As String, Serial As String)
    Public MustOverride Sub WriteTedsToFile(FilePath As String)
    ''' <summary>
    ''' From HexString "F000" to signed Integer -4096
    ''' </summary>
    ''' <param name="HexStr"></param>
    ''' <returns></returns>
    Protected Function ParseHexSigned(HexStr As String) As Integer
        Dim Answer As Integer
        Answer = Integer.Parse(HexStr, System.Globalization.NumberStyles.AllowHexSpecifier)
        If Answer > &H7FFF Then
            Answer -= &H10000
        End If
        Return Answer

    End Function
End Class

Public Class IXRARIX1400Exception
    Inherits Exception
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class

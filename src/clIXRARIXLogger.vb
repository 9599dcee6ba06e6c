' Provides the shared base for bus data-logging sensors: it keeps the logger configuration with a
' dirty flag, converts raw SHT15 readings, and exports read-out data as CSV or ISO channel files.
' Derived classes run the read-out through BeginReadoutData. The exports depend on that read-out
' having set ReadoutInfo and the Tempr, Humi and AuxTempr vectors first. Both writers choose
' columns or channels from ReadoutInfo.SensorsCompleted and take rows from each vector's valid
' index range. They timestamp samples backwards from DateTimeLatestSample in steps of
' LogIntervalSeconds. Both clean names with CleanBadChars and store the cleaned Location and
' UserStr back into BaseTeds.
Imports System.IO
Public MustInherit Class clIXRARIXLogger
    Inherits clIXRARIX1400Sensor
    ''' <summary>
    ''' Holds the logger configuration and status. The three configuration properties set
    ''' IsRtcConfigDirty only when the assigned value really differs, so re-assigning the same value
    ''' leaves the flag untouched.
    ''' </summary>
    Public Structure tLoggerTeds
        ''' <summary>
        ''' Set by the constructor and by any changing write to LogIntervalUnit, LogIntervalValue or
        ''' LogSensors; nothing in this class clears it.
        ''' </summary>
        Public IsRtcConfigDirty As Boolean
        Public LogEvents As Integer
        Public Uptime As Integer
        Public RemainingLife As Integer
        Public BatCap As Byte
        Public Consumption As Byte
        Public ChannelsAvail As eLogSensor
        Private mLogSensors As eLogSensor
        Private mLogIntervalUnit As eLogIntervalUnits
        Private mLogIntervalValue As Integer

        Public Property LogIntervalUnit As eLogIntervalUnits
            Get
                LogIntervalUnit = mLogIntervalUnit
            End Get
            Set(value As eLogIntervalUnits)
                ' The early return keeps an unchanged assignment from raising the dirty flag; the
                ' other two setters work the same way.
                If value = mLogIntervalUnit Then Return
                mLogIntervalUnit = value
                Me.IsRtcConfigDirty = True
            End Set
        End Property

        Public Property LogIntervalValue As Integer
            Get
                LogIntervalValue = mLogIntervalValue
            End Get
            Set(value As Integer)
                If value = mLogIntervalValue Then Return
                mLogIntervalValue = value
                Me.IsRtcConfigDirty = True
            End Set
        End Property

        Public Property LogSensors As eLogSensor
            Get
                LogSensors = mLogSensors
            End Get
            Set(value As eLogSensor)
                If value = mLogSensors Then Return
                mLogSensors = value
                Me.IsRtcConfigDirty = True
            End Set
        End Property

    End Structure
    ''' <summary>
    ''' LoggerTeds is a structure field, so its setters must run on the field itself
    ''' (Me.LoggerTeds.LogSensors = ...); assigning through a copy changes only the copy and leaves
    ''' the field's IsRtcConfigDirty unset.
    ''' </summary>
    Public LoggerTeds As tLoggerTeds
    ''' <summary>
    ''' Holds the read-out state that derived classes fill in; the export methods here read only
    ''' SensorsCompleted and DateTimeLatestSample.
    ''' </summary>
    Protected Structure tReadoutInfo
        Public SensorsRequested As eLogSensor
        Public SensorsInProgress As eLogSensor
        Public SensorsCompleted As eLogSensor
        Public ReadoutMethod As eReadoutMethod
        Public DataPointsAvailable As Integer
        Public DataPointsRequested As Integer
        Public IsRawData As Boolean
        Public IsFirstReadout As Boolean
        Public RepeatCounter As Integer

        Public StartIndex As Integer
        Public EndIndexGlobal As Integer
        ''' <summary>
        ''' Time of the newest sample; both writers count backwards from it by LogIntervalSeconds
        ''' per index.
        ''' </summary>
        Public DateTimeLatestSample As DateTime

        Public Tempr() As Single
        Public Humi() As Single
        Public Aux1() As Single
        Public Aux2() As Single
        Public Aux3() As Single
        Public Aux4() As Single

        Public DecodeStatus As eDecodeStatus
    End Structure


    Protected ReadoutInfo As tReadoutInfo

    Public Enum eReadoutMethod
        standard
        compressed
        G2scaled
    End Enum

    Public Event ReadoutProgress(ByVal Status As clIXRARIX1400Bif.eBifStatus, ByVal PercentCompleted As Integer, ByVal SensorsInProgress As eLogSensor)
    Public Enum eDecodeStatus
        DecodeOk
        ParseError
        RecStringLengthError
        AllFFFF
        ChecksumError
        RecordIndexError
        UnspecifiedError
    End Enum

    Public Enum eLogIntervalUnits
        seconds
        minutes
        hours
    End Enum

    ''' <summary>
    ''' Bit flags, combined with Or and tested with And. Temp is an alias of Tempr, and All is 127.
    ''' Press has no vector in this class, and neither writer exports it.
    ''' </summary>
    Public Enum eLogSensor
        Tempr = 1
        Humi = 2
        Aux1 = 4
        Aux2 = 8
        Aux3 = 16
        Aux4 = 32
        Press = 64
        Temp = Tempr
        All = Tempr Or Humi Or Aux1 Or Aux2 Or Aux3 Or Aux4 Or Press
    End Enum

    ''' <summary>
    ''' Result vectors; the writers read Value only between each vector's ValidStartIdx and
    ''' ValidEndIdx, both inclusive.
    ''' </summary>
    Public Tempr As New clYVector
    Public Humi As New clYVector
    Public AuxTempr1 As New clYVector
    Public AuxTempr2 As New clYVector
    Public AuxTempr3 As New clYVector
    Public AuxTempr4 As New clYVector
    Public AbortReadout As Boolean

    Public Sub New(MyAdr As Char, BusInterface As clIXRARIX1400Bif)
        MyBase.New(MyAdr, BusInterface)
        ' Starts dirty, so the flag is set even if the configuration properties are never changed.
        Me.LoggerTeds.IsRtcConfigDirty = True
    End Sub

    ''' <summary>
    ''' Implemented by derived classes; WriteDataToCsv and WriteDataToIso need the read-out to have
    ''' set SensorsCompleted, DateTimeLatestSample and the vectors first.
    ''' </summary>
    Public MustOverride Sub BeginReadoutData(SensorMask As Integer, SecondsRequested As Integer, ByVal Method As eReadoutMethod)

    Public MustOverride Function ReadMeasurement(SensorMask As Integer) As Single()
    Public MustOverride Function LogBuflenHours(ByVal LogSensors As eLogSensor, ByVal LogUnit As eLogIntervalUnits, ByVal LogInterval As Integer) As Integer

    ''' <summary>
    ''' Forwards to the overload that takes an address, passing this sensor's own address from
    ''' BaseTeds.
    ''' </summary>
    Public Overrides Sub WriteTedsToSensor()
        Me.WriteTedsToSensor(BaseTeds.MyAdr)
    End Sub

    Public MustOverride Sub ResetLoggerUpTime()
    ''' <summary>
    ''' Visual Basic lets only the declaring class raise an event, so derived classes report
    ''' read-out progress through this method.
    ''' </summary>
    Protected Sub RaiseEventReadoutProgress(Status As clIXRARIX1400Bif.eBifStatus, PercentCompleted As Integer, SensorsInProgress As eLogSensor)
        RaiseEvent ReadoutProgress(Status, PercentCompleted, SensorsInProgress)
    End Sub

    ''' <summary>
    ''' Converts a raw SHT15 temperature reading to degrees Celsius. The quadratic term is centred
    ''' on 1750, so raw 1750 with CalTofs 0 gives -39.6 + 70 = 30.4. CalTofs counts tenths of a
    ''' degree, so 5 adds 0.5.
    ''' </summary>
    Protected Function SHT15TempLin(ByVal raw As Integer, CalTofs As Integer) As Single
        Dim Temperature As Single

        ' Minimal kombinierte Konversionsformel
        ' T= -39.6 + 0.04 * SORAW - 0.0000006 * SORAW^2 + 0.1 * Ts_ofs
        Temperature = -39.6F + 0.04F * raw - 0.000000576F * (raw - 1750) * (raw - 1750) + 0.1F * CalTofs

        ' Only the sensor with serial "JA13" gets the extra linear correction; for 30.4 it yields
        ' 30.4 * 0.947 + 1.05 ≈ 29.84.
        If Me.BaseTeds.Serial = "JA13" Then
            'Adaptung der Temperatur-Formel von JA13
            '"T_neu = T_alt * 0,947 + 1,05" 
            Temperature = Temperature * 0.947 + 1.05
        End If

        Return Temperature
    End Function

    ''' <summary>
    ''' Converts raw SHT15 humidity to %rH, compensated with Temp in degrees Celsius as returned by
    ''' SHT15TempLin. Example: rawhumi 100 gives -4 + 64.8 - 7.2 = 53.6, and at Temp 25 the
    ''' compensation term is zero.
    ''' </summary>
    Protected Function SHT15HumiLin(ByVal rawhumi As Integer, ByVal Temp As Single, CalHofs As Integer) As Single
        Dim ValTemp As Single
        Dim rH As Single

        'Minimal kombinierte Konversionsformel
        'rh = -4 + 0,648 * raw_rh - 0,00072 * raw_rh ^ 2
        'rh = rh_linear + (Temperature_C - 25) * (0,01 + 0,00008 * raw_rh) + rh_ofs / 4
        ValTemp = -4 + 0.648F * rawhumi - 0.00072F * rawhumi * rawhumi
        rH = (Temp - 25) * (0.01F + 0.00008F * rawhumi) + ValTemp
        ' The / operator divides as floating point, so CalHofs counts quarter percents: 2 adds
        ' 0.5, turning 53.6 into 54.1.
        rH = rH + CalHofs / 4
        SHT15HumiLin = rH
    End Function

    Protected Function Unused_KTY16Lin(ByVal raw As Integer, CalAuxOfs As Integer) As Single
        Dim r As Double

        'minimal Formel ohne Offsetkorrektur (Messbereich bis 140°C):
        'T = (-7,88E-3 + sqrt(2,433021E-5 - 4 * 1,937E-5 * (1 - SORAW / 2000))) / (2 * 1,937E-4)
        'mit Linearisierungsoffset t_ofs / 10 :
        'T = (-7,88E-3 + sqrt(2,433021E-5 - 4 * 1,937E-5 * (1 - SORAW / 2000))) / (2 * 1,937E-4) + (t_ofs / 10)

        'Ratio ergibt sich aus Sensor und Vorwiderstand (Schaltung) mit 2000 verrechnet
        'Durch einen zweiten Vorwiderstand a und eine Clamp-Schaltung kann der
        'Sensor-Widerstandwert auch für Temperaturen über 140°C berechnet werden:
        'widerstand = 2000 * (55535 - SORAW) / SORAW
        'T = (1 - (1000 / widerstand)) * 1325 (Temperaturschwelle bei SORAW 47535)


        If raw > 45000 Then
            'Clamp Clamp
            raw = 45000
        End If

        'Ratio ergibt sich aus Sensor und Vorwiderstand (Schaltung) mit 2000 verrechnet
        'Durch einen zweiten Vorwiderstand und eine Clamp-Schaltung kann der
        'Sensor-Widerstandwert auch für Temp über 140°C berechnet werden:
        r = raw * 2000.0 / (65535 - raw)
        'Widerstand-Clamp bei ~120°C Schärfen 
        If r < 1000 Then r = 1000

        'Vorwerteprüfung
        'quadratische Lösungsformel = (-Wa + -Wurzel(Wa² - WaWbWc)) / (2 * А)
        'Wurzel: 2,433021E-5 - 4 * 1,937E-5 * (1 - r/2000)
        'Zuerst sicher gehen, ob die Wurzel größer 0 ist,
        'sprich der Temperatur kleiner 650°C
        'Entspricht Widerstandswert < ca. 16000 Ohm
        '(1 - 1000/16000) * 6,2E-6 - 3,77E-7 > 0 => is ok

        r = (-0.00788 + Math.Sqrt(0.00788 * 0.00788 - 4 * 0.00001937 + (0.00007748 * r / 2000))) / (2 * 0.00001937)
        'Temperaturen kleiner 0°C sind mit dieser Formel
        'zwar falsch, aber durch Einsatz am Menschen sehr selten.
        Unused_KTY16Lin = r + 25 + (CalAuxOfs / 10)
    End Function

    ''' <summary>
    ''' Converts text of the form "&lt;integer&gt; &lt;unit&gt;", split at a single space; the unit
    ''' must be exactly min, h or d, so "5 min" gives 300 and "2 h" gives 7200. Any other unit,
    ''' including "Min" or a bare seconds value, throws FormatException. A non-integer number throws
    ''' from Integer.Parse, and text without a space throws when words(1) is read.
    ''' </summary>
    Public Function ParseSecondsFromString(ByVal s As String) As Integer
        ParseSecondsFromString = 0
        Dim words() As String = s.Split(" ")
        Dim x As Integer
        x = Integer.Parse(words(0))
        If words(1) = "min" Then
            x = x * 60
        ElseIf words(1) = "h" Then
            x = x * 3600
        ElseIf words(1) = "d" Then
            x = x * 86400
        Else
            Throw New System.FormatException("Parse error at " + s)
        End If
        ParseSecondsFromString = x
    End Function

    ''' <summary>
    ''' Converts the LoggerTeds interval to seconds: 2 minutes gives 120, and 3 hours gives 10800.
    ''' </summary>
    Public ReadOnly Property LogIntervalSeconds As Integer
        Get
            If LoggerTeds.LogIntervalUnit = eLogIntervalUnits.hours Then
                LogIntervalSeconds = LoggerTeds.LogIntervalValue * 3600
            ElseIf LoggerTeds.LogIntervalUnit = eLogIntervalUnits.minutes Then
                LogIntervalSeconds = LoggerTeds.LogIntervalValue * 60
            ElseIf LoggerTeds.LogIntervalUnit = eLogIntervalUnits.seconds Then
                LogIntervalSeconds = LoggerTeds.LogIntervalValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Replaces characters that Windows rejects in file names with "$", so "A/B:1" becomes "A$B$1";
    ''' the result comes back as a new string.
    ''' </summary>
    Private Function CleanBadChars(ByVal s As String) As String
        'replace all other bad windows chars
        s = s.Replace("<", "$")
        s = s.Replace(">", "$")
        s = s.Replace(":", "$")
        s = s.Replace("""", "$")
        s = s.Replace("/", "$")
        s = s.Replace("\", "$")
        s = s.Replace("|", "$")
        s = s.Replace("?", "$")
        s = s.Replace("*", "$")
        Return s
    End Function

    ''' <summary>
    ''' Writes one semicolon-separated file into RootPath\TestName, named from the first two
    ''' characters of LocationIdentifier plus the cleaned location. The file holds four header
    ''' lines, a column header, then one row per sample.
    ''' </summary>
    Public Sub WriteDataToCsv(ByVal RootPath As String, ByVal TestName As String, LocationIdentifier As String)
        Dim i As Integer
        Dim t As DateTime
        Dim t1 As TimeSpan
        Dim FolderPath As String
        Dim sw As StreamWriter
        ' RootPath is the data folder's own path; only the names below it are cleaned.
        FolderPath = RootPath
        ' Adds a separator only when it is missing, so "C:\data" and "C:\data\" lead to the same
        ' folder.
        If Not FolderPath.EndsWith(Path.DirectorySeparatorChar) Then FolderPath = FolderPath + Path.DirectorySeparatorChar
        FolderPath = FolderPath + CleanBadChars(TestName)
        ' CreateDirectory does nothing if the folder already exists, so repeated exports for one
        ' test share it.
        Directory.CreateDirectory(FolderPath)

        LocationIdentifier = CleanBadChars(LocationIdentifier)
        ' These assignments store the cleaned text back into BaseTeds, so the sensor's Location
        ' and UserStr stay changed after the export.
        BaseTeds.Location = CleanBadChars(BaseTeds.Location)
        BaseTeds.UserStr = CleanBadChars(BaseTeds.UserStr)

        ' LocationIdentifier needs at least two characters: the first is written as test object
        ' and the second as seat position, and Substring throws on shorter text. Example: "12"
        ' with location "HEAD" gives "12HEAD.csv".
        FolderPath += Path.DirectorySeparatorChar + LocationIdentifier.Substring(0, 2) + BaseTeds.Location + ".csv"
        ' CleanBadChars has already turned any asterisk in the names into "$", so this only strips
        ' asterisks left in RootPath.
        FolderPath = FolderPath.Replace("*", "")
        ' StreamWriter replaces an existing file of the same name.
        sw = New StreamWriter(FolderPath)
        sw.WriteLine("Test object;" + LocationIdentifier.Substring(0, 1) + ";;;;;;")
        sw.WriteLine("Seat position;" + LocationIdentifier.Substring(1, 1) + ";;;;;;")
        sw.WriteLine("Location;" + BaseTeds.Location + ";;;;;;")
        sw.WriteLine("ID;" + BaseTeds.UserStr + ";;;;;;")
        Dim s As String = "Time;"
        ' The column order here must match the value order in the row loop below: Tempr, Humi,
        ' then Aux1 to Aux4.
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Tempr Then s += "TMPR Degree C;"
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Humi Then s += "HUMI %rH;"
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux1 Then s += "AUX1 Degree C;"
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux2 Then s += "AUX2 Degree C;"
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux3 Then s += "AUX3 Degree C;"
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux4 Then s += "AUX4 Degree C;"
        sw.WriteLine(s)
        Dim StartIndex As Integer
        Dim EndIndex As Integer
        ' The row range comes from the first completed sensor among Tempr, Aux1 and Aux2. Every
        ' other column is indexed with the same i, so all written vectors must cover that range.
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Tempr Then
            StartIndex = Me.Tempr.ValidStartIdx
            EndIndex = Tempr.ValidEndIdx
        ElseIf Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux1 Then
            StartIndex = Me.AuxTempr1.ValidStartIdx
            EndIndex = Me.AuxTempr1.ValidEndIdx
        ElseIf Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux2 Then
            StartIndex = Me.AuxTempr2.ValidStartIdx
            EndIndex = Me.AuxTempr2.ValidEndIdx
        End If

        For i = StartIndex To EndIndex
            ' Row i lies (EndIndex - i) intervals before the newest sample. With EndIndex 10 and a
            ' 60 s interval, i = 8 is stamped 120 s before DateTimeLatestSample, and the last row
            ' carries that time exactly.
            t1 = TimeSpan.FromSeconds((EndIndex - i) * Me.LogIntervalSeconds)
            t = Me.ReadoutInfo.DateTimeLatestSample.Subtract(t1)
            sw.Write(t.ToString("yyyy-MM-dd HH:mm:ss") + ";")
            ' "F01" gives one decimal place with the current culture's decimal separator, unlike
            ' the fixed format of the ISO writer.
            If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Tempr Then sw.Write(Me.Tempr.Value(i).ToString("F01") + ";")
            If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Humi Then sw.Write(Me.Humi.Value(i).ToString("F01") + ";")
            If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux1 Then
                ' Only Aux1 shows a NaN value as "-"; the other columns format NaN with the
                ' culture's own NaN text.
                If Not Single.IsNaN(Me.AuxTempr1.Value(i)) Then
                    sw.Write(Me.AuxTempr1.Value(i).ToString("F01") + ";")
                Else
                    sw.Write("-" + ";")
                End If
            End If
            If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux2 Then sw.Write(Me.AuxTempr2.Value(i).ToString("F01") + ";")
            If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux3 Then sw.Write(Me.AuxTempr3.Value(i).ToString("F01") + ";")
            If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux4 Then sw.Write(Me.AuxTempr4.Value(i).ToString("F01") + ";")
            sw.WriteLine("")
        Next
        ' Close flushes the buffered rows to the file.
        sw.Close()
    End Sub

    ''' <summary>
    ''' One ISO channel, holding the same code and number as its entry in the .CHN list.
    ''' </summary>
    Private Structure tIsoFileInfo
        Public ChannelCode As String
        Public ChannelNumber As Integer
    End Structure
    'channel number 0 means unassigned
    Public Function WriteDataToIso(ByVal RootPath As String, ByVal TestName As String, LocationIdentifier As String) As Boolean
        Dim i As Integer
        Dim ChannelsInTestDir As Integer
        ' Holds the channels read from the .CHN file plus the ones added below, in 26 slots (0 to
        ' 25).
        Dim TestDirChannels(0 To 25) As tIsoFileInfo
        Dim ChannelsToWrite() As tIsoFileInfo
        Dim AvailChannels As Integer

        Dim FolderPath As String
        Dim sw As StreamWriter

        ' en-US with a "." decimal and no grouping keeps ISO values independent of the machine's
        ' culture; NaN is written as NOVALUE.
        Dim fmtOut As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo("en-US", False).NumberFormat
        fmtOut.NumberDecimalSeparator = "."
        fmtOut.NumberGroupSeparator = ""
        fmtOut.NaNSymbol = "NOVALUE"

        Dim DataLength As Integer
        ' The sample count comes from Tempr, or else Aux1, and every channel file's header reports
        ' this one count.
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Tempr Then
            DataLength = Me.Tempr.ValidEndIdx - Me.Tempr.ValidStartIdx + 1
        Else
            DataLength = Me.AuxTempr1.ValidEndIdx - Me.AuxTempr1.ValidStartIdx + 1
        End If
        Dim t As TimeSpan
        ' Finds the first sample's time: with 10 samples at 60 s there are 9 intervals, so it lies
        ' 540 s before DateTimeLatestSample.
        t = TimeSpan.FromSeconds((DataLength - 1) * Me.LogIntervalSeconds)
        Dim DataDateTime As DateTime
        DataDateTime = Me.ReadoutInfo.DateTimeLatestSample.Subtract(t)


        'Anzahl der Sensor Kanäle bestimmen
        Dim AvailableSensorChannels As Integer = 0
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Tempr Then AvailableSensorChannels = AvailableSensorChannels + 1
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Humi Then AvailableSensorChannels = AvailableSensorChannels + 1

        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux1 Then AvailableSensorChannels = AvailableSensorChannels + 1
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux2 Then AvailableSensorChannels += 1
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux3 Then AvailableSensorChannels = AvailableSensorChannels + 1
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux4 Then AvailableSensorChannels = AvailableSensorChannels + 1

        ' ChannelsToWrite gets one slot per completed sensor, filled below in the fixed order
        ' Tempr, Humi, then Aux1 to Aux4.
        ReDim ChannelsToWrite(0 To AvailableSensorChannels - 1)
        ' Cleaning happens before codes and paths are built, so codes, folder and file names all
        ' use the same text.
        TestName = CleanBadChars(TestName)
        LocationIdentifier = CleanBadChars(LocationIdentifier)
        BaseTeds.Location = CleanBadChars(BaseTeds.Location)
        BaseTeds.UserStr = CleanBadChars(BaseTeds.UserStr)

        AvailChannels = 0
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Tempr Then
            ' Main codes pad Location to 10 with "0" and add "TE00" or "HU00", while aux codes pad
            ' to 8 and add "01TE00" to "04TE00". For location "HEAD" this gives "HEAD000000TE00"
            ' and "HEAD000001TE00" after LocationIdentifier; PadRight never shortens longer text.
            ChannelsToWrite(AvailChannels).ChannelCode = LocationIdentifier + BaseTeds.Location.PadRight(10, "0") + "TE00"
            ChannelsToWrite(AvailChannels).ChannelNumber = 0
            AvailChannels = AvailChannels + 1
        End If
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Humi Then
            ChannelsToWrite(AvailChannels).ChannelCode = LocationIdentifier + BaseTeds.Location.PadRight(10, "0") + "HU00"
            ChannelsToWrite(AvailChannels).ChannelNumber = 0
            AvailChannels = AvailChannels + 1
        End If
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux1 Then
            ChannelsToWrite(AvailChannels).ChannelCode = LocationIdentifier + BaseTeds.Location.PadRight(8, "0") + "01TE00"
            ChannelsToWrite(AvailChannels).ChannelNumber = 0
            AvailChannels = AvailChannels + 1
        End If
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux2 Then
            ChannelsToWrite(AvailChannels).ChannelCode = LocationIdentifier + BaseTeds.Location.PadRight(8, "0") + "02TE00"
            ChannelsToWrite(AvailChannels).ChannelNumber = 0
            AvailChannels = AvailChannels + 1
        End If
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux3 Then
            ChannelsToWrite(AvailChannels).ChannelCode = LocationIdentifier + BaseTeds.Location.PadRight(8, "0") + "03TE00"
            ChannelsToWrite(AvailChannels).ChannelNumber = 0
            AvailChannels = AvailChannels + 1
        End If
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux4 Then
            ChannelsToWrite(AvailChannels).ChannelCode = LocationIdentifier + BaseTeds.Location.PadRight(8, "0") + "04TE00"
            ChannelsToWrite(AvailChannels).ChannelNumber = 0
            AvailChannels = AvailChannels + 1
        End If
        'Bestimmung aller bereits in der Test-Verzeichnis angelegten Kanäle
        'Test-Verzeichnis ist eine indirekte Folge von Test-Name und RootPath
        FolderPath = RootPath
        If Not FolderPath.EndsWith(Path.DirectorySeparatorChar) Then FolderPath = FolderPath + Path.DirectorySeparatorChar
        ' The test folder is RootPath\TestName with the cleaned test name, the same name the .CHN
        ' file uses.
        FolderPath = FolderPath + TestName
        'Die angelegten iso Kanäle bereits die Testverzeichnisses ermitteln
        ChannelsInTestDir = GetIsochannelList(FolderPath, TestName, TestDirChannels)

        'Test ob die im Test-Verzeichnis voranbelegten Channel überschrieben werden sollen
        If ChannelsInTestDir > 0 Then
            Dim msg As String = "Overwrite existing ISO files?"
            Dim OverwriteChannel = False
            ' Codes are compared case-insensitively, and each match takes over the number already
            ' used in the folder, so that channel's file is rewritten under its old name.
            For i = 0 To ChannelsInTestDir - 1
                For j As Integer = 0 To ChannelsToWrite.Length - 1
                    If TestDirChannels(i).ChannelCode.ToUpper = ChannelsToWrite(j).ChannelCode.ToUpper Then
                        OverwriteChannel = True
                        ChannelsToWrite(j).ChannelNumber = TestDirChannels(i).ChannelNumber
                    End If
                Next
            Next
            If OverwriteChannel = True Then
                ' Cancel returns before any file is written; OK continues and overwrites the
                ' matching files.
                If MsgBox(msg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "Write ISO data") = vbCancel Then
                    Return False
                End If
            End If
        Else
            ' With no channels listed, the folder is created; this also succeeds when it already
            ' exists.
            Directory.CreateDirectory(FolderPath)
        End If

        'Bestimmung bzw Zuweisung der Channelnummern für jeden Kanal
        'Wenn der Kanal bereits im Test-Verzeichnis angelegt existiert,
        'dann diese Channel-Nr. auch für das Logger-File weiterverwenden
        'zbsp. existischer Kanal TE00 hat die Channel-Nr.08
        'so soll der Logger Kanal TE00 immer auch die Channel-Nr. 08 eingetragen bekommen

        i = -1
        ' i walks ChannelsToWrite in the order it was filled, so these blocks must keep the order
        ' Tempr, Humi, Aux1, Aux2. An unmatched channel gets the next number and is appended to
        ' TestDirChannels so the rewritten .CHN lists it: in a folder with 3 channels, a new Tempr
        ' gets number 4 and file TestName.004.
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Tempr Then
            i = i + 1
            If ChannelsToWrite(i).ChannelNumber = 0 Then
                ChannelsToWrite(i).ChannelNumber = ChannelsInTestDir + 1
                TestDirChannels(ChannelsInTestDir).ChannelNumber = ChannelsInTestDir + 1
                TestDirChannels(ChannelsInTestDir).ChannelCode = ChannelsToWrite(i).ChannelCode
                ChannelsInTestDir = ChannelsInTestDir + 1
            Else
                'Parameter müssen überschrieben werden
            End If

        End If
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Humi Then
            i = i + 1
            If ChannelsToWrite(i).ChannelNumber = 0 Then
                ChannelsToWrite(i).ChannelNumber = ChannelsInTestDir + 1
                TestDirChannels(ChannelsInTestDir).ChannelNumber = ChannelsInTestDir + 1
                TestDirChannels(ChannelsInTestDir).ChannelCode = ChannelsToWrite(i).ChannelCode
                ChannelsInTestDir = ChannelsInTestDir + 1
            Else
                'Parameter müssen überschrieben werden
            End If
        End If
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux1 Then
            i = i + 1
            If ChannelsToWrite(i).ChannelNumber = 0 Then
                ChannelsToWrite(i).ChannelNumber = ChannelsInTestDir + 1
                TestDirChannels(ChannelsInTestDir).ChannelNumber = ChannelsInTestDir + 1
                TestDirChannels(ChannelsInTestDir).ChannelCode = ChannelsToWrite(i).ChannelCode
                ChannelsInTestDir = ChannelsInTestDir + 1
            Else
                'Parameter müssen überschrieben werden
            End If
        End If
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux2 Then
            i = i + 1
            If ChannelsToWrite(i).ChannelNumber = 0 Then
                ChannelsToWrite(i).ChannelNumber = ChannelsInTestDir + 1
                TestDirChannels(ChannelsInTestDir).ChannelNumber = ChannelsInTestDir + 1
                TestDirChannels(ChannelsInTestDir).ChannelCode = ChannelsToWrite(i).ChannelCode
                ChannelsInTestDir = ChannelsInTestDir + 1
            Else
                'Parameter müssen überschrieben werden
            End If
        End If

        'Writing the iso channel data
        Dim VectorIdx As Integer
        ' VectorIdx follows the same fill order as ChannelsToWrite to pick each file's code and
        ' number.
        VectorIdx = -1
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Tempr Then
            VectorIdx = VectorIdx + 1
            ' The file name is TestName, a dot, then the channel number as three digits, e.g.
            ' TESTA.004.
            sw = New StreamWriter(FolderPath + Path.DirectorySeparatorChar + TestName + "." + ChannelsToWrite(VectorIdx).ChannelNumber.ToString("D03"))
            sw.WriteLine("Channel code                :" + ChannelsToWrite(VectorIdx).ChannelCode)
            sw.WriteLine("Name of the channel         :Temperature")
            sw.WriteLine("Unit                        :C")
            sw.WriteLine("Sampling interval           :" + Me.LogIntervalSeconds.ToString)
            sw.WriteLine("Time of first sample        :0.0")
            sw.WriteLine(".Local time of first sample :" + DataDateTime.ToString("yyyy-MM-dd HH:mm:ss"))
            sw.WriteLine("Number of samples           :" + DataLength.ToString)
            sw.WriteLine("Data status                 :ok")
            For i = Tempr.ValidStartIdx To Tempr.ValidEndIdx
                sw.WriteLine(Me.Tempr.Value(i).ToString("F01", fmtOut))
            Next
            sw.Close()
        End If
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Humi Then
            VectorIdx = VectorIdx + 1
            sw = New StreamWriter(FolderPath + Path.DirectorySeparatorChar + TestName + "." + ChannelsToWrite(VectorIdx).ChannelNumber.ToString("D03"))
            sw.WriteLine("Channel code                :" + ChannelsToWrite(VectorIdx).ChannelCode)
            sw.WriteLine("Name of the channel         :% Humidity")
            ' Humidity is written with unit "1".
            sw.WriteLine("Unit                        :1")
            sw.WriteLine("Sampling interval           :" + Me.LogIntervalSeconds.ToString)
            sw.WriteLine("Time of first sample        :0.0")
            sw.WriteLine(".Local time of first sample :" + DataDateTime.ToString("yyyy-MM-dd HH:mm:ss"))
            sw.WriteLine("Number of samples           :" + DataLength.ToString)
            sw.WriteLine("Data status                 :ok")
            For i = Me.Humi.ValidStartIdx To Me.Humi.ValidEndIdx
                sw.WriteLine(Me.Humi.Value(i).ToString("F01", fmtOut))
            Next
            sw.Close()
        End If
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux1 Then
            VectorIdx = VectorIdx + 1
            sw = New StreamWriter(FolderPath + Path.DirectorySeparatorChar + TestName + "." + ChannelsToWrite(VectorIdx).ChannelNumber.ToString("D03"))
            sw.WriteLine("Channel code                :" + ChannelsToWrite(VectorIdx).ChannelCode)
            sw.WriteLine("Name of the channel         :Temperature")
            sw.WriteLine("Unit                        :C")
            sw.WriteLine("Sampling interval           :" + Me.LogIntervalSeconds.ToString)
            sw.WriteLine("Time of first sample        :0.0")
            sw.WriteLine(".Local time of first sample :" + DataDateTime.ToString("yyyy-MM-dd HH:mm:ss"))
            sw.WriteLine("Number of samples           :" + DataLength.ToString)
            sw.WriteLine("Data status                 :ok")
            For i = AuxTempr1.ValidStartIdx To AuxTempr1.ValidEndIdx
                sw.WriteLine(Me.AuxTempr1.Value(i).ToString("F01", fmtOut))
            Next
            sw.Close()

        End If
        If Me.ReadoutInfo.SensorsCompleted And eLogSensor.Aux2 Then
            VectorIdx = VectorIdx + 1
            sw = New StreamWriter(FolderPath + Path.DirectorySeparatorChar + TestName + "." + ChannelsToWrite(VectorIdx).ChannelNumber.ToString("D03"))
            sw.WriteLine("Channel code                :" + ChannelsToWrite(VectorIdx).ChannelCode)
            sw.WriteLine("Name of the channel         :Temperature")
            sw.WriteLine("Unit                        :C")
            sw.WriteLine("Sampling interval           :" + Me.LogIntervalSeconds.ToString)
            sw.WriteLine("Time of first sample        :0.0")
            sw.WriteLine(".Local time of first sample :" + DataDateTime.ToString("yyyy-MM-dd HH:mm:ss"))
            sw.WriteLine("Number of samples           :" + DataLength.ToString)
            sw.WriteLine("Data status                 :ok")
            For i = AuxTempr2.ValidStartIdx To AuxTempr2.ValidEndIdx
                sw.WriteLine(Me.AuxTempr2.Value(i).ToString("F01", fmtOut))
            Next
            sw.Close()
        End If

        'Writing the iso channellist

        sw = New StreamWriter(FolderPath + Path.DirectorySeparatorChar + TestName + ".CHN")
        ' The .CHN file is rewritten in full from TestDirChannels, which holds the channels read
        ' earlier plus the new ones. The padded labels put the colon at index 28, which
        ' GetIsochannelList relies on when reading.
        sw.WriteLine("Number of channels          :" + ChannelsInTestDir.ToString)
        For i = 1 To ChannelsInTestDir
            sw.WriteLine("Name of channel " + TestDirChannels(i - 1).ChannelNumber.ToString("D03") + "         :" + TestDirChannels(i - 1).ChannelCode)
        Next
        sw.Close()
        Return True
    End Function

    'Die CHN-Datei im ISO-Verzeichnis enthält die ISO-Kanäle, die im Verzeichnis vorhanden sind
    Private Function GetIsochannelList(ByVal IsoDir As String, ByVal TestName As String, ByRef ChannelList() As tIsoFileInfo) As Integer
        Dim sr As StreamReader = Nothing
        Dim s As String = Nothing
        Dim i As Integer
        Dim ChannelsFound As Integer
        Dim IsoEntry As String
        Try
            s = IsoDir
            s = s + Path.DirectorySeparatorChar + TestName + ".CHN"
            sr = New StreamReader(s)
            ' The count starts at index 29, right after the colon at index 28 of the padded label
            ' written by WriteDataToIso.
            ChannelsFound = Integer.Parse(sr.ReadLine.Substring(29))
        Catch ex As Exception
            ChannelsFound = 0
            If sr IsNot Nothing Then
                sr.Close()
            End If
            Return ChannelsFound
        End Try

        ' This loop is outside the Try block above, so a short or malformed entry line throws to
        ' the caller, after the file is closed.
        Try
            For i = 0 To ChannelsFound - 1
                IsoEntry = sr.ReadLine
                ' In "Name of channel 004         :CODE" the number sits at indexes 16 to 18 and
                ' the code starts at index 29.
                ChannelList(i).ChannelCode = IsoEntry.Substring(29)
                ChannelList(i).ChannelNumber = Integer.Parse(IsoEntry.Substring(16, 3))
            Next
        Finally
            sr.Close()
        End Try
        Return ChannelsFound
    End Function
End Class

' Talks to one logger sensor over the bus object inherited as Bif: it reads and writes its TEDS
' configuration string, takes single measurements, and pulls the logged history in blocks of 32
' records. The configuration travels as a fixed hex field followed by location, calibration date
' and user text. ParseTedsFromString fills Teds1401H and BaseTeds from that string, and
' TedsToString builds the same layout back, which is either sent to the sensor or saved as a
' backup file. A readout starts with BeginReadoutData; each block query then reports to
' ReadoutCallback, which decodes into the shared Temp, Humi and AuxTemp arrays and schedules the
' next block through ReadoutTimer until enough points arrive. WriteDataToCsv and WriteDataToIso
' then write those arrays out oldest first, with timestamps counted back from TimeFirstSample by
' the parsed log interval.
Imports System.IO


Public Class clIXRARIX1401H
    Inherits clIXRARIX1400Sensor
    ''' <summary>
    ''' Holds the sensor settings decoded by ParseTedsFromString. TedsToString writes back only the
    ''' calibration, battery, consumption, interval and aux fields, so LogEvents, Uptime and
    ''' RemainingLife are only read or derived when parsing.
    ''' </summary>
    Public Structure tTeds1401H
        Dim LogEvents As Integer
        Dim Uptime As Integer
        Dim CalTofs As Short
        Dim BatCap As Byte
        Dim RemainingLife As Short
        Dim Consumption As Byte
        Dim LogIntervalUnit As eLogIntervalUnits
        Dim LogIntervalValue As Integer
        Dim AuxSensorType As eAuxTypes
        Dim CalAuxOfs As Short
    End Structure

    ''' <summary>
    ''' On the wire these are the codes 2 for seconds, 3 for minutes and 5 for hours, so the enum
    ''' value is not the wire code.
    ''' </summary>
    Public Enum eLogIntervalUnits
        seconds = 0
        minutes = 1
        hours = 2
    End Enum

    ''' <summary>
    ''' Encoded in the two top bits of the aux byte: 10 gives KTY16, 11 gives ADURAW, and 00 or 01
    ''' leave NONE.
    ''' </summary>
    Public Enum eAuxTypes
        NONE = 0
        KTY16 = 1
        ADURAW = 2
    End Enum

    ''' <summary>
    ''' One line of a .CHN channel list; ChannelNumber 0 marks a channel that has not been numbered
    ''' yet.
    ''' </summary>
    Private Structure tIsoFileInfo
        Dim ChannelCode As String
        Dim ChannelNumber As Integer
    End Structure

    Public Teds1401H As tTeds1401H
    ''' <summary>
    ''' Readout buffers indexed by record, with block n landing at n*32 onward. Index 0 is the
    ''' newest sample, because the writers subtract i intervals from TimeFirstSample. The 4001 slots
    ''' cover the 2720-record cap.
    ''' </summary>
    Public Temp(4000) As Single
    Public Humi(4000) As Single
    Public AuxTemp(4000) As Single
    ''' <summary>
    ''' Clamped copy of the caller's request; the readout finishes once DataPointsAvailable reaches
    ''' it.
    ''' </summary>
    Private DataPointsRequested As Integer
    Public DataPointsAvailable As Integer
    ''' <summary>
    ''' Number of the 32-record block being fetched, not a record index.
    ''' </summary>
    Private CurrentRecord As Integer
    ''' <summary>
    ''' Set when a readout starts, and treated by both file writers as the time of record 0.
    ''' </summary>
    Public TimeFirstSample As Date

    ''' <summary>
    ''' Raised from ReadoutCallback: pending after each full block that still leaves points missing,
    ''' success once enough points are in, and failed on timeout, on bus failure, or when a short
    ''' block arrives before the request is met.
    ''' </summary>
    Public Event ReadoutProgress(ByVal Status As clIXRARIX1400Bif.eBifStatus, ByVal DataPointsCompleted As Integer, ByVal DataPointsRequested As Integer)
    ''' <summary>
    ''' Polled by ReadoutCallback; setting it passes DoAbort back to the bus object and keeps the
    ''' next block from being scheduled.
    ''' </summary>
    Public AbortReadout As Boolean
    ''' <summary>
    ''' A Forms timer, so its Tick runs on the UI message loop; it delays the next block query by 50
    ''' ms.
    ''' </summary>
    Private WithEvents ReadoutTimer As New System.Windows.Forms.Timer

    Public Sub New(ByVal MyAdr As Char, ByVal BusInterface As clIXRARIX1400Bif)
        MyBase.New(MyAdr, BusInterface)
    End Sub

    ''' <summary>
    ''' Linear conversion plus the signed calibration offset in tenths: raw 1600 with CalTofs -2
    ''' gives -38.4 + 62.72 - 0.2 = 24.12.
    ''' </summary>
    Private Function SHT15TempLin(ByVal raw As Integer) As Single
        Return -38.4 + 0.0392 * raw + 0.1 * Teds1401H.CalTofs
    End Function

    ''' <summary>
    ''' Quadratic in the raw reading, then corrected by the distance from 25 degrees: raw 100 at 25
    ''' degrees gives -4 + 64.8 - 7.2 = 53.6. It needs the converted temperature, and a NaN
    ''' temperature makes the result NaN.
    ''' </summary>
    Private Function SHT15HumiLin(ByVal rawhumi As Integer, ByVal Temp As Single) As Single
        Dim RH1 As Single = -4.0 + 0.648 * rawhumi - 0.00072 * rawhumi * rawhumi
        Return (Temp - 25) * (0.01 + 0.00008 * rawhumi) + RH1
    End Function

    ''' <summary>
    ''' Turns the raw reading into a resistance, solves a quadratic for the temperature relative to
    ''' 25, then adds CalAuxOfs in tenths.
    ''' </summary>
    Private Function KTY16Lin(ByVal raw As Integer) As Single
        Dim Resistance As Double
        Dim Mytemp As Double

        ' Clamping to 45000 keeps the divisor 65535 - raw positive; it caps the resistance near
        ' 4383 and the output near 142.3 before the offset is added.
        If raw > 45000 Then
            raw = 45000
        End If
        Resistance = (raw * 2000.0) / (65535 - raw)
        ' All raw values under 21845 map to 1000, so the lowest output is about -53.7 before the
        ' offset is added.
        If Resistance < 1000 Then
            Resistance = 1000
        End If
        ' At a resistance of exactly 2000 the root equals 0.00788 and this term is 0, which gives
        ' 25 after the next line.
        Mytemp = (Math.Sqrt(0.00788 * 0.00788 - 4 * 0.00001937 + 0.00007748 * Resistance / 2000.0) - 0.00788) / 2 / 0.00001937
        Mytemp = Mytemp + 25 + Teds1401H.CalAuxOfs / 10.0

        Return Mytemp
    End Function

    ''' <summary>
    ''' Returns 0 when the unit holds none of the three enum values. Example: 5 minutes gives 300.
    ''' </summary>
    Public ReadOnly Property LogIntervalSeconds() As Integer
        Get
            If Teds1401H.LogIntervalUnit = eLogIntervalUnits.hours Then
                Return Teds1401H.LogIntervalValue * 3600
            ElseIf Teds1401H.LogIntervalUnit = eLogIntervalUnits.minutes Then
                Return Teds1401H.LogIntervalValue * 60
            ElseIf Teds1401H.LogIntervalUnit = eLogIntervalUnits.seconds Then
                Return Teds1401H.LogIntervalValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Expects a number, one space, then the unit min, h or d: '5 min' gives 300 and '2 h' gives
    ''' 7200. Any other unit, seconds included, throws FormatException, and input without a space
    ''' fails on SplitStr(1).
    ''' </summary>
    Public Function ParseSecondsFromString(ByVal s As String) As Integer
        Dim Result As Integer
        Dim SplitStr() As String
        SplitStr = s.Split(New [Char]() {" "c})
        Result = Integer.Parse(SplitStr(0))
        If SplitStr(1) = "min" Then
            Result *= 60
        ElseIf SplitStr(1) = "h" Then
            Result *= 3600
        ElseIf SplitStr(1) = "d" Then
            Result *= 86400
        Else
            Throw New System.FormatException("Parse error at " & s)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Hours the log buffer lasts: the interval times 2720 records without aux or 1632 with aux,
    ''' the same caps BeginReadoutData uses. For NONE at 5 minutes: 2720*5/60 is about 226.7 hours.
    ''' </summary>
    Public Function LogBuflenHours(ByVal auxtype As eAuxTypes, ByVal unit As eLogIntervalUnits, ByVal value As Integer) As Single
        Dim bufsamples As Double
        If auxtype = eAuxTypes.NONE Then
            bufsamples = 2720 * value
        Else
            bufsamples = 1632 * value
        End If
        If unit = eLogIntervalUnits.seconds Then
            Return bufsamples / 3600
        ElseIf unit = eLogIntervalUnits.minutes Then
            Return bufsamples / 60
        Else
            Return bufsamples
        End If
    End Function

    ''' <summary>
    ''' The 'e' reply must be exactly 36 characters and the 's' reply at least 12; with the leading
    ''' '!' added, that gives the 49 characters ParseTedsFromString requires. Any failure throws
    ''' before IsTedsValid is set.
    ''' </summary>
    Public Overrides Sub ReadTedsFromSensor()
        Dim RetStr As String
        Bif.Query("  #" & BaseTeds.MyAdr & "e", RetStr, 2500, True)
        If RetStr.Length <> 36 Then Throw New IXRARIX1400Exception("[RDT02] Teds Syntax error: " & RetStr)
        Dim RetStrExt As String
        Bif.Query("  #" & BaseTeds.MyAdr & "s", RetStrExt, 2000, True)
        If RetStrExt.Length < 12 Then Throw New IXRARIX1400Exception("[RDT04] Teds Syntax error: " & RetStrExt)
        ParseTedsFromString("!" & RetStr & RetStrExt)
        IsTedsValid = True
    End Sub

    ''' <summary>
    ''' Reads '!', then a fixed 36-character field, then 'location:date:user'. Mid is 1-based while
    ''' Substring is 0-based, so Mid(s, 7, 2) is the same text as s.Substring(6, 2).
    ''' </summary>
    Private Sub ParseTedsFromString(ByVal s As String)
        If s.Length < 49 Then
            Throw New IXRARIX1400Exception("[PTST01] Teds format error: " & s)
        End If
        If s.Chars(0) <> "!" Then
            Throw New IXRARIX1400Exception("[PTST02] Teds format error: " & s)
        End If
        s = s.Remove(0, 1)

        ' Characters 1-6 hold the event count in hex; characters 19-20 hold the address, which
        ' this parser leaves alone.
        Teds1401H.LogEvents = Integer.Parse(s.Substring(0, 6), Globalization.NumberStyles.AllowHexSpecifier)
        ' SN and MyAdr ignored

        Dim Temp As Byte
        Dim LogEvMul As Byte
        Dim LogEvLvl As Byte
        Dim LogEvID As Byte
        Dim UptMon As Byte
        Dim UptDays As Byte

        Temp = Val("&H" & Mid(s, 7, 2))
        ' Splits the byte into its top two bits, next two bits and low nibble: 0x25 gives 0, 2 and
        ' 5.
        LogEvMul = Temp \ 64
        LogEvLvl = (Temp And 63) \ 16
        LogEvID = Temp And 15

        Temp = Val("&H" & Mid(s, 9, 2))
        ' (Temp And 31) \ 16 is only ever 0 or 1. The uptime is a weighted sum of these digits:
        ' UptMon 0, UptDays 3, LogEvLvl 2 and LogEvID 5 give 0 + 60 + 20 + 4 = 84.
        UptMon = (Temp And 31) \ 16
        UptDays = Temp And 15
        Teds1401H.Uptime = 300 * UptMon + 30 * (UptDays - 1) + 10 * LogEvLvl + 1 * (LogEvID - 1)

        ' Four hex pairs become the four serial characters. TedsToString writes them back with
        ' Asc, so the serial needs at least four characters.
        BaseTeds.Serial = Chr(Val("&H" & Mid(s, 11, 2))) & Chr(Val("&H" & Mid(s, 13, 2))) & Chr(Val("&H" & Mid(s, 15, 2))) & Chr(Val("&H" & Mid(s, 17, 2)))

        Temp = Val("&H" & Mid(s, 21, 2))
        ' The byte is signed: 0xFE (254) becomes -2, which shifts the temperature by -0.2.
        If Temp > 127 Then
            Teds1401H.CalTofs = Temp - 256
        Else
            Teds1401H.CalTofs = Temp
        End If

        Teds1401H.BatCap = Val("&H" & Mid(s, 23, 2))
        Teds1401H.Consumption = Val("&H" & Mid(s, 25, 2))
        ' Skip RFU
        Temp = Val("&H" & Mid(s, 29, 1))
        Temp = 10 * Temp + Val("&H" & Mid(s, 30, 1))
        Teds1401H.LogIntervalValue = 100 - Temp
        ' Wire codes 2, 3 and 5 map to seconds, minutes and hours; any other code leaves
        ' LogIntervalUnit as it was.
        Temp = Val("&H" & Mid(s, 31, 2)) - 2
        If Temp = 0 Then
            Teds1401H.LogIntervalUnit = eLogIntervalUnits.seconds
        ElseIf Temp = 1 Then
            Teds1401H.LogIntervalUnit = eLogIntervalUnits.minutes
        ElseIf Temp = 3 Then
            Teds1401H.LogIntervalUnit = eLogIntervalUnits.hours
        End If

        Temp = Val("&H" & Mid(s, 33, 2))
        ' The low six bits hold a signed offset from -32 to 31. For 0xBE the low bits are 62,
        ' giving -2, and the top bits are 128, giving KTY16.
        Dim AuxOpts As Byte = Temp And 63
        If AuxOpts > 31 Then
            Teds1401H.CalAuxOfs = AuxOpts - 64
        Else
            Teds1401H.CalAuxOfs = AuxOpts
        End If
        Temp = Temp And 192
        Teds1401H.AuxSensorType = eAuxTypes.NONE
        If Temp = 128 Then
            Teds1401H.AuxSensorType = eAuxTypes.KTY16
        ElseIf Temp = 192 Then
            Teds1401H.AuxSensorType = eAuxTypes.ADURAW
        End If

        Dim total As Double
        Dim loggingcurrent As Double
        Dim samplecurrent As Double
        Dim avgsamples As Double
        ' Steady draw is Consumption / 16 with a floor of 8, and the per-sample cost is the low
        ' nibble times 20 with a floor of 50. For 0x35: 3.3125 rises to 8, and 5*20 = 100.
        loggingcurrent = Teds1401H.Consumption / 16
        If loggingcurrent < 8 Then loggingcurrent = 8
        samplecurrent = (Teds1401H.Consumption And &HF) * 20
        If samplecurrent < 50 Then samplecurrent = 50
        total = Teds1401H.Uptime * 24.0 * 3600 * loggingcurrent  ' total uA inside uptime
        total = total + Math.Abs(Teds1401H.LogEvents) * samplecurrent  ' uA for sampling events
        ' avgsamples becomes samples per day with a minimum of 1, e.g. 1440/15 = 96 at 15 minutes;
        ' any unit other than minutes or hours counts as seconds.
        If Teds1401H.LogIntervalUnit = eLogIntervalUnits.minutes Then
            avgsamples = 24.0 * 60.0
        ElseIf Teds1401H.LogIntervalUnit = eLogIntervalUnits.hours Then
            avgsamples = 24.0
        Else
            avgsamples = 24.0 * 3600.0
        End If
        avgsamples /= Teds1401H.LogIntervalValue ' how many samples fit into 1 day
        If avgsamples < 1 Then
            avgsamples = 1
        End If
        ' BatCap*3,000,000 minus the use so far, divided by one day's use, gives the remaining
        ' days, in line with Uptime being multiplied as days above. Results under 0.5 become 0,
        ' and the Double is then converted into the Short.
        total = (Teds1401H.BatCap * 1000.0 * 3000.0 - total) / (avgsamples * samplecurrent + loggingcurrent * 24 * 3600) ' solve for uptime
        If total < 1 / 2 Then total = 0
        Teds1401H.RemainingLife = total

        ' Space ignored
        Dim loc1, loc2 As Integer
        ' Location starts at index 36 of the stripped string and runs to the first ':'. That colon
        ' must lie past index 36, so an empty location fails, and trailing spaces are trimmed. A
        ' missing second ':' makes IndexOf return -1 and throws.
        loc1 = s.IndexOf(":")
        If loc1 < 37 Then Throw New IXRARIX1400Exception("[PTST03] Teds format error: " & s)
        BaseTeds.Location = s.Substring(36, loc1 - 36).TrimEnd(" "c)
        loc2 = s.IndexOf(":", loc1 + 1)
        If loc2 < loc1 Then Throw New IXRARIX1400Exception("[PTST04] Teds format error: " & s)
        Try
            ' A date that does not parse falls back to the earliest DateTime instead of failing;
            ' all text after the second ':' becomes UserStr.
            BaseTeds.CalDate = DateTime.Parse(s.Substring(loc1 + 1, loc2 - loc1 - 1))
        Catch
            BaseTeds.CalDate = DateTime.Parse("0001-01-01")
        End Try
        BaseTeds.UserStr = s.Substring(loc2 + 1)
    End Sub

    Public Overrides Sub WriteTedsToSensor()
        WriteTedsToSensor(BaseTeds.MyAdr)
    End Sub

    ''' <summary>
    ''' Sends two writes, and each must answer OK. After the '!' is removed, characters 10-35
    ''' (serial through the check byte) go with '$', then the location, date and user text go with
    ''' 'S'. The first ten characters are never sent.
    ''' </summary>
    Public Overrides Sub WriteTedsToSensor(ByVal SensAdr As Char)
        Dim RetStr As String
        Dim tedsstr As String = TedsToString()

        tedsstr = tedsstr.Remove(0, 1)
        Bif.Query("  #" & SensAdr & "$" & tedsstr.Substring(10, 26) & vbLf, RetStr, 5000, True)
        If RetStr <> "OK" Then Throw New IXRARIX1400Exception("[WRT04] TEDS write error: " & RetStr)
        Bif.Query("  #" & SensAdr & "S" & tedsstr.Substring(36) & vbLf, RetStr, 2000, True)
        If RetStr <> "OK" Then Throw New IXRARIX1400Exception("[WRT03] TEDS write error: " & RetStr)
    End Sub

    ''' <summary>
    ''' The backup file is named IXRARIX1401H&lt;serial&gt;.tbk and holds the TedsToString form.
    ''' </summary>
    Public Overrides Sub ReadTedsFromFile(ByVal FilePath As String, ByVal Serial As String)
        Dim sr As StreamReader

        ' Adds a separator only when it is missing, then appends the fixed name built from the
        ' Serial argument. The text must keep the leading '!' that TedsToString writes.
        Dim realFilePath As String = FilePath
        If Not realFilePath.EndsWith(Path.DirectorySeparatorChar) Then
            realFilePath += Path.DirectorySeparatorChar
        End If
        realFilePath += "IXRARIX1401H" & Serial & ".tbk"

        sr = New StreamReader(realFilePath)
        Dim s As String = sr.ReadToEnd()
        sr.Close()

        ParseTedsFromString(s)
    End Sub

    Public Overrides Sub WriteTedsToFile(ByVal FilePath As String)
        Dim sw As StreamWriter

        Dim realFilePath As String = FilePath
        If Not realFilePath.EndsWith(Path.DirectorySeparatorChar) Then
            realFilePath += Path.DirectorySeparatorChar
        End If
        ' Named from BaseTeds.Serial, so ReadTedsFromFile finds the file when given the same
        ' serial.
        realFilePath += "IXRARIX1401H" & BaseTeds.Serial & ".tbk"

        sw = New StreamWriter(realFilePath)
        sw.Write(TedsToString())
        sw.Close()
    End Sub

    ''' <summary>
    ''' Builds '!', ten zeros, serial, address, calibration, battery, consumption, '00', interval,
    ''' unit, aux and check: 36 characters after the '!'. The location, date and user text follow,
    ''' matching what ParseTedsFromString reads. The ten zeros fill the event and uptime positions.
    ''' </summary>
    Private Function TedsToString() As String
        Dim Temp As Integer
        Dim Temp2 As Byte
        Dim Temp3 As Byte
        Dim Temp4 As Byte
        Dim Temp5 As Byte
        Dim LogEvLvl As Byte
        Dim LogEvID As Byte

        Dim Result As String
        Result = "!"
        Result = Result & "0000000000"
        Result = Result & Asc(BaseTeds.Serial.Chars(0)).ToString("X2")
        Result = Result & Asc(BaseTeds.Serial.Chars(1)).ToString("X2")
        Result = Result & Asc(BaseTeds.Serial.Chars(2)).ToString("X2")
        Result = Result & Asc(BaseTeds.Serial.Chars(3)).ToString("X2")
        Result = Result & Asc(BaseTeds.MyAdr).ToString("X2")
        ' Inverse of the parser's signed byte: -2 is written as 254, 'FE'.
        If Teds1401H.CalTofs >= 0 Then Temp2 = Teds1401H.CalTofs Else Temp2 = Teds1401H.CalTofs + 256
        Result = Result & Temp2.ToString("X2")
        Result = Result & Teds1401H.BatCap.ToString("X2")
        Result = Result & Teds1401H.Consumption.ToString("X2")
        Result = Result & "00"
        Temp = 0
        ' Splits 100 - value into a tens nibble and a units nibble: interval 15 gives 85, written
        ' as '85'.
        LogEvLvl = (100 - Teds1401H.LogIntervalValue) \ 10
        LogEvID = (100 - Teds1401H.LogIntervalValue) Mod 10
        Temp2 = 16 * LogEvLvl + LogEvID
        Temp = Temp + Temp2
        ' Enum values 0 and 1 become wire codes 2 and 3; hours is forced to 5 because 2 + 2 would
        ' give 4.
        Temp3 = Teds1401H.LogIntervalUnit + 2
        If Teds1401H.LogIntervalUnit = eLogIntervalUnits.hours Then Temp3 = 5
        Temp = Temp + Temp3
        ' Negative offsets use six-bit two's complement (-2 becomes 62) and are ORed under the
        ' sensor-type bits: KTY16 with -2 gives 128 Or 62 = 190, 'BE'.
        If Teds1401H.CalAuxOfs < 0 Then
            Temp4 = 64 + Teds1401H.CalAuxOfs
        Else
            Temp4 = Teds1401H.CalAuxOfs
        End If
        If Teds1401H.AuxSensorType = eAuxTypes.KTY16 Then
            Temp5 = 128
        ElseIf Teds1401H.AuxSensorType = eAuxTypes.ADURAW Then
            Temp5 = 128 + 64
        Else
            Temp5 = 0
        End If
        Temp5 = Temp5 Or Temp4
        Temp = Temp + Temp5
        ' The check byte makes the three config bytes plus itself sum to 0 mod 256: 0x85 + 0x03 +
        ' 0xBE = 326, which is 70 mod 256, so the check is 186 ('BA'). The parser steps over this
        ' byte.
        Temp = Temp Mod 256
        If Temp <> 0 Then
            Temp = 256 - Temp
        End If
        Result = Result & Temp2.ToString("X2")
        Result = Result & Temp3.ToString("X2")
        Result = Result & Temp5.ToString("X2")
        Result = Result & Temp.ToString("X2")
        ' Ende statisch
        ' An empty location still leaves characters before the first ":", as the parser needs.
        Result = Result & BaseTeds.Location.PadRight(8)
        Result = Result & ":"
        ' Written year-month-day so that DateTime.Parse in the parser reads it back.
        Result = Result & BaseTeds.CalDate.ToString("yyyy-MM-dd")
        Result = Result & ":"
        BaseTeds.UserStr.PadRight(8)
        Result = Result & BaseTeds.UserStr
        Return Result
    End Function

    ''' <summary>
    ''' Temperature is converted first because the humidity compensation needs it. Aux is converted
    ''' only for KTY16, passed raw for ADURAW, and otherwise set to 65535.
    ''' </summary>
    Public Sub ReadMeasurement(ByRef Temp As Single, ByRef Humi As Single, ByRef Aux As Single)
        Dim RawTemp As Integer
        Dim RawHumi As Integer
        Dim RawAux As Integer
        ReadRawValues(RawTemp, RawHumi, RawAux)
        Temp = SHT15TempLin(RawTemp)
        Humi = SHT15HumiLin(RawHumi, Temp)
        If Teds1401H.AuxSensorType = eAuxTypes.KTY16 Then
            Aux = KTY16Lin(RawAux)
        ElseIf Teds1401H.AuxSensorType = eAuxTypes.ADURAW Then
            Aux = RawAux
        Else
            Aux = 65535          ' NaN
        End If
    End Sub

    ''' <summary>
    ''' The reply is 'TTTT?HH' (7 characters) without aux or 'TTTT?HH?AAAA' (12) with aux, with hex
    ''' fields at offsets 0, 5 and 8; the separator characters are not checked. Without aux, RawAux
    ''' is 0xFFFF, and any other reply length throws.
    ''' </summary>
    Public Sub ReadRawValues(ByRef RawTemp As Integer, ByRef RawHumi As Integer, ByRef RawAux As Integer)
        Dim RetStr As String
        Bif.Query("  #" & BaseTeds.MyAdr & "m", RetStr, 2000)
        If RetStr.Length = 7 Then
            RawTemp = Integer.Parse(RetStr.Substring(0, 4), Globalization.NumberStyles.AllowHexSpecifier)
            RawHumi = Integer.Parse(RetStr.Substring(5, 2), Globalization.NumberStyles.AllowHexSpecifier)
            RawAux = &HFFFF
        ElseIf RetStr.Length = 12 Then
            RawTemp = Integer.Parse(RetStr.Substring(0, 4), Globalization.NumberStyles.AllowHexSpecifier)
            RawHumi = Integer.Parse(RetStr.Substring(5, 2), Globalization.NumberStyles.AllowHexSpecifier)
            RawAux = Integer.Parse(RetStr.Substring(8, 4), Globalization.NumberStyles.AllowHexSpecifier)
        Else
            Throw New IXRARIX1400Exception("[RRV02] Answer format error: " & RetStr)
        End If
    End Sub

    ''' <summary>
    ''' Each record is ':', four hex temperature digits, a separator and two hex humidity digits, 8
    ''' characters in all; with an aux sensor a separator and four hex aux digits follow, 13 in all.
    ''' Decoding stops at the first character that is not ':' or near the end of the string, and
    ''' values go to startidx plus the record count.
    ''' </summary>
    Private Function DecodeRecords(ByVal recstr As String, ByVal startidx As Integer) As Integer
        ' Zaehlt die tatsaechlich decodierten Records (eigentlich nur zur Sicherheit)
        Dim idx As Integer
        Dim recnt As Integer
        Dim RawTemp As Integer
        Dim RawHumi As Integer
        Dim RawAux As Integer
        Dim valt As Single

        recnt = 0
        If recstr = "" Then Return 0

        idx = 1
        Do
            If Mid(recstr, idx, 1) <> ":" Then Exit Do
            RawTemp = Val("&H" & Mid(recstr, idx + 1, 4))
            valt = SHT15TempLin(RawTemp)
            ' Temperatures below -20 become NaN, which also makes that record's humidity NaN.
            If valt < -20 Then valt = Single.NaN
            Me.Temp(recnt + startidx) = valt
            RawHumi = Val("&H" & Mid(recstr, idx + 6, 2))
            valt = SHT15HumiLin(RawHumi, Me.Temp(recnt + startidx))
            ' Humidity above 110 becomes NaN; values between 100 and 110 are clipped to 100.
            If valt > 110 Then
                valt = Single.NaN
            ElseIf valt > 100 Then
                valt = 100
            End If
            Me.Humi(recnt + startidx) = valt
            RawAux = Val("&H" & Mid(recstr, idx + 9, 4))
            If Teds1401H.AuxSensorType = eAuxTypes.KTY16 Then
                ' Val reads four hex digits as a signed 16-bit value, so a negative result gets
                ' 65536 added; readings above 65520 become NaN.
                If RawAux < 0 Then RawAux += 65536
                If RawAux > 65520 Then
                    valt = Single.NaN
                Else
                    valt = KTY16Lin(RawAux)
                End If
                AuxTemp(recnt + startidx) = valt
                ' The extra 5 covers the aux field, so the stride is 13 with aux and 8 without;
                ' without aux, AuxTemp is left untouched.
                idx += 5
            ElseIf Teds1401H.AuxSensorType = eAuxTypes.ADURAW Then
                AuxTemp(recnt + startidx) = RawAux
                idx += 5
            End If
            idx += 8
            recnt += 1
        Loop While idx < Len(recstr) - 1

        Return recnt
    End Function

    ''' <summary>
    ''' Fetches block StartRecord, sent as two hex digits, into slots StartRecord*32 onward. Returns
    ''' 0 when exactly 32 records decode and -1 otherwise, since True converts to -1.
    ''' </summary>
    Public Function ReadDecode32Records(ByVal StartRecord As Integer) As Integer
        Dim RetStr As String

        Bif.Query("  #" & BaseTeds.MyAdr & "l" & StartRecord.ToString("X2"), RetStr, 1500)
        Return CType(DecodeRecords(RetStr, StartRecord * 32) <> 32, Integer)
    End Function

    Public Sub ResetLoggerUpTime()
        Dim RetStr As String

        ' Any reply other than OK throws.
        Bif.Query("  #" & BaseTeds.MyAdr & ">" & "<", RetStr, 2000)
        If RetStr <> "OK" Then Throw New IXRARIX1400Exception("[RSL02] Reset Logger failed: " & RetStr)
    End Sub

    ''' <summary>
    ''' Caps the request at 2720 records without aux or 1632 with aux, resets the counters, and
    ''' starts the async query of block 00; every later step runs in ReadoutCallback. Teds1401H must
    ''' be parsed first, because the aux type sets both the cap and the record stride.
    ''' </summary>
    Public Sub BeginReadoutData(ByVal DataPointsRequested As Integer)
        Dim MaxRecords As Integer

        AbortReadout = False
        If Teds1401H.AuxSensorType = eAuxTypes.NONE Then
            MaxRecords = 2720
        Else
            MaxRecords = 1632
        End If
        Me.DataPointsRequested = DataPointsRequested
        If DataPointsRequested > MaxRecords Then Me.DataPointsRequested = MaxRecords
        CurrentRecord = 0
        DataPointsAvailable = 0

        Bif.BeginQuery("  #" & BaseTeds.MyAdr & "l00", 100, 2500, 2, AddressOf ReadoutCallback)
        TimeFirstSample = Now
    End Sub

    ''' <summary>
    ''' Only arms the timer; the next query is sent from ReadoutTimer_Tick after 50 ms.
    ''' </summary>
    Private Sub ProgressReadoutData()
        ReadoutTimer.Interval = 50  ' wegen des Mist-Timer-Objekts
        ReadoutTimer.Start()
    End Sub

    Private Sub ReadoutTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReadoutTimer.Tick
        ' Stopped first so that each tick sends exactly one query; CurrentRecord moves to the next
        ' block before that block is requested.
        ReadoutTimer.Stop()
        CurrentRecord += 1
        Bif.BeginQuery("  #" & BaseTeds.MyAdr & "l" & CurrentRecord.ToString("X2"), 100, 2500, 2, AddressOf ReadoutCallback)
    End Sub

    Private Sub ReadoutCallback(ByVal Status As clIXRARIX1400Bif.eBifStatus, ByVal RetStr As String, ByVal TimeSinceSended As Integer, ByRef DoAbort As Boolean)
        Dim DecodedRecords As Integer

        If AbortReadout Then DoAbort = True

        Select Case Status
            Case clIXRARIX1400Bif.eBifStatus.pending
                ' Gives up after 7500 ms without an answer and reports failed.
                If TimeSinceSended > 7500 Then
                    ' Aufgeben
                    RaiseEvent ReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, DataPointsAvailable, DataPointsRequested)
                    DoAbort = True
                Else
                    ' nix anderes tun als warten auf Completed
                End If
            Case clIXRARIX1400Bif.eBifStatus.failed
                RaiseEvent ReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, DataPointsAvailable, DataPointsRequested)
            Case clIXRARIX1400Bif.eBifStatus.success
                ' Decoded values land at CurrentRecord*32 onward, and the count adds to
                ' DataPointsAvailable.
                DecodedRecords = DecodeRecords(RetStr, CurrentRecord * 32)
                DataPointsAvailable += DecodedRecords
                ' A full block that meets the request reports success with DataPointsRequested as
                ' the count; one that does not reports pending and schedules the next block. A
                ' block shorter than 32 is taken as the end of the log: success if enough points
                ' arrived, failed otherwise.
                If DecodedRecords = 32 Then
                    If DataPointsAvailable >= DataPointsRequested Then
                        ' Fertig, vollstaendig
                        RaiseEvent ReadoutProgress(clIXRARIX1400Bif.eBifStatus.success, DataPointsRequested, DataPointsRequested)
                    Else
                        ' Fertig soweit, es geht aber weiter
                        RaiseEvent ReadoutProgress(clIXRARIX1400Bif.eBifStatus.pending, DataPointsAvailable, DataPointsRequested)
                        ' An abort set during this block ends the chain here, so no further query
                        ' is sent.
                        If Not AbortReadout Then
                            ProgressReadoutData()
                        End If
                    End If
                Else
                    ' Unvollstaendig ist der Datensatz
                    ' dann wars wohl das Ende
                    ' Das Ende findet man heraus, indem man probiert
                    ' Also ob wirklich alle geforderten Datenpunkte da sind oder nicht
                    If DataPointsAvailable >= DataPointsRequested Then
                        ' Fertig, vollstaendig
                        RaiseEvent ReadoutProgress(clIXRARIX1400Bif.eBifStatus.success, DataPointsAvailable, DataPointsRequested)
                    Else
                        ' Na dann wars eben ein Fehler
                        RaiseEvent ReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, DataPointsAvailable, DataPointsRequested)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Replaces each character that Windows forbids in file names with '$'. Because ':' is among
    ''' them, cleaned text can differ from what the sensor stores.
    ''' </summary>
    Private Function CleanBadChars(ByVal s As String) As String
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
    ''' Writes one semicolon-separated file per sensor in RootPath\TestName, named from the first
    ''' two characters of LocationIdentifier plus the location. LocationIdentifier must have at
    ''' least two characters. Numbers use the current culture's decimal separator.
    ''' </summary>
    Public Sub WriteDataToCsv(ByVal RootPath As String, ByVal TestName As String, ByVal LocationIdentifier As String)
        Dim i As Integer
        Dim FullRootPath As String
        Dim tempTime As DateTime
        Dim tempSpan As TimeSpan
        Dim sw As StreamWriter

        ' RootPath is the data folder's own path; only the names below it are cleaned.
        FullRootPath = RootPath
        If Not FullRootPath.EndsWith(Path.DirectorySeparatorChar) Then
            FullRootPath = FullRootPath & Path.DirectorySeparatorChar
        End If
        FullRootPath = FullRootPath & CleanBadChars(TestName)
        System.IO.Directory.CreateDirectory(FullRootPath)

        ' Sind Schrott, aber bid zur Umstellung soll es erstmal so bleiben
        LocationIdentifier = CleanBadChars(LocationIdentifier)
        ' BaseTeds.Location and UserStr are overwritten with the cleaned text, so a later TEDS
        ' write or backup carries the '$' replacements.
        BaseTeds.Location = CleanBadChars(BaseTeds.Location)
        BaseTeds.UserStr = CleanBadChars(BaseTeds.UserStr)

        FullRootPath = FullRootPath & Path.DirectorySeparatorChar & LocationIdentifier.Substring(0, 2) & BaseTeds.Location & ".csv"
        FullRootPath = FullRootPath.Replace("*", "~")
        sw = New StreamWriter(FullRootPath)
        sw.WriteLine("Test object;" & LocationIdentifier.Substring(0, 1) & ";;")
        sw.WriteLine("Seat position;" & LocationIdentifier.Substring(1, 1) & ";;")
        sw.WriteLine("Location;" & BaseTeds.Location & ";;")
        sw.WriteLine("ID;" & BaseTeds.UserStr & ";;")

        If Teds1401H.AuxSensorType = eAuxTypes.KTY16 Then
            sw.WriteLine("Time;Degree C;%rH;AUX Degree C")
        ElseIf Teds1401H.AuxSensorType = eAuxTypes.ADURAW Then
            sw.WriteLine("Time;Degree C;%rH;RAW")
        Else
            sw.WriteLine("Time;Degree C;%rH;")
        End If

        ' Rows run from the oldest record down to index 0, and record i is stamped i intervals
        ' before TimeFirstSample: record 2 at 300 s is ten minutes earlier.
        For i = DataPointsRequested - 1 To 0 Step -1
            tempSpan = TimeSpan.FromSeconds(i * LogIntervalSeconds)
            tempTime = TimeFirstSample.Subtract(tempSpan)
            sw.Write(tempTime.ToString("yyyy-MM-dd HH:mm:ss") & ";")
            sw.Write(Temp(i).ToString("F01") & ";" & Humi(i).ToString("F01") & ";")
            ' NaN in the KTY16 column is written as '-', and raw aux values are written as whole
            ' numbers.
            If Teds1401H.AuxSensorType = eAuxTypes.KTY16 Then
                If Not Single.IsNaN(AuxTemp(i)) Then
                    sw.WriteLine(AuxTemp(i).ToString("F01"))
                Else
                    sw.WriteLine("-")
                End If
            ElseIf Teds1401H.AuxSensorType = eAuxTypes.ADURAW Then
                sw.WriteLine(CType(AuxTemp(i), Integer).ToString())
            Else
                sw.WriteLine("")
            End If
        Next
        sw.Close()
    End Sub

    ''' <summary>
    ''' Writes the temperature, humidity and, when present, aux channel as numbered files
    ''' TestName.NNN under RootPath\TestName, then rewrites the TestName.CHN index. Returns False
    ''' only when the user cancels overwriting existing channels.
    ''' </summary>
    Public Function WriteDataToIso(ByVal RootPath As String, ByVal TestName As String, ByVal LocationIdentifier As String) As Boolean
        Dim ChanList(25) As tIsoFileInfo
        Dim ChanListNew(2) As tIsoFileInfo
        Dim ChanCnt As Integer
        Dim OverwriteChannel As Boolean
        Dim i As Integer
        Dim tempSpan As TimeSpan
        Dim tempTime As DateTime
        Dim NullChannelCnt As Integer
        Dim sw As StreamWriter
        Dim OutPath As String
        ' Fixed en-US formatting with '.' decimals, no grouping and NaN written as NOVALUE,
        ' whatever the machine's culture.
        Dim Numfmt As Globalization.NumberFormatInfo = (New Globalization.CultureInfo("en-US", False)).NumberFormat
        Numfmt.NumberDecimalSeparator = "."
        Numfmt.NumberGroupSeparator = ""
        Numfmt.NaNSymbol = "NOVALUE"

        ' Timestamp of the oldest record, written as the local time of the first sample in every
        ' channel file.
        tempSpan = TimeSpan.FromSeconds((DataPointsRequested - 1) * LogIntervalSeconds)
        tempTime = TimeFirstSample.Subtract(tempSpan)

        If Teds1401H.AuxSensorType = eAuxTypes.NONE Then
            NullChannelCnt = 2
            ' setup new channel names
        Else
            NullChannelCnt = 3
        End If

        TestName = CleanBadChars(TestName)
        LocationIdentifier = CleanBadChars(LocationIdentifier)
        BaseTeds.Location = CleanBadChars(BaseTeds.Location)
        BaseTeds.UserStr = CleanBadChars(BaseTeds.UserStr)

        ' Codes are identifier, then location padded with '0', then a suffix: identifier 'X1' with
        ' location 'AB' gives X1AB00000000TE00. PadRight does not shorten longer locations.
        ChanListNew(0).ChannelCode = LocationIdentifier & BaseTeds.Location.PadRight(10, "0") & "TE00"
        ChanListNew(0).ChannelNumber = 0 ' mittels GetChannel... zu besetzen, 0 bedeutet, es ist neuer Kanal
        ChanListNew(1).ChannelCode = LocationIdentifier & BaseTeds.Location.PadRight(10, "0") & "HU00"
        ChanListNew(1).ChannelNumber = 0 ' mittels GetChannel... zu besetzen, 0 bedeutet, es ist neuer Kanal
        If Teds1401H.AuxSensorType = eAuxTypes.KTY16 Then
            ChanListNew(2).ChannelCode = LocationIdentifier & BaseTeds.Location.PadRight(8, "0") & "01TE00"
            ChanListNew(2).ChannelNumber = 0 ' mittels GetChannel... zu besetzen, 0 bedeutet, es ist neuer Kanal
        Else
            ChanListNew(2).ChannelCode = LocationIdentifier & BaseTeds.Location.PadRight(8, "0") & "010000"
            ChanListNew(2).ChannelNumber = 0 ' mittels GetChannel... zu besetzen, 0 bedeutet, es ist neuer Kanal
        End If

        OutPath = RootPath
        If Not OutPath.EndsWith(Path.DirectorySeparatorChar) Then
            OutPath = OutPath & Path.DirectorySeparatorChar
        End If
        OutPath = OutPath & TestName

        ' Codes already in the .CHN file are matched case-insensitively and keep their numbers.
        ' OverwriteChannel becomes True on any match, and the user can then cancel before the files
        ' are overwritten.
        ChanCnt = GetIsochannelList(OutPath, TestName, ChanList)
        If ChanCnt > 0 Then
            OverwriteChannel = False
            For i = 0 To ChanCnt - 1
                If ChanList(i).ChannelCode.ToUpper = ChanListNew(0).ChannelCode.ToUpper Then
                    OverwriteChannel = True
                    ChanListNew(0).ChannelNumber = ChanList(i).ChannelNumber
                End If
                If ChanList(i).ChannelCode.ToUpper = ChanListNew(1).ChannelCode.ToUpper Then
                    OverwriteChannel = True
                    ChanListNew(1).ChannelNumber = ChanList(i).ChannelNumber
                End If
                If ChanList(i).ChannelCode.ToUpper = ChanListNew(2).ChannelCode.ToUpper Then
                    OverwriteChannel = True
                    ChanListNew(2).ChannelNumber = ChanList(i).ChannelNumber
                End If
            Next
            If OverwriteChannel Then
                If MsgBox("Overwrite existing ISO files?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "Write ISO data") = MsgBoxResult.Cancel Then Return False
            End If
        Else
            System.IO.Directory.CreateDirectory(OutPath)
        End If

        ' New channels take the next numbers after the existing count, in the order temperature,
        ' humidity, aux, and are appended to ChanList: with 4 listed and no match they get 5, 6
        ' and 7. ChanList holds 26 entries, which bounds listed plus new channels.
        If ChanListNew(0).ChannelNumber = 0 Then
            ChanListNew(0).ChannelNumber = ChanCnt + 1
            ChanList(ChanCnt).ChannelNumber = ChanCnt + 1
            ChanList(ChanCnt).ChannelCode = ChanListNew(0).ChannelCode
            ChanCnt += 1
        End If

        If ChanListNew(1).ChannelNumber = 0 Then
            ChanListNew(1).ChannelNumber = ChanCnt + 1
            ChanList(ChanCnt).ChannelNumber = ChanCnt + 1
            ChanList(ChanCnt).ChannelCode = ChanListNew(1).ChannelCode
            ChanCnt += 1
        End If

        If Teds1401H.AuxSensorType <> eAuxTypes.NONE Then
            If ChanListNew(2).ChannelNumber = 0 Then
                ChanListNew(2).ChannelNumber = ChanCnt + 1
                ChanList(ChanCnt).ChannelNumber = ChanCnt + 1
                ChanList(ChanCnt).ChannelCode = ChanListNew(2).ChannelCode
                ChanCnt += 1
            End If
        End If

        ' File schreiben
        sw = New StreamWriter(OutPath & Path.DirectorySeparatorChar & TestName & "." & ChanListNew(0).ChannelNumber.ToString("D03"))
        ' The file extension is the channel number in three digits, e.g. TestName.005, and the
        ' values after the header run from oldest to newest.
        sw.WriteLine("Channel code                :" & ChanListNew(0).ChannelCode)
        sw.WriteLine("Name of the channel         :Temperature")
        sw.WriteLine("Unit                        :C")
        sw.WriteLine("Sampling interval           :" & LogIntervalSeconds.ToString())
        sw.WriteLine("Time of first sample        :0.0")
        sw.WriteLine(".Local time of first sample :" & tempTime.ToString("yyyy-MM-dd HH:mm:ss"))
        sw.WriteLine("Number of samples           :" & DataPointsRequested.ToString())
        sw.WriteLine("Data status                 :ok")

        For i = DataPointsRequested - 1 To 0 Step -1
            sw.WriteLine(Temp(i).ToString("F01", Numfmt))
        Next
        sw.Close()

        ' Humidity schreiben
        sw = New StreamWriter(OutPath & Path.DirectorySeparatorChar & TestName & "." & ChanListNew(1).ChannelNumber.ToString("D03"))
        sw.WriteLine("Channel code                :" & ChanListNew(1).ChannelCode)
        sw.WriteLine("Name of the channel         :% Humidity")
        sw.WriteLine("Unit                        :1")
        sw.WriteLine("Sampling interval           :" & LogIntervalSeconds.ToString())
        sw.WriteLine("Time of first sample        :0.0")
        sw.WriteLine(".Local time of first sample :" & tempTime.ToString("yyyy-MM-dd HH:mm:ss"))
        sw.WriteLine("Number of samples           :" & DataPointsRequested.ToString())
        sw.WriteLine("Data status                 :ok")

        For i = DataPointsRequested - 1 To 0 Step -1
            sw.WriteLine(Humi(i).ToString("F01", Numfmt))
        Next
        sw.Close()

        ' Aux writen, wenn vorhanden
        If NullChannelCnt = 3 Then
            sw = New StreamWriter(OutPath & Path.DirectorySeparatorChar & TestName & "." & ChanListNew(2).ChannelNumber.ToString("D03"))
            sw.WriteLine("Channel code                :" & ChanListNew(2).ChannelCode)
            If Teds1401H.AuxSensorType = eAuxTypes.KTY16 Then
                sw.WriteLine("Name of the channel         :Temperature")
                sw.WriteLine("Unit                        :C")
            Else
                sw.WriteLine("Name of the channel         :Raw values")
                sw.WriteLine("Unit                        :1")
            End If

            sw.WriteLine("Sampling interval           :" & LogIntervalSeconds.ToString())
            sw.WriteLine("Time of first sample        :0.0")
            sw.WriteLine(".Local time of first sample :" & tempTime.ToString("yyyy-MM-dd HH:mm:ss"))
            sw.WriteLine("Number of samples           :" & DataPointsRequested.ToString())
            sw.WriteLine("Data status                 :ok")

            For i = DataPointsRequested - 1 To 0 Step -1
                sw.WriteLine(AuxTemp(i).ToString("F01", Numfmt))
            Next
            sw.Close()
        End If

        'CHN file schreiben
        sw = New StreamWriter(OutPath & Path.DirectorySeparatorChar & TestName & ".CHN")
        ' The header value starts at index 29, and each channel line carries its number at 16-18
        ' and its code from index 29, the positions GetIsochannelList reads back.
        sw.WriteLine("Number of channels          :" & ChanCnt.ToString())
        For i = 1 To ChanCnt
            sw.WriteLine("Name of channel " & ChanList(i - 1).ChannelNumber.ToString("D03") & "         :" & ChanList(i - 1).ChannelCode)
        Next
        sw.Close()

        Return True

    End Function


    ''' <summary>
    ''' Returns the count on the first line of TestName.CHN and fills ChannelList from the lines
    ''' after it. If the file cannot be opened or the first line does not parse, it returns 0, which
    ''' the caller treats as a new dataset. Errors on later lines propagate once the file is closed.
    ''' </summary>
    Private Function GetIsochannelList(ByVal IsoDir As String, ByVal TestName As String, ByRef ChannelList() As tIsoFileInfo) As Integer
        Dim FileIn As StreamReader
        Dim FileName As String
        Dim CntChan As Integer
        Dim i As Integer

        Try
            FileName = IsoDir
            FileName = FileName & Path.DirectorySeparatorChar & TestName & ".CHN"
            FileIn = New StreamReader(FileName)
            CntChan = Integer.Parse(FileIn.ReadLine.Substring(29))
        Catch e As System.Exception
            'File not found, or can't parse number of channels, or can't read Line
            'Assume an empty dataset
            CntChan = 0
            ' FileIn is Nothing when the StreamReader constructor itself failed.
            If Not (FileIn Is Nothing) Then
                FileIn.Close()
            End If
            Return CntChan
        End Try

        Dim TempLine As String

        Try
            For i = 0 To CntChan - 1
                TempLine = FileIn.ReadLine
                ChannelList(i).ChannelCode = TempLine.Substring(29)
                ChannelList(i).ChannelNumber = Integer.Parse(TempLine.Substring(16, 3))
            Next
        Finally
            FileIn.Close()
        End Try
        Return CntChan
    End Function
End Class

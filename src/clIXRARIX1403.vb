' Talks to one load-cell sensor over the bus interface inherited from clIXRARIX1400Sensor, reading
' and writing its TEDS record and fetching measurements. The TEDS travels as one fixed-width
' 56-character text starting with "!", built by TedsToString and split by ParseTedsFromString, and
' the same text is kept in per-serial .tbk files. CalcTedsChecksum sums all fields byte-wise;
' WriteTedsToSensor sets ChkSum so that the total is zero mod 256, and ReadTedsFromSensor checks
' this. Measurements arrive as four hex digits and are scaled with ScaleVolt and FullScaleTag from
' Teds1403, so with an unloaded record ScaleVolt is 0 and every result is 0.
Option Strict On
Public Class clIXRARIX1403
    Inherits clIXRARIX1400Sensor

    ''' <summary>
    ''' Device-specific TEDS fields. BaseTeds holds the common ones, and the checksum covers both.
    ''' </summary>
    Public Teds1403 As tTeds1403

    Public Structure tTeds1403
        Public NumAvg As Integer
        Public ScaleVolt As Integer '[µV]
        Public ScaleNewton As Integer '[N]
        Public FullScaleTag As Integer
    End Structure

    Public Delegate Sub MeasurementResultEventHandler(SensorIndex As Integer,
                                MeasuredMicroVolts As Double)
    Public Event MeasurementResult As MeasurementResultEventHandler

    Public Sub New(MyAdr As Char, BusInterface As clIXRARIX1400Bif)
        MyBase.New(MyAdr, BusInterface)
    End Sub

    Public Overrides Sub ReadTedsFromSensor()
        Dim s As String = ""
        ' The reply to the "e" command lacks the leading "!", so it is added back before parsing,
        ' which demands exactly 56 characters.
        Bif.Query("#" & BaseTeds.MyAdr & "e", s, 1000)
        ParseTedsFromString("!" & s)
        ' The byte sums of all fields, ChkSum included, must total 0 mod 256. IsTedsValid is
        ' only set on success; on a mismatch the parsed values stay loaded but count as invalid.
        If CalcTedsChecksum = 0 Then
            IsTedsValid = True
        Else
            IsTedsValid = False
            MsgBox("The TEDS is corrupted," & vbCrLf &
                   "please store new values.", vbExclamation Or vbOKOnly Or vbDefaultButton1,
                   "TEDS-Error")
        End If
    End Sub

    Public Overrides Sub WriteTedsToSensor()
        WriteTedsToSensor(BaseTeds.MyAdr)
    End Sub

    Public Overrides Sub WriteTedsToSensor(SensAdr As Char)
        Dim s As String = ""
        ' ChkSum is zeroed first so the sum covers only the other fields. Example: if they total
        ' 200 mod 256, ChkSum becomes 56 and the full sum is 256, i.e. 0. A total of 0 leaves
        ' ChkSum at 0.
        BaseTeds.ChkSum = 0
        Dim ChkSum = CalcTedsChecksum()
        If ChkSum <> 0 Then BaseTeds.ChkSum = 256 - ChkSum
        Bif.Query(" #" & SensAdr & "$" & TedsToString() & vbLf, s, 2000)
        ' Any reply other than exactly "OK" raises WRT02.
        If s <> "OK" Then Throw New IXRARIX1400Exception("[WRT02] TEDS write error: " & s)
    End Sub

    Public Overrides Sub ReadTedsFromFile(FilePath As String, Serial As String)
        Dim s As String = FilePath
        If Not s.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            s &= System.IO.Path.DirectorySeparatorChar
        End If
        ' The name is the directory, a separator added if missing, then "IXRARIX1403", the serial
        ' and ".tbk".
        s &= "IXRARIX1403" & Serial & ".tbk"
        Dim sw As New System.IO.StreamReader(s)
        Dim t As String = sw.ReadToEnd()
        sw.Close()
        ' The file holds the "!"-prefixed text from TedsToString, so it parses without adding the
        ' marker. Unlike ReadTedsFromSensor, no checksum test is made and IsTedsValid stays
        ' unchanged.
        ParseTedsFromString(t)
    End Sub

    Public Overrides Sub WriteTedsToFile(FilePath As String)
        Dim s As String = FilePath
        If Not s.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            s &= System.IO.Path.DirectorySeparatorChar
        End If
        ' Named from the serial in BaseTeds, matching the Serial argument that ReadTedsFromFile
        ' expects.
        s &= "IXRARIX1403" & BaseTeds.Serial & ".tbk"
        Dim sr As New System.IO.StreamWriter(s)
        sr.Write(TedsToString)
        sr.Close()
    End Sub

    Public Sub BeginMeasurement()
        ' The read is synchronous, so handlers run before BeginMeasurement returns and receive the
        ' scaled microvolt value.
        RaiseEvent MeasurementResult(SensorIndex, ReadMeasurement())
    End Sub

    Public Function ReadRawValue() As Integer
        Dim s As String = ""
        Bif.Query("#" & BaseTeds.MyAdr & "m", s, 1500)
        ' Only exactly four hex digits are accepted, so the raw value ranges from 0 to 65535.
        If s.Length <> 4 Then Throw New IXRARIX1400Exception("[RMT03] Answer format error: " & s)
        Dim i As Integer
        Try
            i = Integer.Parse(s.Substring(0, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
        Catch
            Throw New IXRARIX1400Exception("[RMT03] Answer format error: " & s)
        End Try
        Return i
    End Function

    Public Function ReadMeasurement() As Double
        Dim s As String = ""
        Bif.Query("#" & BaseTeds.MyAdr & "m", s, 1500)
        If s.Length <> 4 Then Throw New IXRARIX1400Exception("[RMT03] Answer format error: " & s)
        Dim i As Integer
        Try
            i = Integer.Parse(s.Substring(0, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
        Catch
            Throw New IXRARIX1400Exception("[RMT03] Answer format error: " & s)
        End Try
        ' 32768 is the zero point. Example: reply "9000" = 36864 gives 4096; with ScaleVolt 1000
        ' and a FullScaleTag other than 2 this is 4096000 / 524288 = 7.8125 µV.
        Dim d As Double = (i - 32768) * Teds1403.ScaleVolt '[µV]
        If (Teds1403.FullScaleTag = 2) Then
            d /= 38230
        Else
            d /= (2 ^ 19)
        End If
        Return d
    End Function

    Private Sub ParseTedsFromString(s As String)
        ' Layout by offset: 1 FullScaleTag (2 hex), 3 NumAvg (2), 5 ScaleVolt (4), 9 ScaleNewton
        ' (4), 13 ChkSum (4), 17 serial (4), 21 address (1), 22 date yyyy-MM-dd (10), 32 location
        ' (16), 48 user text (8).
        If s.Substring(0, 1) <> "!" Or s.Length <> 56 Then
            Throw New IXRARIX1400Exception("[TEDS01] Teds format error")
        End If
        Try
            Teds1403.NumAvg =
            Integer.Parse(s.Substring(3, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1403.FullScaleTag =
            Integer.Parse(s.Substring(1, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1403.ScaleVolt =
            Integer.Parse(s.Substring(5, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1403.ScaleNewton =
            Integer.Parse(s.Substring(9, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            BaseTeds.ChkSum = Integer.Parse(s.Substring(13, 4), System.Globalization.NumberStyles.AllowHexSpecifier)

        Catch
            Throw New IXRARIX1400Exception("[TEDS04] Teds number format error")
        End Try
        BaseTeds.Serial = s.Substring(17, 4)
        BaseTeds.MyAdr = s(21)
        Try
            BaseTeds.CalDate = DateTime.Parse(s.Substring(22, 10))
        Catch ex As Exception
            Throw New IXRARIX1400Exception("[TEDS02] Teds date format error")
        End Try
        BaseTeds.Location = s.Substring(32, 16)
        ' Trailing padding is removed here; TedsToString and CalcTedsChecksum pad it again to the
        ' same width.
        BaseTeds.Location = BaseTeds.Location.TrimEnd(" "c)
        BaseTeds.UserStr = s.Substring(48, 8)
        BaseTeds.UserStr = BaseTeds.UserStr.TrimEnd(" "c)
    End Sub

    Private Function TedsToString() As String
        Dim s = "!"
        ' Field order and widths must mirror ParseTedsFromString. Longer strings are cut to their
        ' width, and shorter ones are padded with spaces.
        s &= Teds1403.FullScaleTag.ToString("X02")
        s &= Teds1403.NumAvg.ToString("X02")
        s &= Teds1403.ScaleVolt.ToString("X04")
        s &= Teds1403.ScaleNewton.ToString("X04")
        s &= BaseTeds.ChkSum.ToString("X04")
        s &= (BaseTeds.Serial & "    ").Substring(0, 4)
        s &= (BaseTeds.MyAdr & " ").Substring(0, 1)
        s &= BaseTeds.CalDate.ToString("yyyy-MM-dd")
        s &= (BaseTeds.Location & "                ").Substring(0, 16)
        s &= (BaseTeds.UserStr & "        ").Substring(0, 8)
        Return s
    End Function

    Public Function CalcTedsChecksum() As Integer
        Dim s As Long = 0
        s += SumInt16(Teds1403.NumAvg)
        s += SumInt16(Teds1403.FullScaleTag)
        s += SumInt16(Teds1403.ScaleVolt)
        s += SumInt16(Teds1403.ScaleNewton)
        s += SumInt16(BaseTeds.ChkSum)
        ' Strings are padded and cut just as TedsToString does, so the sum covers exactly the
        ' characters that are sent.
        s += SumStr((BaseTeds.Serial & "    ").Substring(0, 4))
        s += SumStr(BaseTeds.MyAdr)
        s += SumStr(BaseTeds.CalDate.ToString("yyyy-MM-dd"))
        s += SumStr((BaseTeds.Location & "                ").Substring(0, 16))
        s += SumStr((BaseTeds.UserStr & "        ").Substring(0, 8))
        Return CInt(s Mod 256)
    End Function

    Private Function ToInteger(x As Single) As Integer
        If x >= 0 Then
            ' Rounds half away from zero: 2.5 gives 3, -2.5 gives -3 and 2.4 gives 2.
            x = Fix(x + 0.5F)
        Else
            x = Fix(x - 0.5F)
        End If
        Return CInt(x)
    End Function

    Private Shared Function SumStr(s As String) As Long
        Dim i As Integer
        Dim sumOfChar As Long = 0
        For i = 0 To s.Length - 1
            ' Adds the character codes and keeps the low byte of the total.
            sumOfChar += Asc(s(i))
        Next
        Return sumOfChar Mod 256
    End Function

    Private Function SumInt16(i As Integer) As Integer
        ' Negative values are mapped into 16-bit two's complement, then the high and low bytes are
        ' added. Example: 0x1234 gives 18 + 52 = 70, and -1 becomes 65535, giving 255 + 255 = 510,
        ' i.e. 254.
        If i < 0 Then i = 65536 + i
        Dim l As Long = CLng(i \ 256 + i Mod 256)
        Return CInt(l Mod 256)
    End Function
End Class

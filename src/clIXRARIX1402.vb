''' <summary>
''' Drives one tilt sensor through the shared bus interface: it sends short commands that begin with
''' '#' and the sensor address through Bif.Query, checks the fixed-width hexadecimal answers and
''' turns them into tilt angles and a temperature. The calibration record (TEDS) is a single
''' fixed-width text string. ParseTedsFromString decodes it into Teds1402 and the base-class
''' TiltTeds and BaseTeds objects, and TedsToString encodes it back, so the sensor, the .tbk backup
''' files and the checksum all share one layout. TEDS must be loaded before measuring, because
''' TiltMeasurement reads MountStr, the mount offsets and the head-over-mount flag that
''' ReadTedsFromSensor derives. The calibration functions recompute Teds1402 parameters from
''' reference measurements, and ModelFunction evaluates the table-linearized tilt together with
''' parameter derivatives.
''' </summary>
Public Class clIXRARIX1402
    Inherits clIXRARIXTiltSensor

    ''' <summary>
    ''' Each numeric field fills a 4-hex-digit slot of the TEDS string. Integer fields are parsed
    ''' unsigned (0..65535) and written with X04, so they must stay in that range to keep four
    ''' digits. Short fields go through ParseHexSigned and may be negative; they are written as
    ''' 16-bit two's complement, e.g. -1 as FFFF.
    ''' </summary>
    Structure tTeds1402
        Dim CalOfsA As Integer
        Dim CalSclA As Integer
        Dim CalAlgA As Short
        Dim CalOfsB As Integer
        Dim CalSclB As Integer
        Dim CalAlgB As Short
        Dim CorrectA As Short
        Dim CorrectB As Short
        Dim TmprOfs As Integer
        Dim TmprScl As Integer
        Dim MountOfsA As Short
        Dim MountOfsB As Short
        ''' <summary>
        ''' ParseTedsFromString accepts only '+' or '-' at indexes 0 and 1 and 'L' or 'S' at index
        ''' 2, which allows eight strings. TiltMeasurement takes the Y sign from index 0 and the X
        ''' sign from index 1, and swaps the axes when index 2 is 'L'.
        ''' </summary>
        Dim MountStr As String
    End Structure

    ''' <summary>
    ''' Public, so calibration callers can read and adjust parameters directly. Changes reach the
    ''' sensor or a file only through WriteTedsToSensor or WriteTedsToFile.
    ''' </summary>
    Public Teds1402 As tTeds1402

    ''' <summary>
    ''' Set only by ReadTedsFromSensor, from CheckHeadOverMount. While it is True, TiltMeasurement
    ''' subtracts twice CalAlgA and CalAlgB from the raw tilts.
    ''' </summary>
    Private IsHeadOverMount As Boolean

    ''' <summary>
    ''' MountStr stays Nothing until a TEDS read succeeds, and TiltMeasurement indexes it unless
    ''' IgnoreMountInfo is True, so a read must come before measuring.
    ''' </summary>
    Sub New(ByVal MyAdr As Char, ByVal BusInterface As clIXRARIX1400Bif)
        MyBase.New(MyAdr, BusInterface)

    End Sub

    Public Overrides Sub ReadTedsFromSensor()
        Dim s, Request As String
        s = ""
        ' Command 'e' asks the sensor for its TEDS. The answer lacks the leading '!' that
        ' ParseTedsFromString requires, so '!' is prepended before parsing.
        Request = "#" & BaseTeds.MyAdr & "e"
        Bif.Query(Request, s, 1000)
        ParseTedsFromString("!" & s)
        ' The flag and IsTedsValid are updated only after parsing succeeds. A parse exception
        ' leaves both as they were, although fields parsed before the failure already hold new
        ' values.
        IsHeadOverMount = CheckHeadOverMount(Teds1402.MountStr)
        IsTedsValid = True
    End Sub

    Public Overrides Sub WriteTedsToSensor()
        ' Targets the address stored in the TEDS itself.
        WriteTedsToSensor(BaseTeds.MyAdr)
    End Sub

    Public Overrides Sub WriteTedsToSensor(ByVal SensAdr As Char)
        Dim Request, Answer As String
        Answer = ""
        ' The frame is a space, '#', the target address, '$', the full TEDS string and a line
        ' feed. The TEDS string still carries BaseTeds.MyAdr, not SensAdr. Any reply other than
        ' exactly "OK" is raised as WRT02.
        Request = " #" & SensAdr & "$" & TedsToString() & vbLf
        Bif.Query(Request, Answer, 2000)
        If Answer <> "OK" Then
            Throw New IXRARIX1400Exception("[WRT02] TEDS write error: " & Answer)
        End If
    End Sub

    Public Overrides Sub ReadTedsFromFile(ByVal FilePath As String, ByVal Serial As String)
        Dim fullfilespec As String = FilePath
        ' A separator is appended only when it is missing, so "dir" and "dir\" give the same path.
        If Not (fullfilespec.EndsWith(IO.Path.DirectorySeparatorChar)) Then
            fullfilespec = fullfilespec & IO.Path.DirectorySeparatorChar
        End If

        ' The Serial argument chooses the file, and the serial stored inside the file then
        ' replaces BaseTeds.Serial. Files from WriteTedsToFile already start with '!', so nothing
        ' is prepended here.
        fullfilespec = fullfilespec & "IXRARIX1402" & Serial & ".tbk"
        Dim r As System.IO.StreamReader = New System.IO.StreamReader(fullfilespec)

        Dim TedsStr As String
        TedsStr = r.ReadToEnd()
        r.Close()
        ' Unlike ReadTedsFromSensor, this leaves IsHeadOverMount and IsTedsValid unchanged.
        ParseTedsFromString(TedsStr)

    End Sub

    Public Overrides Sub WriteTedsToFile(ByVal FilePath As String)
        Dim fullfilespec As String = FilePath
        If Not (fullfilespec.EndsWith(IO.Path.DirectorySeparatorChar)) Then
            fullfilespec = fullfilespec & IO.Path.DirectorySeparatorChar
        End If

        ' Named from the current BaseTeds.Serial, so ReadTedsFromFile with the same serial finds
        ' it. The StreamWriter overwrites an existing file of that name.
        fullfilespec = fullfilespec & "IXRARIX1402" & BaseTeds.Serial & ".tbk"
        Dim s As System.IO.StreamWriter = New System.IO.StreamWriter(fullfilespec)

        s.Write(TedsToString())
        s.Close()
    End Sub

    Public Overrides Sub BeginTiltMeasurement()
        Dim TiltByX, TiltByY, Temperature As Single
        ' Measures synchronously, then raises the event through the base class with this sensor's
        ' SensorIndex. If the query or parsing throws, no event is raised.
        TiltMeasurement(TiltByX, TiltByY, Temperature)
        RaiseTiltMeasuredEvent(SensorIndex, TiltByX, TiltByY, Temperature)
    End Sub

    Public Overrides Sub TiltMeasurement(ByRef TiltByX As Single, ByRef TiltByY As Single, ByRef Temperature As Single)
        ' Applies the mount string by default.
        TiltMeasurement(TiltByX, TiltByY, Temperature, False)
    End Sub

    Public Overrides Sub TiltMeasurement(ByRef TiltByX As Single, ByRef TiltByY As Single, ByRef Temperature As Single, ByVal IgnoreMountInfo As Boolean)
        Dim s, Request As String
        s = ""

        ' Command 'm' answers "AAAA BBBB TTTT": tilt A, tilt B and temperature as four hex digits
        ' each, separated by single spaces, 14 characters in total.
        Request = "#" & BaseTeds.MyAdr & "m"
        Bif.Query(Request, s, 1500)

        ' Length is checked first so the Substring calls cannot run past the end. A wrong length
        ' reports RMT03, misplaced separators report RMT02.
        If (s.Length <> 4 + 1 + 4 + 1 + 4) Then
            Throw New IXRARIX1400Exception("[RMT03] Answer format error: " & s)
        End If

        If Not (s.Substring(4, 1) = " " And s.Substring(9, 1) = " ") Then
            Throw New IXRARIX1400Exception("[RMT02] Answer format error: " & s)
        End If

        Dim TiltA, TiltB, Temp_deg_C_x10 As Integer
        Try
            ' The bare Catch turns any ParseHexSigned failure into RMT03 with the raw answer
            ' attached.
            TiltA = ParseHexSigned(s.Substring(0, 4))
            TiltB = ParseHexSigned(s.Substring(5, 4))
            Temp_deg_C_x10 = ParseHexSigned(s.Substring(10, 4))
        Catch
            Throw New IXRARIX1400Exception("[RMT03] Answer format error: " & s)
        End Try

        ' For head-over-mount orientations, twice the CalAlg fine correction is removed from each
        ' axis, e.g. TiltA 450 with CalAlgA 3 becomes 444. This also happens when IgnoreMountInfo
        ' is True.
        If IsHeadOverMount Then
            TiltA = TiltA - 2 * Teds1402.CalAlgA
            TiltB = TiltB - 2 * Teds1402.CalAlgB
        End If

        ' With 'L', X comes from tilt B and Y from tilt A; with 'S', X comes from A and Y from B.
        ' Each result is (raw - MountOfs) / 10 using floating division. Example: TiltA 450,
        ' MountOfsA 5 and MountStr "-+S" give TiltByX = +44.5.
        If Not (IgnoreMountInfo) Then
            If Teds1402.MountStr(2) = "L" Then  ' sensor is sideways mounted
                If Teds1402.MountStr(1) = "-" Then
                    TiltByX = -1 * (TiltB - Teds1402.MountOfsB) / 10
                Else
                    TiltByX = 1 * (TiltB - Teds1402.MountOfsB) / 10
                End If

                If Teds1402.MountStr(0) = "-" Then
                    TiltByY = -1 * (TiltA - Teds1402.MountOfsA) / 10
                Else
                    TiltByY = 1 * (TiltA - Teds1402.MountOfsA) / 10
                End If
            Else              ' sensor is straight mounted
                If Teds1402.MountStr(1) = "-" Then
                    TiltByX = -1 * (TiltA - Teds1402.MountOfsA) / 10
                Else
                    TiltByX = 1 * (TiltA - Teds1402.MountOfsA) / 10
                End If

                If Teds1402.MountStr(0) = "-" Then
                    TiltByY = -1 * (TiltB - Teds1402.MountOfsB) / 10
                Else
                    TiltByY = 1 * (TiltB - Teds1402.MountOfsB) / 10
                End If
            End If
        Else                  ' ignore mount info
            ' Takes the axes as in the sideways case, but with both signs positive; the mount
            ' offsets are still subtracted.
            TiltByX = 1 * (TiltB - Teds1402.MountOfsB) / 10
            TiltByY = 1 * (TiltA - Teds1402.MountOfsA) / 10
        End If

        ' A parsed value of 253 gives 25.3.
        Temperature = Temp_deg_C_x10 / 10

    End Sub

    Public Overrides Sub ReadRawvalues(ByRef RawTiltA As Integer, ByRef RawTiltB As Integer, ByRef RawTemperature As Integer)
        Dim s, Request As String
        s = ""

        ' Command 'c' uses the same 14-character answer layout as 'm'.
        Request = "#" & BaseTeds.MyAdr & "c"
        Bif.Query(Request, s, 200)

        ' OrElse keeps Substring from running on a short answer, so both length and separator
        ' mismatches report RRV02.
        If s.Length <> 4 + 1 + 4 + 1 + 4 OrElse Not (s.Substring(4, 1) = " " And s.Substring(9, 1) = " ") Then
            Throw New IXRARIX1400Exception("[RRV02] Answer format error: " & s)
        End If

        Try
            ' Parsed unsigned, so "FFFF" yields 65535 rather than a negative value, unlike
            ' TiltMeasurement. Non-hex characters report RRV03.
            RawTiltA = Int32.Parse(s.Substring(0, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            RawTiltB = Int32.Parse(s.Substring(5, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            RawTemperature = Int32.Parse(s.Substring(10, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
        Catch
            Throw New IXRARIX1400Exception("[RRV03] Answer format error: " & s)
        End Try

    End Sub

    ''' <summary>
    ''' Layout: '!' at index 0, then sixteen 4-digit hex fields at 1..64, then the serial at 65 (4
    ''' characters, or 5 in the 108-character form). After that come the address (1), the date
    ''' yyyy-MM-dd (10), the location (16), the mount string (3) and the user string (8), which sums
    ''' to 107 or 108. In the longer form, everything after the serial shifts by i = 1.
    ''' </summary>
    Private Sub ParseTedsFromString(ByVal s As String)

        Dim TedsSensorTypeAdded As Boolean = False  ' Teds sensor type "1400" was added(length 108)

        If s.Length = 107 Then
            TedsSensorTypeAdded = False
        ElseIf s.Length = 108 Then
            TedsSensorTypeAdded = True
        Else
            ' Each TEDS error is logged through fTVmain.Log before the matching exception is
            ' thrown. Length is tested before the '!' prefix.
            fTVmain.Log("[TEDS01] Teds format error (length).")
            Throw New IXRARIX1400Exception("[TEDS01] Teds format error (length).")
        End If

        If s.Substring(0, 1) <> "!" Then
            fTVmain.Log("[TEDS01] Teds format error")
            Throw New IXRARIX1400Exception("[TEDS01] Teds format error")
        End If

        ' Fields are assigned one at a time, so a number error partway through leaves earlier
        ' fields overwritten and later ones unchanged. Integer fields accept 0..65535 directly;
        ' Short fields pass through ParseHexSigned and CShort.
        Try
            Teds1402.CalOfsA = Int32.Parse(s.Substring(1, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1402.CalSclA = Int32.Parse(s.Substring(5, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1402.CalAlgA = CShort(ParseHexSigned(s.Substring(9, 4)))
            Teds1402.CalOfsB = Int32.Parse(s.Substring(13, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1402.CalSclB = Int32.Parse(s.Substring(17, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1402.CalAlgB = CShort(ParseHexSigned(s.Substring(21, 4)))
            Teds1402.CorrectA = CShort(ParseHexSigned(s.Substring(25, 4)))
            Teds1402.CorrectB = CShort(ParseHexSigned(s.Substring(29, 4)))
            Teds1402.TmprOfs = Int32.Parse(s.Substring(33, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1402.TmprScl = Int32.Parse(s.Substring(37, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1402.MountOfsA = CShort(ParseHexSigned(s.Substring(41, 4)))
            Teds1402.MountOfsB = CShort(ParseHexSigned(s.Substring(45, 4)))
            ' Stored in tenths: a parsed 25 becomes 2.5. TedsToString multiplies by 10 and rounds
            ' to restore it.
            TiltTeds.CenterX = 0.1 * ParseHexSigned(s.Substring(49, 4))
            TiltTeds.CenterY = 0.1 * ParseHexSigned(s.Substring(53, 4))
            TiltTeds.LevelTol = 0.1 * Int32.Parse(s.Substring(57, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            ' The stored checksum is taken as read and is not verified here.
            BaseTeds.ChkSum = Int32.Parse(s.Substring(61, 4), System.Globalization.NumberStyles.AllowHexSpecifier)

        Catch
            fTVmain.Log("[TEDS04] Teds number format error")
            Throw New IXRARIX1400Exception("[TEDS04] Teds number format error")

        End Try

        Dim i As Integer
        i = 0
        If TedsSensorTypeAdded = True Then
            i = 1
        End If

        ' In the 108-character form the serial takes the extra character, and every later offset
        ' moves by i.
        BaseTeds.Serial = s.Substring(65, 4 + i)
        BaseTeds.MyAdr = CChar(s.Substring(69 + i, 1))

        Try
            ' An unparsable date, such as month 13, becomes TEDS02.
            BaseTeds.CalDate = Date.Parse(s.Substring(70 + i, 10))

        Catch ex As Exception
            fTVmain.Log("[TEDS02] Teds date format error")
            Throw New IXRARIX1400Exception("[TEDS02] Teds date format error")

        End Try

        BaseTeds.Location = s.Substring(80 + i, 16)
        ' Trailing padding is trimmed. TedsToString pads back to 16 characters, so trailing spaces
        ' in the value do not survive a round trip.
        BaseTeds.Location = BaseTeds.Location.TrimEnd(" "c)

        Teds1402.MountStr = s.Substring(96 + i, 3)

        ' Checked after the date and location have been stored, so those BaseTeds fields are
        ' already overwritten when a mount error is raised.
        If Not ((Teds1402.MountStr.Substring(0, 1) = "+" Or Teds1402.MountStr.Substring(0, 1) = "-") And (Teds1402.MountStr.Substring(1, 1) = "+" Or Teds1402.MountStr.Substring(1, 1) = "-") And (Teds1402.MountStr.Substring(2, 1) = "L" Or Teds1402.MountStr.Substring(2, 1) = "S")) Then
            fTVmain.Log("[TEDS03] Teds mount format error")
            Throw New IXRARIX1400Exception("[TEDS03] Teds mount format error")
        End If

        BaseTeds.UserStr = s.Substring(99 + i, 8)
        BaseTeds.UserStr = BaseTeds.UserStr.TrimEnd(" "c)

    End Sub

    ''' <summary>
    ''' Builds the layout that ParseTedsFromString reads. Text fields get spaces appended and are
    ''' then cut to width, so an empty or Nothing value becomes all spaces and a longer value is
    ''' truncated. The serial is not padded, so the result is 103 characters plus its length; only
    ''' 4- or 5-character serials give the 107 or 108 characters the parser accepts.
    ''' </summary>
    Private Function TedsToString() As String
        Dim s As String
        s = "!"
        s = s & Teds1402.CalOfsA.ToString("X04")
        s = s & Teds1402.CalSclA.ToString("X04")
        s = s & Teds1402.CalAlgA.ToString("X04")
        s = s & Teds1402.CalOfsB.ToString("X04")
        s = s & Teds1402.CalSclB.ToString("X04")
        s = s & Teds1402.CalAlgB.ToString("X04")
        s = s & Teds1402.CorrectA.ToString("X04")
        s = s & Teds1402.CorrectB.ToString("X04")
        s = s & Teds1402.TmprOfs.ToString("X04")
        s = s & Teds1402.TmprScl.ToString("X04")
        s = s & Teds1402.MountOfsA.ToString("X04")
        s = s & Teds1402.MountOfsB.ToString("X04")
        ' CShort throws OverflowException if ten times the value rounds outside -32768..32767. A
        ' negative Short prints as four hex digits, e.g. -13 as FFF3.
        s = s & CShort(ToInteger(10 * TiltTeds.CenterX)).ToString("X04")
        s = s & CShort(ToInteger(10 * TiltTeds.CenterY)).ToString("X04")
        s = s & CShort(ToInteger(10 * TiltTeds.LevelTol)).ToString("X04")
        ' Written as stored; it is not recomputed here.
        s = s & BaseTeds.ChkSum.ToString("X04")
        s = s & BaseTeds.Serial
        ' Appending a space and taking one character guarantees exactly one address character.
        s = s & (BaseTeds.MyAdr & " ").Substring(0, 1)
        s = s & BaseTeds.CalDate.ToString("yyyy-MM-dd")
        s = s & (BaseTeds.Location & "                ").Substring(0, 16)
        s = s & (Teds1402.MountStr & "   ").Substring(0, 3)
        s = s & (BaseTeds.UserStr & "        ").Substring(0, 8)
        TedsToString = s
    End Function

    ''' <summary>
    ''' Walks the fields in TedsToString order. For each 16-bit value it adds the byte sum, for each
    ''' text field the character-code sum, and it returns the total mod 256. The stored
    ''' BaseTeds.ChkSum is part of the sum, the serial and address enter unpadded, and the result is
    ''' returned without being stored in ChkSum.
    ''' </summary>
    Public Function CalcTedsChecksum() As Integer
        Dim s As Long
        s = 0
        s = s + SumInt16(Teds1402.CalOfsA)
        s = s + SumInt16(Teds1402.CalSclA)
        s = s + SumInt16(Teds1402.CalAlgA)
        s = s + SumInt16(Teds1402.CalOfsB)
        s = s + SumInt16(Teds1402.CalSclB)
        s = s + SumInt16(Teds1402.CalAlgB)
        s = s + SumInt16(Teds1402.CorrectA)
        s = s + SumInt16(Teds1402.CorrectB)
        s = s + SumInt16(Teds1402.TmprOfs)
        s = s + SumInt16(Teds1402.TmprScl)
        s = s + SumInt16(Teds1402.MountOfsA)
        s = s + SumInt16(Teds1402.MountOfsB)
        ' These enter exactly as TedsToString encodes them: ten times the value, rounded, as a
        ' Short.
        s = s + SumInt16(CShort(ToInteger(10.0 * TiltTeds.CenterX)))
        s = s + SumInt16(CShort(ToInteger(10.0 * TiltTeds.CenterY)))
        s = s + SumInt16(CShort(ToInteger(10.0 * TiltTeds.LevelTol)))
        s = s + SumInt16(BaseTeds.ChkSum)
        s = s + SumStr(BaseTeds.Serial)
        s = s + SumStr(BaseTeds.MyAdr)
        s = s + SumStr(BaseTeds.CalDate.ToString("yyyy-MM-dd"))
        s = s + SumStr((BaseTeds.Location & "                ").Substring(0, 16))
        s = s + SumStr((Teds1402.MountStr & "   ").Substring(0, 3))
        s = s + SumStr((BaseTeds.UserStr & "        ").Substring(0, 8))
        ' Each of the 22 terms is below 256, so the Long total cannot overflow.
        CalcTedsChecksum = CInt(s Mod 256)
    End Function

    ''' <summary>
    ''' True for exactly four strings: the two signs differ with 'L', or agree with 'S'. Any other
    ''' string, including one that passed parsing, gives False.
    ''' </summary>
    Public Overrides Function CheckHeadOverMount(ByVal MountStr As String) As Boolean
        Dim k As Boolean
        k = False
        If (MountStr = "+-L") Then k = True
        If (MountStr = "-+L") Then k = True
        If (MountStr = "++S") Then k = True
        If (MountStr = "--S") Then k = True
        CheckHeadOverMount = k
    End Function

    ''' <summary>
    ''' Rounds half away from zero, unlike CInt's ties-to-even: 2.5 gives 3, -2.5 gives -3, 12.4
    ''' gives 12.
    ''' </summary>
    Private Function ToInteger(ByVal x As Single) As Integer
        If x >= 0 Then
            x = Fix(x + 0.5)
        Else
            x = Fix(x - 0.5)
        End If
        ToInteger = CType(x, Integer)
    End Function

    ''' <summary>
    ''' Adds the Asc codes and keeps the low byte: "AB" gives 65 + 66 = 131. An empty string gives
    ''' 0.
    ''' </summary>
    Private Shared Function SumStr(ByVal s As String) As Long
        Dim l, i As Integer
        Dim sum As Long
        sum = 0
        l = s.Length - 1

        For i = 0 To l
            sum = sum + Asc(s.Chars(i))
        Next
        SumStr = sum Mod 256
    End Function

    ''' <summary>
    ''' Treats i as an unsigned 16-bit value, mapping a negative i to 65536 + i, and adds its high
    ''' and low bytes mod 256. For example, 0x1234 gives 0x12 + 0x34 = 70, and -1 becomes 65535,
    ''' giving 255 + 255 = 510, which reduces to 254.
    ''' </summary>
    Private Function SumInt16(ByVal i As Integer) As Integer
        If i < 0 Then
            i = 65536 + i
        End If
        Dim sum As Long
        sum = i \ 256 + i Mod 256
        SumInt16 = CInt(sum Mod 256)
    End Function

    ' **** Calibration functions for the TcBear utility ***

    Public Function CalibrateTiltA(ByVal num As Integer, ByVal ref() As Single, ByVal raw() As Integer, ByRef errs As String) As Boolean
        ' Phase 4 - Calibration to finally determine CalScl and CalAlgA parameters for IXRARIX140x sensors.
        Dim SinValue, RawA, RawB As Double

        ' Returns True whenever it completes; failures surface as exceptions instead.
        CalibrateTiltA = False
        ' The raw zero position is set to the value that was measured at +90 deg.
        Teds1402.CalOfsA = raw(1)
        ' The raw scaling is obtained by calculating the raw-Y-difference between three positions (+45,+45,-45) aka the raw-X-difference at rho=2*45.
        ' The x(rho) values corresponding to these measurements are "plugged" into a sine function. With this dimensionless sine value, the raw data values are divided by these values.
        ' It is finally averaged the result. The resulting value is in new calibration point number (raw data/sine value).
        SinValue = Math.Sin(3.1415926 / 180 * ref(0))
        ' ref holds degrees, converted with pi/180. Example: offset 1000, raw(0) 1707 at 45
        ' degrees and raw(2) 293 at -45 degrees each give about 999.9.
        RawA = (raw(0) - Teds1402.CalOfsA) / SinValue
        SinValue = Math.Sin(3.1415926 / 180 * ref(2))
        RawB = (raw(2) - Teds1402.CalOfsA) / SinValue

        ' The sum is rounded before halving, and the Double is then converted to Integer: 1999.8
        ' rounds to 2000, giving 1000. A reference angle of 0 gives an infinite or NaN quotient,
        ' which the conversion rejects with OverflowException.
        Teds1402.CalSclA = Math.Round(RawA + RawB) / 2
        ' Resetting CalAlgA drops any fine correction from an earlier calibration.
        Teds1402.CalAlgA = 0
        CalibrateTiltA = True
    End Function

    Public Function CalibrateTiltB(ByVal num As Integer, ByVal ref() As Single, ByVal raw() As Integer, ByRef errs As String) As Boolean
        ' Phase 4 - Calibration to finally determine CalScl and CalAlgB parameters for IXRARIX140x sensors.
        Dim SinValue, RawA, RawB As Double

        CalibrateTiltB = False
        ' The raw zero position is set to the value that was measured at +90 deg.
        Teds1402.CalOfsB = raw(1)
        ' The raw scaling is obtained by calculating the raw-Y-difference between three positions (+45,+45,-45) aka the raw-X-difference at rho=2*45.
        ' The x(rho) values corresponding to these measurements are "plugged" into a sine function. With this dimensionless sine value, the raw data values are divided by these values.
        ' It is finally averaged the result. The resulting value is in new calibration point number (raw data/sine value).
        SinValue = Math.Sin(3.1415926 / 180 * ref(0))
        ' Same computation as CalibrateTiltA, applied to the B parameters; a 0-degree reference
        ' throws the same OverflowException.
        RawA = (raw(0) - Teds1402.CalOfsB) / SinValue
        SinValue = Math.Sin(3.1415926 / 180 * ref(2))
        RawB = (raw(2) - Teds1402.CalOfsB) / SinValue

        Teds1402.CalSclB = Math.Round(RawA + RawB) / 2
        Teds1402.CalAlgB = 0
        CalibrateTiltB = True
    End Function

    Public Function CalibrateTemperature(ByVal num As Integer, ByVal ref() As Single, ByVal raw() As Integer, ByRef errs As String) As Boolean
        Dim Slope, alpha_T, beta_T As Double
        CalibrateTemperature = False
        ' The raw scaling is obtained from the slope of the two temperature measuring points and is saved in new calibration point number.
        Slope = (ref(0) - ref(1)) / (raw(0) - raw(1))
        alpha_T = Slope * 65536 * 10    'Default value: 655360
        ' The implicit Integer conversion rounds to nearest with ties to even, e.g. slope 0.01
        ' gives 6553.6, stored as 6554.
        Teds1402.TmprScl = alpha_T
        ' The raw offset is obtained by calculating the y-axis intercept of the straight line and is saved in new calibration point number.
        beta_T = Slope * raw(0) - ref(0)
        beta_T = beta_T * 10
        Teds1402.TmprOfs = beta_T
        CalibrateTemperature = True
    End Function

    Public Function CalibrateTemperatureOffset(ByVal ref As Single, ByVal raw As Integer) As Boolean
        Dim beta_T As Double
        Dim TempInCalibUnits As Single
        Dim d As Integer

        CalibrateTemperatureOffset = False
        ' References outside 15..30 return False without changing TmprOfs; both bounds themselves
        ' pass.
        If (ref < 15 Or ref > 30) Then
            Exit Function
        End If

        'the IXRARIX sensors show slight temperature offsets, they can be fine tuned by using the following equation.
        beta_T = raw * Teds1402.TmprScl
        ' raw * TmprScl is multiplied as Integer before it reaches the Double, so a product beyond
        ' Integer range throws OverflowException.
        beta_T = beta_T / 65536 '(=2^16)
        beta_T = beta_T - Teds1402.TmprOfs

        TempInCalibUnits = CSng(beta_T / 10)
        ' d is the error in tenths, rounded half up; adding it to TmprOfs lowers the computed
        ' temperature by d/10. Example: with TmprScl 655360 and TmprOfs 100, raw 40 reads 30.0.
        ' With ref 29.5, d = Floor(5 + 0.5) = 5, TmprOfs becomes 105, and raw 40 now gives 29.5.
        d = Math.Floor((TempInCalibUnits - ref) * 10 + 0.5)
        Teds1402.TmprOfs = Teds1402.TmprOfs + d

        CalibrateTemperatureOffset = True

    End Function
    ' THEO08 - Function for calculation of linearized tilt for the graph drawing in TcBear.
    Public Function ModelFunction(ByVal Axis As Char, ByVal x As Double, ByVal a() As Double, ByVal dyda() As Double) As Double
        ' a(0), a(1) and a(2) act as offset, scale and fine correction. They and x are floored
        ' into 16-bit types, so a negative or too-large value throws OverflowException on
        ' assignment.
        Dim CalOfs As UInt16
        Dim CalScl As UInt16
        Dim CalAlg As Int16
        Dim arg As UInt16
        Dim y As Int32
        Dim ym As Double
        Dim r As Double

        CalOfs = Math.Floor(a(0))
        CalScl = Math.Floor(a(1))
        CalAlg = Math.Floor(a(2))

        arg = Math.Floor(x)

        ' Linearization
        y = CInt(arg) - CalOfs                 ' Offset adaption
        ' Example: CalOfs 1000, CalScl 1000 and x 1100 give y = 100, then 192000, then 192, then
        ' 96 - LinTab(192) + CalAlg. A CalScl of 0 throws DivideByZeroException, and \ truncates
        ' toward zero.
        y = y * 1920           ' Scaling to 2000 digits per revolution, 32 bit necessary here!
        y = y \ CalScl                             ' Normalization of angle range
        If (y >= 0) Then
            If (y >= LinTab.Length) Then ' Limit the angle range for variable LinTab(y) to remain in limits
                y = LinTab.Length - 1
            End If
            y = (y \ 2) - LinTab(y)        ' Applying coarse correction value
            y = y + CalAlg                      ' Applying fine correction value
        Else
            ' The negative branch mirrors the positive one, so equal magnitudes of y give equal
            ' magnitudes before CalAlg is added.
            y = -y                              ' Preparing the calculation for negative measurement range
            If (y >= LinTab.Length) Then ' Limit the angle range for variable LinTab(y) to remain in limits
                y = LinTab.Length - 1
            End If
            y = (y \ 2) - LinTab(y)        ' Applying coarse correction value
            y = -y                              ' Preparing the calculation for positive measurement range
            y = y + CalAlg                      ' Applying fine correction value
        End If

        ' Transforming ticks to degree value
        ym = CDbl(y) / 10

        ' dyda(1) and dyda(2) are the partial derivatives of (180/pi) * asin((x - a(0)) / a(1))
        ' with respect to a(0) and a(1), using the unrounded values. dyda(3) = 0.1 is the change
        ' in ym per unit of a(2). dyda(0) is not written, so dyda needs at least four entries.
        ' When |r| >= 1 the derivatives become infinite or NaN instead of throwing.
        r = (x - a(0)) / a(1)

        dyda(1) = 180 / Math.PI / Math.Sqrt(1 - r ^ 2) / (-a(1))
        dyda(2) = 180 / Math.PI / Math.Sqrt(1 - r ^ 2) * (-(x - a(0))) / (a(1) ^ 2)
        dyda(3) = 0.1

        Return ym
    End Function

    ''' <summary>
    ''' Byte correction table indexed by the normalized |y|. ModelFunction subtracts the entry from
    ''' |y| \ 2 and clamps the index to the last entry.
    ''' </summary>
    Private LinTab() As Byte = {0, 1, 0, 1, 1, 2, 1, 2, 2, 2, 2, 3, 2, 3, 3, 4, _
          3, 4, 4, 4, 4, 5, 4, 5, 5, 6, 5, 6, 6, 6, 6, 7, _
          6, 7, 7, 8, 7, 8, 8, 8, 8, 9, 8, 9, 9, 10, 9, 10, _
          10, 10, 10, 11, 10, 11, 11, 12, 11, 12, 12, 12, 12, 13, 12, 13, _
          13, 14, 13, 14, 14, 14, 14, 15, 15, 15, 15, 16, 15, 16, 16, 16, _
          16, 17, 17, 17, 17, 18, 17, 18, 18, 18, 18, 19, 19, 19, 19, 20, _
          19, 20, 20, 20, 20, 21, 21, 21, 21, 22, 21, 22, 22, 22, 22, 23, _
          23, 23, 23, 24, 23, 24, 24, 24, 24, 25, 25, 25, 25, 26, 25, 26, _
          26, 26, 26, 27, 27, 27, 27, 28, 27, 28, 28, 28, 28, 29, 29, 29, _
          29, 30, 29, 30, 30, 30, 30, 31, 31, 31, 31, 32, 31, 32, 32, 32, _
          32, 33, 33, 33, 33, 34, 33, 34, 34, 35, 34, 35, 35, 35, 35, 36, _
          35, 36, 36, 37, 36, 37, 37, 37, 37, 38, 37, 38, 38, 39, 38, 39, _
          39, 39, 39, 40, 39, 40, 40, 41, 40, 41, 41, 41, 41, 42, 41, 42, _
          42, 43, 42, 43, 43, 43, 43, 44, 43, 44, 44, 45, 44, 45, 45, 45, _
          45, 46, 45, 46, 46, 46, 46, 47, 47, 47, 47, 48, 47, 48, 48, 48, _
          48, 49, 49, 49, 49, 50, 49, 50, 50, 50, 50, 51, 51, 51, 51, 52, _
          51, 52, 52, 52, 52, 53, 53, 53, 53, 54, 53, 54, 54, 54, 54, 55, _
          55, 55, 55, 56, 55, 56, 56, 56, 56, 57, 57, 57, 57, 58, 57, 58, _
          58, 58, 58, 59, 59, 59, 59, 60, 59, 60, 60, 60, 60, 61, 61, 61, _
          61, 62, 61, 62, 62, 62, 62, 63, 62, 63, 63, 64, 63, 64, 64, 64, _
          64, 65, 64, 65, 65, 66, 65, 66, 66, 66, 66, 67, 66, 67, 67, 68, _
          67, 68, 68, 68, 68, 69, 68, 69, 69, 69, 69, 70, 70, 70, 70, 71, _
          70, 71, 71, 71, 71, 72, 72, 72, 72, 73, 72, 73, 73, 73, 73, 74, _
          73, 74, 74, 75, 74, 75, 75, 75, 75, 76, 75, 76, 76, 77, 76, 77, _
          77, 77, 77, 78, 77, 78, 78, 78, 78, 79, 79, 79, 79, 80, 79, 80, _
          80, 80, 80, 81, 81, 81, 81, 82, 81, 82, 82, 82, 82, 83, 82, 83, _
          83, 84, 83, 84, 84, 84, 84, 85, 84, 85, 85, 86, 85, 86, 86, 86, _
          86, 87, 86, 87, 87, 87, 87, 88, 88, 88, 88, 89, 88, 89, 89, 89, _
          89, 90, 89, 90, 90, 91, 90, 91, 91, 91, 91, 92, 91, 92, 92, 92, _
          92, 93, 93, 93, 93, 94, 93, 94, 94, 94, 94, 95, 94, 95, 95, 96, _
          95, 96, 96, 96, 96, 97, 96, 97, 97, 97, 97, 98, 98, 98, 98, 99, _
          98, 99, 99, 99, 99, 100, 99, 100, 100, 101, 100, 101, 101, 101, 101, 102, _
          101, 102, 102, 102, 102, 103, 102, 103, 103, 104, 103, 104, 104, 104, 104, 105, _
          104, 105, 105, 105, 105, 106, 106, 106, 106, 107, 106, 107, 107, 107, 107, 108, _
          107, 108, 108, 108, 108, 109, 109, 109, 109, 110, 109, 110, 110, 110, 110, 111, _
          110, 111, 111, 111, 111, 112, 112, 112, 112, 113, 112, 113, 113, 113, 113, 114, _
          113, 114, 114, 114, 114, 115, 115, 115, 115, 116, 115, 116, 116, 116, 116, 117, _
          116, 117, 117, 117, 117, 118, 118, 118, 118, 119, 118, 119, 119, 119, 119, 120, _
          119, 120, 120, 120, 120, 121, 120, 121, 121, 122, 121, 122, 122, 122, 122, 123, _
          122, 123, 123, 123, 123, 124, 123, 124, 124, 125, 124, 125, 125, 125, 125, 126, _
          125, 126, 126, 126, 126, 127, 126, 127, 127, 127, 127, 128, 127, 128, 128, 129, _
          128, 129, 129, 129, 129, 130, 129, 130, 130, 130, 130, 131, 130, 131, 131, 131, _
          131, 132, 131, 132, 132, 133, 132, 133, 133, 133, 133, 134, 133, 134, 134, 134, _
          134, 135, 134, 135, 135, 135, 135, 136, 135, 136, 136, 137, 136, 137, 137, 137, _
          137, 138, 137, 138, 138, 138, 138, 139, 138, 139, 139, 139, 139, 140, 139, 140, _
          140, 140, 140, 141, 140, 141, 141, 142, 141, 142, 142, 142, 142, 143, 142, 143, _
          143, 143, 143, 144, 143, 144, 144, 144, 144, 145, 144, 145, 145, 145, 145, 146, _
          145, 146, 146, 146, 146, 147, 146, 147, 147, 147, 147, 148, 148, 148, 148, 149, _
          148, 149, 149, 149, 149, 150, 149, 150, 150, 150, 150, 151, 150, 151, 151, 151, _
          151, 152, 151, 152, 152, 152, 152, 153, 152, 153, 153, 153, 153, 154, 153, 154, _
          154, 154, 154, 155, 154, 155, 155, 155, 155, 156, 155, 156, 156, 156, 156, 157, _
          156, 157, 157, 158, 157, 158, 158, 158, 158, 159, 158, 159, 159, 159, 159, 160, _
          159, 160, 160, 160, 160, 161, 160, 161, 161, 161, 161, 162, 161, 162, 162, 162, _
          162, 163, 162, 163, 163, 163, 163, 164, 163, 164, 164, 164, 164, 165, 164, 165, _
          165, 165, 165, 166, 165, 166, 166, 166, 166, 167, 166, 167, 167, 167, 167, 168, _
          167, 168, 168, 168, 168, 169, 168, 169, 169, 169, 169, 170, 169, 170, 169, 170, _
          170, 170, 170, 171, 170, 171, 171, 171, 171, 172, 171, 172, 172, 172, 172, 173, _
          172, 173, 173, 173, 173, 174, 173, 174, 174, 174, 174, 175, 174, 175, 175, 175, _
          175, 176, 175, 176, 176, 176, 176, 177, 176, 177, 177, 177, 177, 178, 177, 178, _
          177, 178, 178, 178, 178, 179, 178, 179, 179, 179, 179, 180, 179, 180, 180, 180, _
          180, 181, 180, 181, 181, 181, 181, 182, 181, 182, 182, 182, 182, 183, 182, 183, _
          182, 183, 183, 183, 183, 184, 183, 184, 184, 184, 184, 185, 184, 185, 185, 185, _
          185, 186, 185, 186, 186, 186, 186, 186, 186, 187, 186, 187, 187, 187, 187, 188, _
          187, 188, 188, 188, 188, 189, 188, 189, 189, 189, 189, 189, 189, 190, 189, 190, _
          190, 190, 190, 191, 190, 191, 191, 191, 191, 192, 191, 192, 191, 192, 192, 192, _
          192, 193, 192, 193, 193, 193, 193, 194, 193, 194, 193, 194, 194, 194, 194, 195, _
          194, 195, 195, 195, 195, 196, 195, 196, 195, 196, 196, 196, 196, 197, 196, 197, _
          197, 197, 197, 198, 197, 198, 197, 198, 198, 198, 198, 199, 198, 199, 199, 199, _
          199, 199, 199, 200, 199, 200, 200, 200, 200, 201, 200, 201, 200, 201, 201, 201, _
          201, 202, 201, 202, 202, 202, 202, 202, 202, 203, 202, 203, 203, 203, 203, 204, _
          203, 204, 203, 204, 204, 204, 204, 205, 204, 205, 204, 205, 205, 205, 205, 206, _
          205, 206, 206, 206, 206, 206, 206, 207, 206, 207, 207, 207, 207, 207, 207, 208, _
          207, 208, 208, 208, 208, 208, 208, 209, 208, 209, 209, 209, 209, 209, 209, 210, _
          209, 210, 210, 210, 210, 210, 210, 211, 210, 211, 211, 211, 211, 211, 211, 212, _
          211, 212, 212, 212, 212, 212, 212, 213, 212, 213, 212, 213, 213, 213, 213, 214, _
          213, 214, 213, 214, 214, 214, 214, 214, 214, 215, 214, 215, 215, 215, 215, 215, _
          215, 216, 215, 216, 215, 216, 216, 216, 216, 217, 216, 217, 216, 217, 217, 217, _
          217, 217, 217, 218, 217, 218, 217, 218, 218, 218, 218, 219, 218, 219, 218, 219, _
          219, 219, 219, 219, 219, 220, 219, 220, 219, 220, 220, 220, 220, 220, 220, 221, _
          220, 221, 220, 221, 221, 221, 221, 221, 221, 222, 221, 222, 221, 222, 222, 222, _
          222, 222, 222, 223, 222, 223, 222, 223, 223, 223, 223, 223, 223, 224, 223, 224, _
          223, 224, 224, 224, 224, 224, 224, 225, 224, 225, 224, 225, 225, 225, 225, 225, _
          225, 226, 225, 226, 225, 226, 225, 226, 226, 226, 226, 226, 226, 227, 226, 227, _
          226, 227, 227, 227, 227, 227, 227, 227, 227, 228, 227, 228, 227, 228, 228, 228, _
          228, 228, 228, 228, 228, 229, 228, 229, 228, 229, 229, 229, 229, 229, 229, 229, _
          229, 230, 229, 230, 229, 230, 229, 230, 230, 230, 230, 230, 230, 230, 230, 231, _
          230, 231, 230, 231, 230, 231, 231, 231, 231, 231, 231, 231, 231, 232, 231, 232, _
          231, 232, 231, 232, 232, 232, 232, 232, 232, 232, 233, 232, 233, 232, 233, 232, _
          233, 232, 233, 233, 233, 233, 233, 233, 233, 233, 233, 234, 233, 234, 233, 234, _
          233, 234, 233, 234, 234, 234, 234, 234, 234, 234, 234, 234, 235, 234, 235, 234, _
          235, 234, 235, 234, 235, 234, 235, 235, 235, 235, 235, 235, 235, 235, 235, 235, _
          235, 235, 236, 235, 236, 235, 236, 235, 236, 235, 236, 235, 236, 235, 236, 236, _
          236, 236, 236, 236, 236, 236, 236, 236, 236, 236, 236, 236, 236, 236, 236, 236, _
          236, 236, 237, 236, 237, 236, 237, 236, 237, 236, 237, 236, 237, 236, 237, 236, _
          237, 236, 237, 236, 237, 236, 237, 236, 237, 237, 237, 237, 237, 237, 237, 237, _
          237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, _
          237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, _
          237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 237, 236, 237, _
          236, 237, 236, 237, 236, 237, 236, 237, 236, 237, 236, 237, 236, 237, 236, 237, _
          236, 237, 236, 236, 236, 236, 236, 236, 236, 236, 236, 236, 236, 236, 236, 236, _
          235, 236, 235, 236, 235, 236, 235, 236, 235, 236, 235, 235, 235, 235, 235, 235, _
          235, 235, 235, 235, 235, 235, 234, 235, 234, 235, 234, 235, 234, 234, 234, 234, _
          234, 234, 234, 234, 233, 234, 233, 234, 233, 234, 233, 233, 233, 233, 233, 233, _
          233, 233, 232, 233, 232, 233, 232, 232, 232, 232, 232, 232, 231, 232, 231, 232, _
          231, 231, 231, 231, 231, 231, 230, 231, 230, 231, 230, 230, 230, 230, 230, 230, _
          229, 230, 229, 229, 229, 229, 229, 229, 228, 229, 228, 228, 228, 228, 228, 228, _
          227, 228, 227, 227, 227, 227, 226, 227, 226, 226, 226, 226, 225, 226, 225, 226, _
          225, 225, 225, 225, 224, 225, 224, 224, 223, 224, 223, 223, 223, 223, 222, 223, _
          222, 222, 222, 222, 221, 222, 221, 221, 220, 221, 220, 220, 220, 220, 219, 220, _
          219, 219, 218, 219, 218, 218, 217, 218, 217, 217, 217, 217, 216, 216, 216, 216, _
          215, 215, 215, 215, 214, 214, 214, 214, 213, 213, 212, 213, 212, 212, 211, 212, _
          211, 211, 210, 210, 210, 210, 209, 209, 208, 209, 208, 208, 207, 207, 206, 207, _
          206, 206, 205, 205, 204, 204, 204, 204, 203, 203, 202, 202, 201, 202, 201, 201, _
          200, 200, 199, 199, 198, 198, 197, 198, 197, 197, 196, 196, 195, 195, 194, 194, _
          193, 193, 192, 192, 191, 191, 190, 190, 189, 189, 188, 188, 187, 187, 186, 186, _
          185, 185, 184, 184, 183, 183, 181, 181, 180, 180, 179, 179, 178, 178, 176, 176, _
          175, 175, 174, 173, 172, 172, 171, 170, 169, 169, 168, 167, 166, 166, 164, 164, _
          163, 162, 161, 160, 159, 159, 157, 157, 155, 155, 153, 153, 151, 150, 149, 148, _
          146, 146, 144, 143, 141, 141, 139, 138, 136, 135, 133, 132, 130, 128, 126, 125, _
          122, 121, 118, 116, 114, 111, 108, 106, 102, 99, 95, 91, 85, 78}
End Class

' Drives one tilt sensor through the bus interface's Query call, reading and writing its
' calibration block (TEDS) one word at a time with short ASCII commands built from the sensor
' address, a command letter and a two-digit hex tag. It also turns measurement answers into X and
' Y tilts and a temperature. ReadTedsFromSensor fills Teds1401AT, BaseTeds and TiltTeds and sets
' IsHeadOverMount, and TiltMeasurement and the calibration routines read those fields afterwards.
' The Calibrate functions change only fields in memory; WriteTedsToSensor pushes every field back
' and recomputes the checksum from them. The same fields can also be saved to or loaded from a
' fixed 96-character text record in a .tbk file.
Imports System.IO.Ports

Public Class clIXRARIX1401AT
Inherits clIXRARIXTiltSensor
  ''' <summary>
  ''' Mirrors the sensor's TEDS words. Offsets and scales are Integer so that a value parsed from a
  ''' file as unsigned 0 to 65535 fits; the writer folds values of 32768 or more back into the
  ''' signed 16-bit range.
  ''' </summary>
  Public Structure tTeds1401AT
    Public CalOfsA As Integer
    Public CalSclA As Integer
    Public CalAlgA As Int16
    Public CalOfsB As Integer
    Public CalSclB As Integer
    Public CalAlgB As Int16
    Public TmprOfs As Int16
    ''' <summary>
    ''' The two temperature coefficients are signed bytes that share one TEDS word, with A in the
    ''' high byte and B in the low byte.
    ''' </summary>
    Public TmprCompA As Int16
    Public TmprCompB As Int16
    Public MountOfsA As Int16
    Public MountOfsB As Int16
    Public NumberAverages As Integer 'number of averages to get standard measurement
    ''' <summary>
    ''' Four characters: ":" then the sign for Y, the sign for X, and "L" or "S". TiltMeasurement
    ''' and CalibrateTiltZeroOffset index characters 1 to 3, so a shorter string makes them throw.
    ''' </summary>
    Public MountStr As String
  End Structure
  Public Teds1401AT As tTeds1401AT

  'Offsets in TEDS
  Const cUSEROFSAtag As Int16 = 16
  Const cUSEROFSBtag As Int16 = 17
  Const cLOCATIONtag As Int16 = 6
  ''' <summary>
  ''' The *len values are character limits: ReadSensStr rejects longer answers and WriteSensStr cuts
  ''' strings down to them.
  ''' </summary>
  Const cLOCATIONlen As Int16 = 8
  Const cMOUNTSTRadr As Int16 = 18
  Const cMOUNTSTRlen As Int16 = 4
  Const cCALDATtag As Int16 = 5
  Const cCALDATlen As Int16 = 10
  Const cCALOFSatag As Int16 = 7
  Const cCALOFSbtag As Int16 = 10
  Const cCALSKLatag As Int16 = 8
  Const cCALSKLbtag As Int16 = 11
  Const cCALALGatag As Int16 = 9
  Const cCALALGbtag As Int16 = 12
  Const cDUMIDtag As Int16 = 19
  Const cDUMIDlen As Int16 = 4
  Const cMYADRtag As Int16 = 1
  Const cSERIAL1tag As Int16 = 2
  Const cSERIAL2tag As Int16 = 3
  Const cCHKSUMtag As Int16 = 4
  Const cTMPOFStag As Int16 = 13
  Const cTMPCOMPtag As Int16 = 14
  Const cCENTERXtag As Int16 = 20
  Const cCENTERYtag As Int16 = 21
  Const cAVGTOLtag As Int16 = 15

  ''' <summary>
  ''' Set in ReadTedsFromSensor from MountStr and read by TiltMeasurement; loading the TEDS from a
  ''' file leaves it unchanged.
  ''' </summary>
  Private IsHeadOverMount As Boolean

  Public Sub New(ByVal MyAdr As Char, ByVal BusInterface As clIXRARIX1400Bif)
    MyBase.New(MyAdr, BusInterface)
  End Sub

  ''' <summary>
  ''' Sends an identification query whose answer carries the serial at characters 6 to 9, then reads
  ''' each field with its own query. A query that fails part way leaves the earlier fields updated
  ''' and IsTedsValid not set.
  ''' </summary>
  Public Overrides Sub ReadTedsFromSensor()

    Dim Answer As String
    Dim tempi As Integer

  'Read TEDS Data Blocks
    Bif.Query("#" + BaseTeds.MyAdr + "i", Answer, 500)

  'Serial number
    BaseTeds.Serial = Answer.Substring(6, 4)

    'Offsets
    Teds1401AT.CalOfsA = ReadSensInt(cCALOFSatag)
    Teds1401AT.CalSclA = ReadSensInt(cCALSKLatag)
    ' ReadSensInt returns a signed value, so words of 8000 hex and above arrive negative in the
    ' Integer offset and scale fields.
    Teds1401AT.CalAlgA = ReadSensInt(cCALALGatag)
    Teds1401AT.CalOfsB = ReadSensInt(cCALOFSbtag)
    Teds1401AT.CalSclB = ReadSensInt(cCALSKLbtag)
    Teds1401AT.CalAlgB = ReadSensInt(cCALALGbtag)
    'Sensor-User-Offsets
    Teds1401AT.MountOfsA = ReadSensInt(cUSEROFSAtag)
    Teds1401AT.MountOfsB = ReadSensInt(cUSEROFSBtag)
    'Temperature-Comp and Zeropts
    Teds1401AT.TmprOfs = ReadSensInt(cTMPOFStag)
    tempi = ReadSensInt(cTMPCOMPtag)
    ' The word is made unsigned, then split: FF02 hex reads as -254 and becomes 65282, giving A =
    ' 255 and B = 2; the byte fold below turns A into -1.
    If tempi < 0 Then tempi += 65536
    Teds1401AT.TmprCompA = CShort(tempi \ 256)
    Teds1401AT.TmprCompB = CShort(tempi Mod 256)
    If Teds1401AT.TmprCompA > 127 Then Teds1401AT.TmprCompA -= 256
    If Teds1401AT.TmprCompB > 127 Then Teds1401AT.TmprCompB -= 256
    'Sensor positioning data in 0.1mm
    TiltTeds.CenterX = ReadSensInt(cCENTERXtag) / 10.0
    TiltTeds.CenterY = ReadSensInt(cCENTERYtag) / 10.0
    'Number of Averages and AutoTolerance
    tempi = ReadSensInt(cAVGTOLtag)
    ' The low byte is the average count and the high byte is the tolerance in tenths: 1910 hex
    ' gives 16 averages and a tolerance of 2.5.
    If tempi < 0 Then tempi += 65536
    Teds1401AT.NumberAverages = tempi Mod 256
    TiltTeds.LevelTol = (tempi \ 256) / 10.0

  'Read Checksum
    BaseTeds.ChkSum = ReadSensInt(cCHKSUMtag)
  'Mount Info
    Teds1401AT.MountStr = ReadSensStr(cMOUNTSTRadr, cMOUNTSTRlen)
  'Factory calibration date
    BaseTeds.CalDate = Date.Parse(ReadSensStr(cCALDATtag, cCALDATlen))
  'Optional user location in 19" rack: Format "UUUSSSNN" (Unit, Shelf, Number) "UU10SS01"
    BaseTeds.Location = ReadSensStr(cLOCATIONtag, cLOCATIONlen)
    ' Text fields come back padded with trailing spaces; they are stripped here and re-added by
    ' TedsToString.
    BaseTeds.Location = BaseTeds.Location.TrimEnd(" "c)
  'Optional user ID string
    BaseTeds.UserStr = ReadSensStr(cDUMIDtag, cDUMIDlen)
    BaseTeds.UserStr = BaseTeds.UserStr.TrimEnd(" "c)

  'transmit own address
    BaseTeds.MyAdr = Chr(ReadSensInt(cMYADRtag))

  'check for head over mount
    IsHeadOverMount = CheckHeadOverMount(Teds1401AT.MountStr)

    ' Reached only when every read and the date parse succeeded.
    IsTedsValid = True

    ' A tolerance byte of 0 to 4 prompts the user. On OK the tolerance becomes 2.5 and the whole
    ' TEDS is rewritten. A failed write is reported in a message box and not rethrown, so LevelTol
    ' stays 2.5 in memory.
    If (TiltTeds.LevelTol < 0.5) Then
    'Do automatic old-teds update
      If (MsgBox("New Version of TiltView requires TEDS-Update." & vbCrLf & "OK to update sensor now?", MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "TEDS Update") = MsgBoxResult.Ok) Then
        TiltTeds.LevelTol = 2.5
        Try
          WriteTedsToSensor()
          MsgBox("Update was successfull.", MsgBoxStyle.Information, "TEDS Update")
        Catch ex As Exception
          MsgBox("Automatic Update failed. Please change value TOLERANCE to > 0.5!", MsgBoxStyle.Critical, "Error")
        End Try

      End If
    End If


  End Sub

  ''' <summary>
  ''' Builds "#", the address, "e" and the tag as two uppercase hex digits (tag 13 gives "0D"). It
  ''' parses the answer as hex and folds 32768 and up into the signed range, so 65535 becomes -1 and
  ''' CShort cannot overflow.
  ''' </summary>
  Private Function ReadSensInt(ByVal tag As Int16) As Int16

    Dim Sendstring As String
    Dim Answer As String
    Dim tmpi As Integer

    Sendstring = "#" + BaseTeds.MyAdr + "e" + tag.ToString("X2")
    Bif.Query(Sendstring, Answer, 500)
    tmpi = Val("&H" + Answer)
    If tmpi >= 32768 Then tmpi -= 65536

    Return CShort(tmpi)
  End Function

  ''' <summary>
  ''' A length of zero returns an empty string without querying. Shorter answers are accepted as
  ''' they are, and an answer longer than ln throws.
  ''' </summary>
  Private Function ReadSensStr(ByVal tag As Int16, ByVal ln As Int16) As String

    Dim Sendstring As String
    Dim Answer As String
    Dim s As String = ""

    If ln = 0 Then Return s
    Sendstring = "#" + BaseTeds.MyAdr + "s" + tag.ToString("X2")
    Bif.Query(Sendstring, Answer, 1000)
    If Answer.Length > ln Then
      Throw New IXRARIX1400Exception("[RDT04] Answer too long")
    End If
    s = Answer

    Return s

  End Function

  ''' <summary>
  ''' Writes back to the address the sensor was read from.
  ''' </summary>
  Public Overrides Sub WriteTedsToSensor()

    WriteTedsToSensor(BaseTeds.MyAdr)

  End Sub

  ''' <summary>
  ''' Every query goes to SensAdr, while the stored BaseTeds.MyAdr is written as the final word,
  ''' after the checksum.
  ''' </summary>
  Public Overrides Sub WriteTedsToSensor(SensAdr As Char)

  'Serialnumber
    Dim tmp As Integer
    ' Two serial characters per word, first character in the low byte. Example: "AB" gives 65 +
    ' 256*66 = 16961. The serial must have at least 4 characters.
    tmp = Asc(BaseTeds.Serial.Chars(0)) + 256 * Asc(BaseTeds.Serial.Chars(1))
    If tmp >= 32768 Then tmp -= 65536
    WriteSensInt(SensAdr, cSERIAL1tag, CShort(tmp))
    tmp = Asc(BaseTeds.Serial.Chars(2)) + 256 * Asc(BaseTeds.Serial.Chars(3))
    If tmp >= 32768 Then tmp -= 65536
    WriteSensInt(SensAdr, cSERIAL2tag, CShort(tmp))

    ' The tolerance is stored in tenths in one byte, so only 0.1 to 25.5 fit; anything else,
    ' including zero, is reset to 2.5.
    If (TiltTeds.LevelTol <= 0) Or (TiltTeds.LevelTol > 25.5) Then
      TiltTeds.LevelTol = 2.5
    End If

    Dim tolint As Int16
    Dim LowByte As Integer
    tolint = ToInteger(10.0 * TiltTeds.LevelTol)
    ' The tolerance goes to the high byte and NumberAverages to the low byte, which must stay
    ' within 0 to 255. For example, 2.5 and 16 give 25*256+16 = 6416; a tolerance of 25.5 gives at
    ' least 65280, which is folded negative.
    tmp = tolint * 256 + Teds1401AT.NumberAverages
    If tmp >= 32768 Then tmp -= 65536
    WriteSensInt(SensAdr, cAVGTOLtag, CShort(tmp))

  'Offset Tilt A
    WriteSensInt(SensAdr, cCALOFSatag, CShort(Teds1401AT.CalOfsA - If(Teds1401AT.CalOfsA >= 32768, 65536, 0)))
    WriteSensInt(SensAdr, cCALSKLatag, CShort(Teds1401AT.CalSclA - If(Teds1401AT.CalSclA >= 32768, 65536, 0)))
    WriteSensInt(SensAdr, cCALALGatag, Teds1401AT.CalAlgA)
  'Offset Tilt B
    WriteSensInt(SensAdr, cCALOFSbtag, CShort(Teds1401AT.CalOfsB - If(Teds1401AT.CalOfsB >= 32768, 65536, 0)))
    WriteSensInt(SensAdr, cCALSKLbtag, CShort(Teds1401AT.CalSclB - If(Teds1401AT.CalSclB >= 32768, 65536, 0)))
    WriteSensInt(SensAdr, cCALALGbtag, Teds1401AT.CalAlgB)
    'Temperature offset
    WriteSensInt(SensAdr, cTMPOFStag, Teds1401AT.TmprOfs)
    tmp = Teds1401AT.TmprCompA
    If tmp < 0 Then tmp += 256
    LowByte = Teds1401AT.TmprCompB
    If LowByte < 0 Then LowByte += 256
    ' Inverse of the split in ReadTedsFromSensor: A = -1 and B = 2 become 255*256+2 = 65282, which
    ' is written as -254.
    tmp = tmp * 256 + LowByte
    If tmp >= 32768 Then tmp -= 65536
    WriteSensInt(SensAdr, cTMPCOMPtag, CShort(tmp))
  'Mount Offsets
    WriteSensInt(SensAdr, cUSEROFSAtag, Teds1401AT.MountOfsA)
    WriteSensInt(SensAdr, cUSEROFSBtag, Teds1401AT.MountOfsB)
  'Mount position
    WriteSensInt(SensAdr, cCENTERXtag, CShort(ToInteger(10.0 * TiltTeds.CenterX)))
    WriteSensInt(SensAdr, cCENTERYtag, CShort(ToInteger(10.0 * TiltTeds.CenterY)))
  'SENS-MOUNT-STRING
    WriteSensStr(SensAdr, cMOUNTSTRadr, cMOUNTSTRlen, Teds1401AT.MountStr)

  'Factory Calib Date
    WriteSensStr(SensAdr, cCALDATtag, cCALDATlen, BaseTeds.CalDate.ToString("yyyy-MM-dd"))
    WriteSensStr(SensAdr, cLOCATIONtag, cLOCATIONlen, BaseTeds.Location)
    WriteSensStr(SensAdr, cDUMIDtag, cDUMIDlen, BaseTeds.UserStr)

    ' The checksum is recomputed from the current calibration and temperature fields, so it
    ' matches values changed by the Calibrate functions. The mount, position and text fields are
    ' not part of it.
    WriteSensInt(SensAdr, cCHKSUMtag, CalcTedsChecksum())
    WriteSensInt(SensAdr, cMYADRtag, CShort(Asc(BaseTeds.MyAdr)))

  End Sub

  ''' <summary>
  ''' Sends "#", the address, "E", the tag in two hex digits and the value in four. A negative Int16
  ''' formats as its two's complement, so -1 is sent as FFFF. Any answer other than "OK" throws.
  ''' </summary>
  Private Function WriteSensInt(ByVal sadr As Char, ByVal tag As Int16, ByVal val As Int16) As Boolean

    Dim Sendstring As String
    Dim Answer As String

    Sendstring = "#" + sadr + "E" + tag.ToString("X2")
    Sendstring += (val.ToString("X4"))
    Bif.Query(Sendstring, Answer, 1000)
    If Answer <> "OK" Then
      Throw New IXRARIX1400Exception("[WRI04] TEDS write int error: " & Answer)
    End If
  End Function

  ''' <summary>
  ''' Strings shorter than l are sent unpadded, longer ones are cut to l, and a line feed ends the
  ''' text. Any answer other than "OK" throws.
  ''' </summary>
  Private Sub WriteSensStr(ByVal sadr As Char, ByVal tag As Int16, ByVal l As Int16, ByVal s As String)

    Dim Sendstring As String
    Dim Answer As String

    If (Len(s) < l) Then
      l = CShort(Len(s))
    End If
    Sendstring = "#" + sadr + "S" + tag.ToString("X2")
    Sendstring += (s.Substring(0, l) & vbLf)
    Bif.Query(Sendstring, Answer, 2000)
    If Answer <> "OK" Then
      Throw New IXRARIX1400Exception("[WRS02] TEDS write string error: " & Answer)
    End If

  End Sub

  ''' <summary>
  ''' Rounds half away from zero, since Fix truncates toward zero: 2.5 gives 3 and -2.5 gives -3.
  ''' </summary>
  Private Function ToInteger(ByVal x As Single) As Integer

    If x >= 0 Then
      x = Fix(x + 0.5)
    Else
      x = Fix(x - 0.5)
    End If

    Return CInt(x)

  End Function

  'Checksum analog IXRARIX1401A
  Private Function SumInt16(ByVal i As Integer) As Integer
    ' Adds the high and low bytes of a 16-bit word modulo 256, after mapping negatives to
    ' unsigned. For example, -2 becomes 65534, then 255 + 254 = 509, giving 253.
    Dim v As Long
    If i < 0 Then
      i = 65536 + i
    End If
    'int division
    v = (i \ 256) + (i Mod 256)
    Return CInt(v Mod 256)
  End Function

  ''' <summary>
  ''' Sums the byte sums of the seven calibration and offset words plus the two compensation bytes.
  ''' It then returns the two's complement modulo 256, so the total plus the checksum is a multiple
  ''' of 256: a total of 200 gives 56, and 0 stays 0.
  ''' </summary>
  Public Function CalcTedsChecksum() As Byte

    Dim v As Long
    Dim tmp As Integer

    v = 0
    v += SumInt16(Teds1401AT.CalOfsA)
    v += SumInt16(Teds1401AT.CalSclA)
    v += SumInt16(Teds1401AT.CalAlgA)
    v += SumInt16(Teds1401AT.CalOfsB)
    v += SumInt16(Teds1401AT.CalSclB)
    v += SumInt16(Teds1401AT.CalAlgB)
    v += SumInt16(Teds1401AT.TmprOfs)
    tmp = Teds1401AT.TmprCompA
    If tmp < 0 Then tmp += 256
    v += tmp
    tmp = Teds1401AT.TmprCompB
    If tmp < 0 Then tmp += 256
    v += tmp
    v = v Mod 256
    If v <> 0 Then v = 256 - v
    Return CByte(v)

  End Function

  ''' <summary>
  ''' Serial only names the file. The stored serial, address and all other fields come from its
  ''' contents, and the checksum is taken as stored without being checked.
  ''' </summary>
  Public Overrides Sub ReadTedsFromFile(ByVal FilePath As String, ByVal Serial As String)

    Dim sr As IO.StreamReader
    Dim fn As String = FilePath
    Dim s As String

    ' The backup file is named IXRARIX1401AT plus the serial plus ".tbk", inside FilePath.
    If Not (fn.EndsWith(System.IO.Path.DirectorySeparatorChar)) Then fn += System.IO.Path.DirectorySeparatorChar

    fn += "IXRARIX1401AT" & Serial & ".tbk"
    sr = New IO.StreamReader(fn)
    s = sr.ReadToEnd()
    sr.Close()

    ParseTedsFromString(s)

  End Sub

  ''' <summary>
  ''' Names the file by the current BaseTeds.Serial and replaces any existing file. The checksum
  ''' written is the stored one, not a recomputed one.
  ''' </summary>
  Public Overrides Sub WriteTedsToFile(ByVal FilePath As String)

    Dim sw As IO.StreamWriter
    Dim fn As String = FilePath

    If Not (fn.EndsWith(System.IO.Path.DirectorySeparatorChar)) Then fn += System.IO.Path.DirectorySeparatorChar

    fn += "IXRARIX1401AT" & BaseTeds.Serial & ".tbk"
    sw = New IO.StreamWriter(fn)
    sw.Write(TedsToString())
    sw.Close()

  End Sub

  ''' <summary>
  ''' Measures synchronously and raises the event afterwards. An exception from the measurement
  ''' propagates, and then no event is raised.
  ''' </summary>
  Public Overrides Sub BeginTiltMeasurement()

    Dim xp As Single
    Dim yp As Single
    Dim tp As Single

    TiltMeasurement(xp, yp, tp)
    RaiseTiltMeasuredEvent(SensorIndex, xp, yp, tp)

  End Sub

  Public Overrides Sub TiltMeasurement(ByRef TiltByX As Single, ByRef TiltByY As Single, ByRef Temperature As Single)
    TiltMeasurement(TiltByX, TiltByY, Temperature, False)
  End Sub

  ''' <summary>
  ''' The "m" answer must be exactly "AAAA BBBB TTTT": three signed four-digit hex words for axis A,
  ''' axis B and temperature, separated by spaces. Tilt words are divided by 10 and the temperature
  ''' word by 16, so 0190 hex = 400 gives 25.0.
  ''' </summary>
  Public Overrides Sub TiltMeasurement(ByRef TiltByX As Single, ByRef TiltByY As Single, ByRef Temperature As Single, ByVal IgnoreMountInfo As Boolean)

    Dim Answer As String
    Dim TiltA As Integer
    Dim TiltB As Integer
    Dim TemperatureInt As Integer

    Bif.Query("#" + BaseTeds.MyAdr + "m", Answer, 2500)

    If Answer.Length <> 14 Then
      Throw New IXRARIX1400Exception("[RMT03] Answer format error: " & Answer)
    End If
    If (Not Answer.Substring(4, 1) = " ") Or (Not Answer.Substring(9, 1) = " ") Then
      Throw New IXRARIX1400Exception("[RMT02] Answer format error: " & Answer)
    End If

    Try
      TiltA = ParseHexSigned(Answer.Substring(0, 4))
      TiltB = ParseHexSigned(Answer.Substring(5, 4))
      TemperatureInt = ParseHexSigned(Answer.Substring(10, 4))
    Catch ex As Exception
      Throw New IXRARIX1400Exception("[RMT03] Answer format error: " & Answer)
    End Try

    ' For the four mount strings accepted by CheckHeadOverMount, each raw tilt is reduced by twice
    ' its axis's CalAlg value.
    If IsHeadOverMount Then
        TiltA -= 2 * Teds1401AT.CalAlgA
        TiltB -= 2 * Teds1401AT.CalAlgB
    End If

  'check for orientation of sensor
    If Not IgnoreMountInfo Then
        ' Character 3 chooses the axis mapping: "L" feeds axis B to X and A to Y, and anything
        ' else feeds A to X and B to Y. Characters 2 and 1 flip X and Y. With ":+-L", TiltB = 250
        ' and MountOfsB = 10, X = -(240)/10 = -24.0.
        If Teds1401AT.MountStr.Chars(3) = "L" Then
            ' Tiltview-Level mounted
            If (Teds1401AT.MountStr.Chars(2) = "-") Then
                TiltByX = (-1 * (TiltB - Teds1401AT.MountOfsB)) / 10.0
            Else
                TiltByX = (1 * (TiltB - Teds1401AT.MountOfsB)) / 10.0
            End If

            If (Teds1401AT.MountStr.Chars(1) = "-") Then
                TiltByY = (1 * (TiltA - Teds1401AT.MountOfsA)) / 10.0
            Else
                TiltByY = (-1 * (TiltA - Teds1401AT.MountOfsA)) / 10.0
            End If
        Else
            ' Tiltview-Stitch mounted
            If (Teds1401AT.MountStr.Chars(2) = "-") Then
                TiltByX = (1 * (TiltA - Teds1401AT.MountOfsA)) / 10.0
            Else
                TiltByX = (-1 * (TiltA - Teds1401AT.MountOfsA)) / 10.0
            End If

            If (Teds1401AT.MountStr.Chars(1) = "-") Then
                TiltByY = (-1 * (TiltB - Teds1401AT.MountOfsB)) / 10.0
            Else
                TiltByY = (1 * (TiltB - Teds1401AT.MountOfsB)) / 10.0
            End If
        End If
    Else
            ' no orientation
            TiltByX = (1 * (TiltB - Teds1401AT.MountOfsB)) / 10.0
            ' This unoriented mapping equals the "L" case with two plus signs.
            TiltByY = (-1 * (TiltA - Teds1401AT.MountOfsA)) / 10.0
    End If

    Temperature = TemperatureInt / 16.0

  End Sub

  ''' <summary>
  ''' Uses the same 14-character layout from the "c" command, but the values are parsed as unsigned
  ''' 0 to 65535. They are returned without offsets, mount mapping or scaling.
  ''' </summary>
  Public Overrides Sub ReadRawvalues(ByRef RawTiltA As Integer, ByRef RawTiltB As Integer, ByRef RawTemperature As Integer)

    Dim Answer As String

    Bif.Query("#" + BaseTeds.MyAdr + "c", Answer, 2000)

    If (Not Answer.Length = 14) OrElse (Not Answer.Substring(4, 1) = " ") OrElse (Not Answer.Substring(9, 1) = " ") Then
      Throw New IXRARIX1400Exception("[RRV02] Answer format error: " & Answer)
    End If

    Try
      RawTiltA = Integer.Parse(Answer.Substring(0, 4), Globalization.NumberStyles.AllowHexSpecifier)
      RawTiltB = Integer.Parse(Answer.Substring(5, 4), Globalization.NumberStyles.AllowHexSpecifier)
      RawTemperature = Integer.Parse(Answer.Substring(10, 4), Globalization.NumberStyles.AllowHexSpecifier)
    Catch e As Exception
      Throw New IXRARIX1400Exception("[RRV03] Answer format error: " & Answer)
    End Try

  End Sub

  ''' <summary>
  ''' Expects exactly 96 characters: "!", sixteen four-digit hex words, then serial (4), address
  ''' (1), date (10), location (8), mount string (4) and user string (4), at the offsets used below.
  ''' An empty string throws from Substring(0, 1) before the length test.
  ''' </summary>
  Private Sub ParseTedsFromString(ByVal s As String)

  'Do format check (starts with "!"

    If (Not s.Substring(0, 1) = "!") Or (Not s.Length = 96) Then
      Throw New IXRARIX1400Exception("[TEDS01] Teds format error")
    End If

    Try

      ' Offsets and scales are parsed as unsigned values 0 to 65535; the other words go through
      ' ParseHexSigned.
      Teds1401AT.CalOfsA = Integer.Parse(s.Substring(1, 4), Globalization.NumberStyles.AllowHexSpecifier)
      Teds1401AT.CalSclA = Integer.Parse(s.Substring(5, 4), Globalization.NumberStyles.AllowHexSpecifier)
      Teds1401AT.CalAlgA = ParseHexSigned(s.Substring(9, 4))

      Teds1401AT.CalOfsB = Integer.Parse(s.Substring(13, 4), Globalization.NumberStyles.AllowHexSpecifier)
      Teds1401AT.CalSclB = Integer.Parse(s.Substring(17, 4), Globalization.NumberStyles.AllowHexSpecifier)
      Teds1401AT.CalAlgB = ParseHexSigned(s.Substring(21, 4))

      Teds1401AT.TmprOfs = ParseHexSigned(s.Substring(25, 4))
      Teds1401AT.TmprCompA = ParseHexSigned(s.Substring(29, 4))
      Teds1401AT.TmprCompB = ParseHexSigned(s.Substring(33, 4))

      Teds1401AT.MountOfsA = ParseHexSigned(s.Substring(37, 4))
      Teds1401AT.MountOfsB = ParseHexSigned(s.Substring(41, 4))

      ' NumberAverages is a whole word here, not the low byte used on the sensor.
      Teds1401AT.NumberAverages = ParseHexSigned(s.Substring(45, 4))

      TiltTeds.CenterX = ParseHexSigned(s.Substring(49, 4)) / 10.0
      TiltTeds.CenterY = ParseHexSigned(s.Substring(53, 4)) / 10.0

      ' The tolerance is stored in tenths: 0019 hex gives 2.5.
      TiltTeds.LevelTol = ParseHexSigned(s.Substring(57, 4)) / 10.0

      BaseTeds.ChkSum = Integer.Parse(s.Substring(61, 4), Globalization.NumberStyles.AllowHexSpecifier)

    Catch e As Exception
      Throw New IXRARIX1400Exception("[TEDS04] Teds number format error")
    End Try

    BaseTeds.Serial = s.Substring(65, 4)
    BaseTeds.MyAdr = CChar(s.Substring(69, 1))

    Try
      BaseTeds.CalDate = Date.Parse(s.Substring(70, 10))
    Catch ex As Exception
      Throw New IXRARIX1400Exception("[TEDS02] Teds date format error")
    End Try

    BaseTeds.Location = s.Substring(80, 8)
    BaseTeds.Location = BaseTeds.Location.TrimEnd(" "c)

    Teds1401AT.MountStr = s.Substring(88, 4)
    ' The mount string is validated here; ReadTedsFromSensor stores it without this check.
    If (Not Teds1401AT.MountStr.Substring(0, 1) = ":") Or
       (Not ((Teds1401AT.MountStr.Substring(1, 1) = "+") Or (Teds1401AT.MountStr.Substring(1, 1) = "-"))) Or
       (Not ((Teds1401AT.MountStr.Substring(2, 1) = "+") Or (Teds1401AT.MountStr.Substring(2, 1) = "-"))) Or
       (Not ((Teds1401AT.MountStr.Substring(3, 1) = "L") Or (Teds1401AT.MountStr.Substring(3, 1) = "S"))) Then
      Throw New IXRARIX1400Exception("[TEDS03] Teds mount format error")
    End If

    BaseTeds.UserStr = s.Substring(92, 4)
    BaseTeds.UserStr = BaseTeds.UserStr.TrimEnd(" "c)

  End Sub

  ''' <summary>
  ''' Builds the record that ParseTedsFromString reads, in the same order. Offsets and scales are
  ''' masked to 16 bits, and signed Int16 fields format as two's complement. Positions and tolerance
  ''' go back as rounded tenths, and text fields are padded with spaces and cut to their widths so
  ''' each lands at its fixed offset.
  ''' </summary>
  Private Function TedsToString() As String

  'Gets the TEDS Block as String

    Dim s As String

    s = "!"

  'First TEDS Part

    s += (Teds1401AT.CalOfsA And &HFFFF).ToString("X04")
    s += (Teds1401AT.CalSclA And &HFFFF).ToString("X04")
    s += Teds1401AT.CalAlgA.ToString("X04")

    s += (Teds1401AT.CalOfsB And &HFFFF).ToString("X04")
    s += (Teds1401AT.CalSclB And &HFFFF).ToString("X04")
    s += Teds1401AT.CalAlgB.ToString("X04")

    s += Teds1401AT.TmprOfs.ToString("X04")
    s += Teds1401AT.TmprCompA.ToString("X04")
    s += Teds1401AT.TmprCompB.ToString("X04")

    s += Teds1401AT.MountOfsA.ToString("X04")
    s += Teds1401AT.MountOfsB.ToString("X04")

    s += Teds1401AT.NumberAverages.ToString("X04")

    s += CShort(ToInteger(10.0 * TiltTeds.CenterX)).ToString("X04")
    s += CShort(ToInteger(10.0 * TiltTeds.CenterY)).ToString("X04")
    s += CShort(ToInteger(10.0 * TiltTeds.LevelTol)).ToString("X04")

    s += BaseTeds.ChkSum.ToString("X04")

    s += (BaseTeds.Serial + "    ").Substring(0, 4)
    s += (BaseTeds.MyAdr & " ").Substring(0, 1)
    s += BaseTeds.CalDate.ToString("yyyy-MM-dd")
    s += (BaseTeds.Location + "        ").Substring(0, 8)

    s += (Teds1401AT.MountStr + "    ").Substring(0, 4)

    s += (BaseTeds.UserStr + "    ").Substring(0, 4)

    Return s

  End Function

  ''' <summary>
  ''' ref is in degrees and must lie between 15 and 30; otherwise False is returned and nothing
  ''' changes. raw is in sixteenths of a degree, and the difference is added to TmprOfs in
  ''' sixteenths: ref 25.0 and raw 392 (24.5) give 0.5, i.e. 8 steps. Only memory is changed.
  ''' </summary>
  Public Function CalibrateTemperatureOffset(ByVal ref As Single, ByVal raw As Integer) As Boolean

    Dim Success As Boolean = False

    Dim TempDiffC As Double
    Dim TempDiffIntStep As Integer

  'temperature calibration
    If (ref < 15) Or (ref > 30) Then Exit Function 'parameter error

    TempDiffC = ref - raw / 16.0

    TempDiffIntStep = CInt(Math.Floor(TempDiffC * 16 + 0.5))
    Teds1401AT.TmprOfs += TempDiffIntStep

    Success = True

    Return Success


  End Function

  ''' <summary>
  ''' Inverts the mount mapping of TiltMeasurement to get raw tenths of a degree for axes A and B.
  ''' Each is converted to counts as kg times its sine and added to CalOfsA or CalOfsB. With kg =
  ''' 636 and a raw value of 10, 636 * sin(1°) = 11.1, which rounds to 11. Serials starting with "E"
  ''' or "F" use kg = 2078.
  ''' </summary>
  Public Function CalibrateTiltZeroOffset(ByVal TiltByX As Single, ByVal TiltByY As Single) As Boolean

    Dim Success As Boolean = False

  'Tilt 0 calibration
    Dim OfsA As Integer
    Dim OfsB As Integer
    Dim kg As Double
    Dim TiA As Double
    Dim TiB As Double

    If (Me.BaseTeds.Serial.StartsWith("E")) Or (Me.BaseTeds.Serial.StartsWith("F")) Then
      kg = 2078 '0.1µrad
    Else
      kg = 636 '0.1µrad
    End If

    ' The inverse of TiltMeasurement: character 2 of the mount string gives the sign of X and
    ' character 1 that of Y.
    If (Teds1401AT.MountStr.Chars(3) = "L") Then
      If (Teds1401AT.MountStr.Chars(2) = "-") Then
        TiB = -10.0F * (TiltByX) + Teds1401AT.MountOfsB
      Else
        TiB = +10.0F * (TiltByX) + Teds1401AT.MountOfsB
      End If

      If (Teds1401AT.MountStr.Chars(1) = "-") Then  'Changed X and Y
            TiA = +10.0F * (TiltByY) + Teds1401AT.MountOfsA
      Else
            TiA = -10.0F * (TiltByY) + Teds1401AT.MountOfsA
      End If
    Else
        If (Teds1401AT.MountStr.Chars(2) = "-") Then
            TiA = +10.0F * (TiltByX) + Teds1401AT.MountOfsA
        Else
            TiA = -10.0F * (TiltByX) + Teds1401AT.MountOfsA
        End If

        If (Teds1401AT.MountStr.Chars(1) = "-") Then
            TiB = -10.0F * (TiltByY) + Teds1401AT.MountOfsB
        Else
            TiB = +10.0F * (TiltByY) + Teds1401AT.MountOfsB
        End If
    End If

    OfsA = CInt(Math.Floor(kg * Math.Sin(TiA / 10.0 * (Math.PI / 180)) + 0.5))
    OfsB = CInt(Math.Floor(kg * Math.Sin(TiB / 10.0 * (Math.PI / 180)) + 0.5))

    Teds1401AT.CalOfsA += OfsA
    Teds1401AT.CalOfsB += OfsB

    Success = True

    Return Success


  End Function

  ''' <summary>
  ''' RawZero, RawPlus and RawMinus are readings at zero and at plus and minus RefAngle degrees, and
  ''' RawPlus must differ from RawMinus. With s = sin(RefAngle), scale = kg*20000*s/(P-M), offset =
  ''' kg*s*(P+M)/(P-M), and alignment = -1800/pi*asin((2Z-P-M)*s/(P-M)) in tenths. Example: kg 636,
  ''' angle 30, P 1100, M -900 and Z 0 give scale 3180, offset 31.8 before temperature correction,
  ''' and alignment 29.
  ''' </summary>
  Public Function CalibrateTilt3Point(ByVal Axis As Char, ByVal RefAngle As Double, ByVal RawZero As Double, ByVal RawPlus As Double, ByVal RawMinus As Double, ByVal Temperature As Double) As Boolean

    Dim Success As Boolean = False

    Dim kg As Double
    Dim ko As Double
    Dim krg As Double
    Dim ku As Double
    Dim kt As Double

    If (Me.BaseTeds.Serial.StartsWith("E")) Or (Me.BaseTeds.Serial.StartsWith("F")) Then
      kg = 2078 '0.1µrad
      kt = 2
    Else
      kg = 636 '0.1µrad
      kt = 1
    End If

    ku = kg * 20000 * Math.Sin(RefAngle * Math.PI / 180) / (RawPlus - RawMinus)
    ko = kg * Math.Sin(RefAngle * Math.PI / 180) * (RawPlus + RawMinus) / (RawPlus - RawMinus)
    krg = 2 * RawZero - RawPlus - RawMinus
    krg = krg * Math.Sin(RefAngle * Math.PI / 180) / (RawPlus - RawMinus)
    ' 1800/pi turns radians into tenths of a degree.
    krg = -1800 / Math.PI * Math.Asin(krg)

    ' Any Axis other than "A" updates axis B. The offset is corrected for temperature with the
    ' axis coefficient, and kt doubles the correction for "E" and "F" serials.
    If Axis = "A" Then
      ko -= Teds1401AT.TmprCompA * Temperature * 16 * kt / 256
      Teds1401AT.CalOfsA = CInt(Math.Floor(ko + 0.5))
      Teds1401AT.CalSclA = CInt(Math.Floor(ku + 0.5))
      Teds1401AT.CalAlgA = CShort(Math.Floor(krg + 0.5))
    Else
      ko -= Teds1401AT.TmprCompB * Temperature * 16 * kt / 256
      Teds1401AT.CalOfsB = CInt(Math.Floor(ko + 0.5))
      Teds1401AT.CalSclB = CInt(Math.Floor(ku + 0.5))
      Teds1401AT.CalAlgB = CShort(Math.Floor(krg + 0.5))
    End If

    Success = True

    Return Success

  End Function

  ''' <summary>
  ''' Computes the modelled tilt y for a raw reading x, with a(0) as dead angle, a(1) as sensitivity
  ''' and a(2) as drift. It fills dyda(1) to dyda(3) with the derivatives for a(0) to a(2), so dyda
  ''' needs at least four elements. Example: kg 636, a = {0, 10000, 0}, TemperatureRaw 0 and x = 318
  ''' give k = 318 and asin(0.5) = 300 tenths; adding 1 gives y = 30.1.
  ''' </summary>
  Public Function ModelFunction(ByVal Axis As Char,
                                ByVal TemperatureRaw As Integer,
                                ByVal x As Double,
                                ByVal a As Double(),
                                ByVal dyda As Double()) As Double

    Dim y As Double
    Dim kg As Double
    Dim kt As Double

    Dim DeadAngle As UInt16 '0.1µrad
    Dim Sensitivity As UInt16 '0.1µrad
    Dim ia32_drift As Int16 '0.1µrad

    Dim k As Int32
    Dim ud_1401 As UInt16
    Dim Slope As Double
    Dim TemperatureDrift As Double
    Dim Angle As Double
    Dim Ratio As Double

  'parameter separation
    DeadAngle = CUShort(Math.Floor(a(0)))
    Sensitivity = CUShort(Math.Floor(a(1)))
    ia32_drift = CShort(Math.Floor(a(2)))

  'Model 1401
    ud_1401 = CUShort(Math.Floor(x / 10000 * Sensitivity))
    If (Me.BaseTeds.Serial.StartsWith("E")) Or (Me.BaseTeds.Serial.StartsWith("F")) Then
      kg = 2078 '0.1µrad
      kt = 2
    Else
      kg = 636 '0.1µrad
      kt = 1
    End If

  'temperature drift
    If Axis = "A"c Then
      TemperatureDrift = Teds1401AT.TmprCompA * kt / 256 * TemperatureRaw
    Else
      TemperatureDrift = Teds1401AT.TmprCompB * kt / 256 * TemperatureRaw
    End If
    ' The temperature term shifts the dead angle before it is subtracted.
    DeadAngle += CShort(TemperatureDrift)

  'TLTVAL32
    k = ud_1401
    k -= DeadAngle
    ' k is clamped to plus or minus kg so that Asin stays defined.
    If k > kg Then k = CInt(kg)
    If k < -kg Then k = CInt(-kg)
    Angle = 1800 / Math.PI * Math.Asin(k / kg)
    ' CShort rounds the angle in tenths to a whole number.
    k = CShort(Angle)

  'TLTVALOFF_32
    k += ia32_drift
  'round +0.1
    k += 1

  'Model 1400
    y = k / 10.0

  'derivatives
    Slope = x / 10000.0
    ' The derivatives use the continuous model without rounding. Ratio is clamped to ±0.99 so the
    ' square root stays above zero near the asin limits.
    Ratio = (Slope * a(1) - a(0)) / kg
    If Ratio > 0.99 Then Ratio = 0.99
    If Ratio < -0.99 Then Ratio = -0.99
    dyda(1) = 180.0 / Math.PI / Math.Sqrt(1 - Ratio ^ 2) / -kg

    dyda(2) = 180.0 / Math.PI / Math.Sqrt(1 - Ratio ^ 2) * Slope / kg

    dyda(3) = 1 / 10.0 '0.1µrad

    Return y

  End Function

  ''' <summary>
  ''' Matches the whole string exactly: "L" mounts with opposite signs and "S" mounts with equal
  ''' signs count as head over mount.
  ''' </summary>
  Public Overrides Function CheckHeadOverMount(ByVal MountStr As String) As Boolean
    Dim rValue As Boolean = False
    If MountStr = ":+-L" Then rValue = True
    If MountStr = ":-+L" Then rValue = True
    If MountStr = ":++S" Then rValue = True
    If MountStr = ":--S" Then rValue = True
  'other possibilities
    Return rValue
  End Function

End Class

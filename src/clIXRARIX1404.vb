' Talks to one bus-addressed data logger through Bif queries. It reads and writes the logger's
' configuration and calibration record, kept in Teds1404 plus the base class's BaseTeds and
' LoggerTeds, and mirrors that record to and from .tbk text files. It also converts raw counts to
' physical values and pulls the stored log in blocks. The TEDS revision and Generation, both set
' by ReadTedsFromSensor, pick the record layout, the checksum fields and the conversion formulas
' used everywhere else. A readout starts in BeginReadoutData with an asynchronous query; its
' callback decodes the reply into ReadoutInfo and the channel series, then arms ReadoutTimer,
' whose Tick sends the next block request, until the requested points are in or the readout fails.
Imports System.IO

Imports TiltView.clIXRARIXLogger

''' <summary>
''' MyBase.BaseTeds, MyBase.LoggerTeds and MyBase.ReadoutInfo are the records that the parsing,
''' encoding and readout code here read and fill; this class adds the device-specific part in
''' Teds1404 and the device details set by ReadLoggerDetails.
''' </summary>
Public Class clIXRARIX1404
    Inherits clIXRARIXLogger


    ''' <summary>
    ''' ReadLoggerDetails sets the model from one digit of the h00 reply, and each digit 1 to 4 maps
    ''' to the member with that same numeric value; any other digit, a reply of unexpected length,
    ''' or a revision A or B record leaves Unknown.
    ''' </summary>
    Public Enum eTHchip
        Unknown = 0
        SHT15 = 1
        LC = 2
        SHT35 = 3
        SHT45 = 4
    End Enum

    ''' <summary>
    ''' The device-specific half of the record. Offsets and scales travel as one byte each in the
    ''' record string, so they are meant to stay within -128..127. Assigning the structure copies
    ''' its fields, but both copies then point at the same AuxOfs and AuxScl arrays, which is why
    ''' ReadTrueCalibrationValues gives its copy new arrays. The arrays hold four entries, one per
    ''' aux channel, and must be allocated before parsing; the constructor does this for Teds1404.
    ''' </summary>
    Public Structure tTeds1404
        Public CalOffsetTempr As Short
        Public CalOffsetHumi As Short
        Public CalScaleTempr As Short
        Public CalScaleHumi As Short
        Public AuxOfs() As Integer
        Public AuxScl() As Integer

        ''' <summary>
        ''' 'A', 'B' or 'C' choose the record layout in ParseTedsFromString, TedsToString and
        ''' CalcTedsChecksum; ClearTeds sets '-', for which the last two throw.
        ''' </summary>
        Public TedsRevision As Char
        Public LocationAux1 As String
        Public LocationAux2 As String
        Public LocationAux3 As String
        Public LocationAux4 As String
    End Structure


    ''' <summary>
    ''' Signature of LogFeeder: the calls here pass level 0 for progress notes, 1 for retries and 2
    ''' for failures, each with an empty source.
    ''' </summary>
    Public Delegate Sub mLogWithSource(ByVal Level As Integer, ByVal Source As String, ByVal Message As String)

    ''' <summary>
    ''' &amp;HFF marks "not yet read from a device": ReadLoggerDetails replaces it with a digit
    ''' value, ClearTeds restores it, and WriteTedsToFile falls back to TedsAimedGeneration while it
    ''' holds.
    ''' </summary>
    Private mGeneration As Byte = &HFF
    Private mFirmware As String = "-----"
    Private mChipModel As eTHchip

    ' New Device Truecalibration
    Private mHasMimicTeds As Boolean = False
    ''' <summary>
    ''' Snapshot of Teds1404 taken by ReadTrueCalibrationValues just before the f reply overwrites
    ''' Teds1404's coefficients; CalcPhysicalAux reads its aux coefficients for generation 2 with
    ''' readout format 0 or 1.
    ''' </summary>
    Private mMimicTeds As tTeds1404

    ''' <summary>
    ''' Both are stored by SetReadoutSensorsAndFormat before the logger answers, so they hold the
    ''' last requested values even when the logger rejected them. Formats 0, 1 and 2 are the
    ''' standard, compressed and G2scaled readouts set up in BeginReadoutData.
    ''' </summary>
    Private mReadoutFormat As Byte
    Private mReadoutSensors As Byte


    ''' <summary>
    ''' Set by ReadoutMethod1Callback when the compressed readout moves to the next channel; the
    ''' next ReadoutTimer tick sends the L command for that channel, clears the flag, and only then
    ''' requests data.
    ''' </summary>
    Private MustSetNextSensor As Boolean = False

    ''' <summary>
    ''' Invoked without a null check in ReadTedsFromSensor, WriteTedsToSensor, the decoders and
    ''' every readout callback, so it must be assigned before any of them runs or a
    ''' NullReferenceException follows.
    ''' </summary>
    Public LogFeeder As mLogWithSource = Nothing

    Public Teds1404 As tTeds1404
    ''' <summary>
    ''' Set by ReadTedsFromString from the header digit, or inferred from the body length for files
    ''' without a header; WriteTedsToFile writes it back when no device generation is known.
    ''' </summary>
    Friend TedsAimedGeneration As Byte          ' Generation from TBK-File
    ''' <summary>
    ''' The character after the generation digit in a .tbk header, or vbNullChar for a file without
    ''' a header. WriteTedsToFile writes '1' there for a five-character serial and '0' otherwise,
    ''' and only those two are accepted on reading.
    ''' </summary>
    Friend TbkRev As Char = vbNullChar          ' TBK-FileFormat Revision

    ''' <summary>Chip Generation: 0 = std, 1 = t35, 2 = t35 Readout Bug</summary>
    Public ReadOnly Property Generation() As Byte
        Get
            ' Holds &HFF until ReadLoggerDetails runs; after that it is a value 0 to 9 from the
            ' logger's digit, or 0 or 1 chosen by revision.
            Return mGeneration
        End Get
    End Property

    ''' <summary>Logger Firmware Revision Number</summary>
    Public ReadOnly Property Firmware() As String
        Get
            Return mFirmware
        End Get
    End Property

    ''' <summary>Logger built with SHT Chip</summary>
    Public ReadOnly Property ChipModel() As eTHchip
        Get
            Return mChipModel
        End Get
    End Property

    ''' <summary>New Device Truecalibration</summary>
    Public ReadOnly Property MimicTeds() As tTeds1404
        Get
            ' Returns a copy of the structure, but the copy's AuxOfs and AuxScl are the same array
            ' objects as the stored ones, so writing their elements changes what CalcPhysicalAux
            ' uses.
            Return mMimicTeds
        End Get
    End Property

    ''' <summary>New Device True, Generation 2&3 Only</summary>
    Public ReadOnly Property HasMimicTeds() As Boolean
        Get
            ' Set in ReadTedsFromSensor: false for generations 0 and 1, true for 2 and above.
            Return mHasMimicTeds
        End Get
    End Property

    ''' <summary>New Device True, Generation 2&3 Only</summary>
    Public ReadOnly Property ReadoutFormat() As Byte
        Get
            ' Last format passed to SetReadoutSensorsAndFormat; CalcPhysicalAux branches on it for
            ' generation 2 devices.
            Return mReadoutFormat
        End Get
    End Property

    ''' <summary>New Device True, Generation 2&3 Only</summary>
    Public ReadOnly Property ReadoutSensors() As Byte
        Get
            ' Last channel mask passed to SetReadoutSensorsAndFormat, stored whether or not the
            ' logger accepted it.
            Return mReadoutSensors
        End Get
    End Property

    ''' <summary>
    ''' Bus address and interface go to the base constructor; the timer is created here because
    ''' ReadoutTimer is declared WithEvents and its Tick handler drives each readout step.
    ''' </summary>
    Public Sub New(ByVal MyAdr As Char, ByVal BusInterface As clIXRARIX1400Bif)
        MyBase.New(MyAdr, BusInterface)

        ReadoutTimer = New Timer()
        ' Integer(3) gives four elements, indices 0 to 3, one per aux channel; parsing, encoding
        ' and checksumming index them without a check, so none of those can run before this.
        Teds1404.AuxOfs = New Integer(3) {}
        Teds1404.AuxScl = New Integer(3) {}
    End Sub

    ''' <summary>
    ''' Sends L followed by the mask and the format as two upper-case hex digits each, so mask 3 and
    ''' format 1 give "L0301", with a 2000 ms timeout. Any reply ending in "OK" is accepted;
    ''' anything else throws SCFG01.
    ''' </summary>
    Public Sub SetReadoutSensorsAndFormat(ByVal ReadoutSensors As Byte, ByVal ReadoutFormat As Byte)
        Dim str As String = ""
        mReadoutFormat = ReadoutFormat
        mReadoutSensors = ReadoutSensors
        Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "L" & ReadoutSensors.ToString("X02") & ReadoutFormat.ToString("X02"), str, 2000, True)
        If Not str.EndsWith("OK") Then
            Throw New IXRARIX1400Exception("[SCFG01] The logger does not support the requested mask or readout format " & str & ".")
        End If
    End Sub

    ''' <summary>
    ''' Steps: i identifies the device and gives the revision; v gives the available channels for
    ''' revisions B and C; e returns the record, which is parsed and checksummed; then
    ''' ReadLoggerDetails and, for newer generations, the true-calibration values. The order matters
    ''' because the revision chooses how e is parsed and how h00 is read, and Generation decides
    ''' whether the f query is made.
    ''' </summary>
    Public Overrides Sub ReadTedsFromSensor()
        Dim ans As String = ""

        Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "i", ans, 2000, True)

        ' The identity reply starts with "1404" and ends with the revision letter: ten characters
        ' mean a five-character serial with the revision at index 9, nine mean a four-character
        ' serial with it at index 8. IsFiveCharSerial then shifts every field after the serial in
        ' ParseTedsFromString.
        If (ans.Length = 10) AndAlso (ans.Substring(0, 4) = "1404") Then
            Me.IsFiveCharSerial = True
            Me.Teds1404.TedsRevision = ans.Substring(9, 1)
        ElseIf (ans.Length = 9) AndAlso (ans.Substring(0, 4) = "1404") Then
            Me.IsFiveCharSerial = False
            Me.Teds1404.TedsRevision = ans.Substring(8, 1)
        Else
            Throw New IXRARIX1400Exception("[RDT09] IDFY read error: " & ans)
        End If

        ' Read the number of available readout channels
        If Me.Teds1404.TedsRevision = "B"c OrElse Me.Teds1404.TedsRevision = "C"c Then
            ' The reply is two hex digits forming the channel bitmask; "3F", for example, parses
            ' to 63.
            Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "v", ans, 2000, True)
            If ans.Length <> 2 Then
                Throw New IXRARIX1400Exception("[RDT10] IDFY read error: " & ans)
            End If
            Me.LoggerTeds.ChannelsAvail = CType(Byte.Parse(ans.Substring(0, 2), System.Globalization.NumberStyles.AllowHexSpecifier), eLogSensor)
        Else
            ' 63 sets the six low bits, one per channel that NextMask steps through, so a revision
            ' A device reports every channel as available.
            Me.LoggerTeds.ChannelsAvail = CType(63, eLogSensor)
        End If

        ' Read the TEDS
        Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "e", ans, 2000)
        ' The e reply lacks the leading "!" the parser demands, and passing the revision letter
        ' skips length-based detection; the reply must still meet that revision's minimum length
        ' or PTST01 is thrown.
        ParseTedsFromString("!" & ans, Me.Teds1404.TedsRevision)
        ' A stored record sums to zero because WriteTedsToSensor picks the checksum byte to cancel
        ' the rest. A mismatch only shows a warning: the parsed values stay in place and
        ' IsTedsValid is left as it was.
        If Me.CalcTedsChecksum() = 0 Then
            Me.IsTedsValid = True
        Else
            MsgBox("The TEDS is corrupted," & vbCrLf & "please store new values.",
                    MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "TEDS-Checksum Error")
        End If

        ReadLoggerDetails(MyBase.BaseTeds.MyAdr)

        ' Logger with TrueCalibrationTeds Versions (all generations)
        Select Case Generation
            ' Generation comes from ReadLoggerDetails just above and is a single digit there, so
            ' Case Else covers 3 and above.
            Case 0
                mHasMimicTeds = False
            Case 1 ' Generation T35
                mHasMimicTeds = False
            Case 2 ' Generation True; mimic TEDS available
                mHasMimicTeds = True
            Case Else
                mHasMimicTeds = True
        End Select

        If HasMimicTeds Then
            ' Runs after the e record is parsed and after ReadLoggerDetails, so the mimic copy it
            ' takes holds the e values.
            ReadTrueCalibrationValues()
        End If


        LogFeeder.Invoke(0, "", "TEDS read from sensor.")
        ' Clearing the flag makes a later WriteTedsToSensor send "00" in place of the interval
        ' unit until something sets the flag again.
        MyBase.LoggerTeds.IsRtcConfigDirty = False
    End Sub

    ''' <summary>
    ''' Write a TEDS to the transmitter.
    ''' </summary>
    ''' <param name="SensAdr">The bus address of the transmitter.</param>
    ''' <remarks>
    ''' Computes the checksum, encodes the TEDS and sends it to the transmitter.
    ''' </remarks>
    Public Overrides Sub WriteTedsToSensor(ByVal SensAdr As Char)
        ' Encodes the current record with a fresh checksum and sends it with the $ command; the
        ' reply must be exactly "OK" within 7500 ms, otherwise WRT04 is thrown and the dirty flag
        ' stays as it was.
        Dim reply As String = ""

        Dim c As Integer
        Dim tedsStr As String
        ' CalcTedsChecksum includes ChkSum in its sum, so it is zeroed first to drop out, then set
        ' to 256 minus the sum. Example: a sum of 55 gives ChkSum 201, and recomputing gives 55 +
        ' 201 = 256, which is 0 mod 256, the test ReadTedsFromSensor applies. A sum of 0 leaves
        ' ChkSum at 0.
        MyBase.BaseTeds.ChkSum = 0 'save last written checksum for comparison
        c = CalcTedsChecksum()
        If c <> 0 Then MyBase.BaseTeds.ChkSum = 256 - c

        tedsStr = TedsToString()
        ' Index 0 of the string is "!" and indices 1 and 2 hold the interval unit code ("02" or
        ' "03"); these two are the characters replaced.
        If MyBase.LoggerTeds.IsRtcConfigDirty = False Then
            Dim chars = tedsStr.ToCharArray()
            chars(1) = "0"c ' restore old settings to avoid clearing the logger memory
            chars(2) = "0"c
            tedsStr = New String(chars)
        End If

        Bif.Query(" #" & SensAdr & "$" & tedsStr, reply, 7500, True)
        If reply <> "OK" Then
            Throw New IXRARIX1400Exception("[WRT04] TEDS write error: " & reply)
        End If

        LogFeeder.Invoke(0, "", "TEDS written to sensor.")
        MyBase.LoggerTeds.IsRtcConfigDirty = False
    End Sub


    ' ########################################################################################################################

    ' ########################################################################################################################

    Public Sub ClearTeds()
        ' Resets the record to placeholder values. Encoding and checksumming both throw for
        ' revision '-', so a parse or device read has to set the revision again before the record
        ' can be written anywhere.
        Dim s As Integer

        ' Restores the not-read sentinel so WriteTedsToFile takes the generation from the last
        ' file read instead of a device.
        mGeneration = &HFF
        mFirmware = "----"
        mChipModel = eTHchip.Unknown

        ' New Device Truecalibration
        mHasMimicTeds = False

        Teds1404.CalOffsetTempr = 0
        Teds1404.CalOffsetHumi = 0
        Teds1404.CalScaleTempr = 0
        Teds1404.CalScaleHumi = 0
        ' Loops over the length of AuxOfs and clears AuxScl with the same index, so both arrays
        ' are expected to be equally long, four each from the constructor.
        For s = 0 To Teds1404.AuxOfs.Length - 1
            Teds1404.AuxOfs(s) = 0
            Teds1404.AuxScl(s) = 0
        Next
        Teds1404.TedsRevision = "-"c
        Teds1404.LocationAux1 = ""
        Teds1404.LocationAux2 = ""
        Teds1404.LocationAux3 = ""
        Teds1404.LocationAux4 = ""
        MyBase.BaseTeds.UserStr = ""
        ' Four characters, so TedsToString's serial length check passes for a cleared record.
        MyBase.BaseTeds.Serial = "0001"
        MyBase.BaseTeds.CalDate = Date.Parse("1999-12-31")
        MyBase.BaseTeds.Location = ""
    End Sub


    ''' <summary>
    ''' Reads the whole file and hands it to ReadTedsFromString; the path is used as given, unlike
    ''' the overload below that builds the name from a serial.
    ''' </summary>
    Public Overloads Sub ReadTedsFromFile(ByVal FilePathName As String)
        Dim sr As New StreamReader(FilePathName)

        Dim s As String = sr.ReadToEnd()
        sr.Close()
        ReadTedsFromString(s)
    End Sub

    ''' <summary>
    ''' Builds folder, separator, the fixed prefix, the serial and .tbk, with no dashes or time
    ''' code, so these names differ from those WriteTedsToFile creates.
    ''' </summary>
    Public Overrides Sub ReadTedsFromFile(ByVal FilePath As String, ByVal Serial As String)
        Dim FilePathName As String = FilePath

        ' A folder such as "C:\data" gets the separator appended so the file name is not glued
        ' onto the folder name.
        If FilePathName.EndsWith(Path.DirectorySeparatorChar) = False Then FilePathName = FilePathName & Path.DirectorySeparatorChar
        FilePathName = FilePathName & "IXRARIX1404" & Serial & ".tbk"

        Dim sr As New StreamReader(FilePathName)

        Dim content As String = sr.ReadToEnd()
        sr.Close()
        ReadTedsFromString(content)
    End Sub

    ''' <summary>
    ''' Accepts either a header of "§", a generation digit and a flag character followed by the
    ''' record body, or a body alone. Without a header the body length tells the revision: 96
    ''' characters is revision C with a four-character serial (generation taken as 1), 92 is
    ''' revision B and 68 revision A (generation 0). Any other length shows a message, records
    ''' generation 9 and still parses, which throws PTST03 unless the body is 97 characters long.
    ''' </summary>
    Public Sub ReadTedsFromString(ByVal s As String)
        If s.StartsWith("§") Then
            ' Byte.Parse of one character, so a non-digit generation throws FormatException.
            TedsAimedGeneration = Byte.Parse(s.Substring(1, 1))
            TbkRev = s.Substring(2, 1)
            ' An unknown flag stops here with the record untouched, though TedsAimedGeneration and
            ' TbkRev already hold the new header values.
            If (TbkRev <> "0"c) AndAlso (TbkRev <> "1"c) Then
                MsgBox("Unsupported TEDS format. Contact IXRARIX to obtain a newer version of this software. TEDS will not be set.",
                       MsgBoxStyle.Critical)
                Exit Sub
            End If
            ' Dropping the three header characters leaves the body starting at "!".
            s = s.Substring(3)
        Else
            TbkRev = vbNullChar
            If s.Length = 96 Then
                TedsAimedGeneration = 1
            ElseIf s.Length = 92 Or s.Length = 68 Then
                TedsAimedGeneration = &H0
            Else
                MsgBox("TBK file is corrupted.", MsgBoxStyle.Critical)
                TedsAimedGeneration = &H9
            End If
        End If
        ' The file body lacks the 14 characters the e reply carries before the interval field (six
        ' digits of event count, four of uptime, one byte each for consumption and battery), so
        ' placeholders are spliced in after the "!" to give the parser the device layout. This
        ' moves the body lengths 68, 92, 96 and 97 to 82, 106, 110 and 111, the values
        ' ParseTedsFromString matches.
        s = "!0000000000F0C5" & s.Substring(1)

        ' "*" makes the parser choose the revision and serial width from the length instead of
        ' trusting an earlier value.
        ParseTedsFromString(s, "*"c)
    End Sub

    ''' <summary>
    ''' Saves the record as a header plus TedsToString's body in a file named after the serial and
    ''' the current time code, so each save creates a new file rather than overwriting an earlier
    ''' one from a different minute.
    ''' </summary>
    Public Overrides Sub WriteTedsToFile(ByVal FilePath As String)
        Dim writer As StreamWriter
        Dim FilePathName As String = FilePath
        Dim ter As String = "0"

        If FilePathName.EndsWith(Path.DirectorySeparatorChar) = False Then FilePathName = FilePathName & Path.DirectorySeparatorChar
        ' Serial 0012 with time code 1BC071405, for example, gives the prefix followed by
        ' "-0012-1BC071405.tbk".
        FilePathName = FilePathName & "IXRARIX1404-" & MyBase.BaseTeds.Serial & "-" & CurrentTimeCode() & ".tbk"
        ' The flag character records the serial width for ReadTedsFromString, which accepts only
        ' '0' and '1' there.
        If BaseTeds.Serial.Length = 5 Then ter = "1"
        ' ReadTedsFromString takes the generation from one character and the flag from the next.
        ' mGeneration is 0-9 after a device read (ReadLoggerDetails); before one, or after
        ' ClearTeds, the generation of the file read last stands in its place.
        Dim TbkFirstLine = "§" & If(mGeneration = &HFF, TedsAimedGeneration, mGeneration).ToString() & ter

        ' Only ArgumentException is caught, which TedsToString raises for an unknown interval unit
        ' or a serial not four or five characters long; the unknown-revision exception and file
        ' errors go to the caller.
        Try
            ' The body is built before the file is opened, so an encoding error leaves no empty
            ' file behind.
            Dim finalString = TbkFirstLine + TedsToString()
            writer = New StreamWriter(FilePathName)
            writer.Write(finalString)
            writer.Close()
        Catch ex As ArgumentException
            MsgBox("TEDS error: " & ex.Message & vbCrLf & "File NOT written.",
                   MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a nine-character code: an indicator digit, a year letter, a month letter, a two-digit
    ''' day and the local time as HHmm. Months map January to 'A' through December to 'L'; the year
    ''' letter is 'A' for the fixed base year in the code and advances one letter per year. Example:
    ''' the year after the base, 7 March at 14:05, gives "1BC071405".
    ''' </summary>
    Private Function CurrentTimeCode() As String
        Dim TimeCode As String

        Dim time As DateTime = Now

        Dim indic As String = "0"
        Dim yearLetter As String = "A"
        Dim monthLetter As String = "A"
        Dim day As Integer = time.Day

        ' indic is "1" from the base year on and "0" before it.
        If time.Year >= 2026 Then
            indic = "1"
        End If

        yearLetter = ChrW(Asc("A") + (time.Year - 2026))
        monthLetter = ChrW(Asc("A") + (time.Month - 1))


        TimeCode = indic & yearLetter & monthLetter & day.ToString("D2") & time.ToString("HHmm")
        Return TimeCode
    End Function

    ''' <summary>
    ''' Decodes the record string into LoggerTeds, BaseTeds and Teds1404. Revision '*' means detect
    ''' by length; any other letter is trusted, and the string only has to reach that revision's
    ''' minimum length, extra characters being ignored. Fields are fixed-width hex or text at
    ''' offsets counted after the "!". A failure part way through leaves the fields decoded so far
    ''' already overwritten.
    ''' </summary>
    Private Sub ParseTedsFromString(ByVal s As String, ByVal Revision As Char)
        Dim a As Byte
        Dim idx As Integer = 0
        ' One extra character for every field after the serial when the serial has five
        ' characters.
        Dim umskorr As Integer = 0

        If Revision = "*"c Then
            ' These lengths include the "!" and the 14 leading characters: 82 for revision A, 106
            ' for B, 110 for C with a four-character serial and 111 for C with five.
            If s.Length = 30 + 28 + 24 Then
                Revision = "A"c
                Me.Teds1404.TedsRevision = "A"c
                Me.IsFiveCharSerial = False
            ElseIf s.Length = 30 + 46 + 30 Then
                Revision = "B"c
                Me.Teds1404.TedsRevision = "B"c
                Me.IsFiveCharSerial = False
            ElseIf s.Length = 30 + 50 + 30 Then
                Revision = "C"c
                Me.Teds1404.TedsRevision = "C"c
                Me.IsFiveCharSerial = False
            ElseIf s.Length = 30 + 50 + 30 + 1 Then
                Revision = "C"c
                Me.Teds1404.TedsRevision = "C"c
                Me.IsFiveCharSerial = True
            Else
                Throw New IXRARIX1400Exception("[PTST03] Teds format error: " & s)
            End If
        End If

        ' IsFiveCharSerial comes from the detection above or, for a device read, from the length
        ' of the identity reply.
        If Me.IsFiveCharSerial Then
            umskorr = 1
        End If

        If Revision = "A"c Then
            If s.Length < (30 + 28 + 24) Then
                Throw New IXRARIX1400Exception("[PTST01] Teds format error: " & s)
            End If
        ElseIf Revision = "B"c Then
            If s.Length < (30 + 46 + 30) Then
                Throw New IXRARIX1400Exception("[PTST01] Teds format error: " & s)
            End If
        ElseIf Revision = "C"c Then
            If s.Length < (30 + 50 + 30 + umskorr) Then
                Throw New IXRARIX1400Exception("[PTST01] Teds format error: " & s)
            End If
        Else
            Throw New IXRARIX1400Exception("[PTST03] Teds format error: " & s)
        End If
        ' This check runs after the length checks, so a short string fails with PTST01 even if its
        ' first character is also wrong.
        If s.Substring(0, 1) <> "!" Then Throw New IXRARIX1400Exception("[PTST02] Teds format error: " & s)
        ' After the "!" is removed, offsets 0-5 hold the event count, 6-9 the uptime, 10-11
        ' consumption and 12-13 battery capacity, all hex; the log interval starts at 14.
        s = s.Remove(0, 1)

        ' Event Flags and Uptime
        MyBase.LoggerTeds.LogEvents = Integer.Parse(s.Substring(0, 6), System.Globalization.NumberStyles.AllowHexSpecifier)
        MyBase.LoggerTeds.Uptime = Integer.Parse(s.Substring(6, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
        MyBase.LoggerTeds.Consumption = Byte.Parse(s.Substring(10, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        MyBase.LoggerTeds.BatCap = Byte.Parse(s.Substring(12, 2), System.Globalization.NumberStyles.AllowHexSpecifier)

        ' Log Interval
        a = Byte.Parse(s.Substring(14, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        ' Unit code 2 means seconds and 3 minutes. Any other code sets minutes, shows a warning
        ' and throws, so none of the fields after this one is parsed.
        If a = &H2 Then
            MyBase.LoggerTeds.LogIntervalUnit = eLogIntervalUnits.seconds
        ElseIf a = &H3 Then
            MyBase.LoggerTeds.LogIntervalUnit = eLogIntervalUnits.minutes
        Else
            MyBase.LoggerTeds.LogIntervalUnit = eLogIntervalUnits.minutes
            MsgBox("The TEDS is corrupted or zero," & vbCrLf & "please store new values.",
                    MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "TEDS-Error")
            Throw New IXRARIX1400Exception("[PTST03] Teds value error: " & s)
        End If
        ' One byte, so an interval value from 0 to 255 in the chosen unit.
        MyBase.LoggerTeds.LogIntervalValue = Byte.Parse(s.Substring(16, 2), System.Globalization.NumberStyles.AllowHexSpecifier)

        ' Log Sensors
        a = Byte.Parse(s.Substring(18, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        ' Bitmask of the channels the logger records; LogBuflenRecords and the readout callbacks
        ' use it.
        MyBase.LoggerTeds.LogSensors = CType(a, eLogSensor)

        ' Calibration Physical Channels
        a = Byte.Parse(s.Substring(20, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        ' The byte is read as two's complement: "F6" is 246, stored as -10, while "0A" stays 10.
        If a > 127 Then  ' declared value < 0
            Teds1404.CalOffsetTempr = a - 256
        Else
            Teds1404.CalOffsetTempr = a
        End If
        a = Byte.Parse(s.Substring(22, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        If a > 127 Then ' declared value < 0
            Teds1404.CalOffsetHumi = a - 256
        Else
            Teds1404.CalOffsetHumi = a
        End If

        a = Byte.Parse(s.Substring(24, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        ' Aux offsets and scales alternate per channel at 24-39 and use the same two's-complement
        ' reading through ConvByteSignedInt.
        Teds1404.AuxOfs(0) = ConvByteSignedInt(a)
        a = Byte.Parse(s.Substring(26, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        Teds1404.AuxScl(0) = ConvByteSignedInt(a)
        a = Byte.Parse(s.Substring(28, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        Teds1404.AuxOfs(1) = ConvByteSignedInt(a)
        a = Byte.Parse(s.Substring(30, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        Teds1404.AuxScl(1) = ConvByteSignedInt(a)
        a = Byte.Parse(s.Substring(32, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        Teds1404.AuxOfs(2) = ConvByteSignedInt(a)
        a = Byte.Parse(s.Substring(34, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        Teds1404.AuxScl(2) = ConvByteSignedInt(a)
        a = Byte.Parse(s.Substring(36, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        Teds1404.AuxOfs(3) = ConvByteSignedInt(a)
        a = Byte.Parse(s.Substring(38, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        Teds1404.AuxScl(3) = ConvByteSignedInt(a)

        ' Position of the checksum byte: 40 for revisions A and B, 44 for C, where the two scale
        ' bytes at 40-43 come first.
        idx = 40

        If Revision = "C"c Then
            a = Byte.Parse(s.Substring(40, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.CalScaleTempr = ConvByteSignedInt(a)
            a = Byte.Parse(s.Substring(42, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.CalScaleHumi = ConvByteSignedInt(a)

            idx = 44
        End If

        ' Device Serial
        MyBase.BaseTeds.ChkSum = Byte.Parse(s.Substring(idx, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        ' The checksum byte at idx is kept as read so CalcTedsChecksum can include it. The 4- or
        ' 5-character serial follows, then one address character; for revision C with a
        ' five-character serial that puts the serial at 46-50, the address at 51 and the date from
        ' 52.
        MyBase.BaseTeds.Serial = s.Substring(idx + 2, 4 + umskorr)
        MyBase.BaseTeds.MyAdr = s.Substring(idx + 6 + umskorr, 1)

        ' Calibration Date
        Try
            ' Ten characters, written as yyyy-MM-dd by TedsToString; any parse failure is rethrown
            ' as TEDS02.
            MyBase.BaseTeds.CalDate = Date.Parse(s.Substring(idx + 7 + umskorr, 10))
        Catch
            Throw New IXRARIX1400Exception("[TEDS02] Teds date format error")
        End Try

        ' Check the TEDS revision
        If Me.Teds1404.TedsRevision = "A"c Then
            ' Text fields are space-padded to a fixed width when encoded and trimmed of trailing
            ' spaces here. Revision A has one 16-character location and an 8-character user
            ' string, starting at 57.
            MyBase.BaseTeds.Location = s.Substring(30 + 27, 16)
            MyBase.BaseTeds.Location = MyBase.BaseTeds.Location.TrimEnd(" "c)
            MyBase.BaseTeds.UserStr = s.Substring(30 + 27 + 16, 8)
            MyBase.BaseTeds.UserStr = MyBase.BaseTeds.UserStr.TrimEnd(" "c)
        ElseIf Me.Teds1404.TedsRevision = "B"c Then
            ' Revision B has the location and four aux locations, 8 characters each from 57, then
            ' the user string at 97.
            MyBase.BaseTeds.Location = s.Substring(30 + 27, 8)
            MyBase.BaseTeds.Location = MyBase.BaseTeds.Location.TrimEnd(" "c)
            Teds1404.LocationAux1 = s.Substring(30 + 27 + 8, 8)
            Teds1404.LocationAux1 = Teds1404.LocationAux1.TrimEnd(" "c)
            Teds1404.LocationAux2 = s.Substring(30 + 27 + 16, 8)
            Teds1404.LocationAux2 = Teds1404.LocationAux2.TrimEnd(" "c)
            Teds1404.LocationAux3 = s.Substring(30 + 27 + 24, 8)
            Teds1404.LocationAux3 = Teds1404.LocationAux3.TrimEnd(" "c)
            Teds1404.LocationAux4 = s.Substring(30 + 27 + 32, 8)
            Teds1404.LocationAux4 = Teds1404.LocationAux4.TrimEnd(" "c)
            MyBase.BaseTeds.UserStr = s.Substring(30 + 27 + 40, 8)
            MyBase.BaseTeds.UserStr = MyBase.BaseTeds.UserStr.TrimEnd(" "c)
        ElseIf Me.Teds1404.TedsRevision = "C"c Then
            ' Revision C starts its text fields at 61, four later than B because of the two scale
            ' bytes, plus one more for a five-character serial.
            idx = 30 + 31
            MyBase.BaseTeds.Location = s.Substring(idx + umskorr, 8)
            MyBase.BaseTeds.Location = MyBase.BaseTeds.Location.TrimEnd(" "c)
            Teds1404.LocationAux1 = s.Substring(idx + 8 + umskorr, 8)
            Teds1404.LocationAux1 = Teds1404.LocationAux1.TrimEnd(" "c)
            Teds1404.LocationAux2 = s.Substring(idx + 16 + umskorr, 8)
            Teds1404.LocationAux2 = Teds1404.LocationAux2.TrimEnd(" "c)
            Teds1404.LocationAux3 = s.Substring(idx + 24 + umskorr, 8)
            Teds1404.LocationAux3 = Teds1404.LocationAux3.TrimEnd(" "c)
            Teds1404.LocationAux4 = s.Substring(idx + 32 + umskorr, 8)
            Teds1404.LocationAux4 = Teds1404.LocationAux4.TrimEnd(" "c)
            MyBase.BaseTeds.UserStr = s.Substring(idx + 40 + umskorr, 8)
            MyBase.BaseTeds.UserStr = MyBase.BaseTeds.UserStr.TrimEnd(" "c)
        End If

        ' power consumption

        Dim totalAh As Single
        Dim leakAh As Single  ' leak consumption of the battery
        Dim waktAh As Single    ' task related consumption, Ah per day
        ' The low nibble of the battery byte picks a unit of 50, 150 or 300 (codes 0, 1 and 2;
        ' others fall back to 50) and the high nibble is the count. Example: &H21 has low nibble
        ' 1, giving 150, and 33 \ 16 = 2, so 300.
        Select Case MyBase.LoggerTeds.BatCap And &HF
            Case 0
                totalAh = (MyBase.LoggerTeds.BatCap \ 16) * 50
            Case 1
                totalAh = (MyBase.LoggerTeds.BatCap \ 16) * 150
            Case 2
                totalAh = (MyBase.LoggerTeds.BatCap \ 16) * 300
            Case Else
                totalAh = (MyBase.LoggerTeds.BatCap \ 16) * 50
        End Select

        ' Daily leak: 18 minus the high nibble of Consumption, times 86400, divided by one
        ' million; &H35 gives (18 - 3) × 86400 / 1000000 = 1.296.
        leakAh = (18 - MyBase.LoggerTeds.Consumption \ 16) * 86400 / 1000000
        ' Daily task charge: samples per day times the low nibble times 100 per million; at a 60 s
        ' interval and low nibble 5 that is 1440 × 5 × 100 / 1000000 = 0.72. The \ is integer
        ' division, so a zero interval throws DivideByZeroException.
        waktAh = (86400 \ MyBase.LogIntervalSeconds) * (MyBase.LoggerTeds.Consumption And &HF) * 100 / 1000000  ' wakeup+comm
        ' Charge already used is subtracted: uptime times the daily leak, then each logged event
        ' times the low nibble times 100 per million.
        totalAh = totalAh - MyBase.LoggerTeds.Uptime * leakAh
        totalAh = totalAh - MyBase.LoggerTeds.LogEvents * (MyBase.LoggerTeds.Consumption And &HF) * 100 / 1000000
        ' Remaining life is what is left divided by the daily total. Continuing the examples with
        ' capacity 300, uptime 100 and 1000 events: 300 - 129.6 - 0.5 = 169.9, and 169.9 / 2.016
        ' rounds to 84.
        MyBase.LoggerTeds.RemainingLife = CInt(totalAh / (leakAh + waktAh))
        ' Clamped so an exhausted battery reads 0 rather than a negative life.
        If MyBase.LoggerTeds.RemainingLife < 0 Then MyBase.LoggerTeds.RemainingLife = 0
    End Sub

    ''' <summary>
    ''' Converts the TEDS to a string.
    ''' </summary>
    ''' <returns>The TEDS as a string.</returns>
    ''' <remarks>
    ''' Used during the writing of TEDS.
    ''' </remarks>
    Private Function TedsToString() As String
        ' Produces the record body without the 14 leading device-only characters, in the field
        ' order and widths ParseTedsFromString expects after them: interval unit, interval value,
        ' channel mask, calibration offsets, aux pairs, revision C scales, checksum, serial,
        ' address, date and padded text. Bodies come out at 68, 92, 96 or 97 characters, the
        ' lengths ReadTedsFromString recognises.
        Dim tstr As String
        tstr = "!"

        ' Log Interval
        Select Case MyBase.LoggerTeds.LogIntervalUnit
            Case eLogIntervalUnits.seconds
                tstr = tstr & "02"
            Case eLogIntervalUnits.minutes
                tstr = tstr & "03"
            Case Else
                Throw New ArgumentException("Invalid LogIntervalUnit: " & MyBase.LoggerTeds.LogIntervalUnit.ToString())
        End Select
        ' Two upper-case hex digits; the parser reads the field back as a single byte.
        tstr = tstr & MyBase.LoggerTeds.LogIntervalValue.ToString("X02")

        ' Log Sensors
        Dim by = CByte(MyBase.LoggerTeds.LogSensors)
        ' CByte throws OverflowException if the mask exceeds 255.
        tstr = tstr & by.ToString("X02")

        ' Calibration Physical Channels
        If Teds1404.CalOffsetTempr >= 0 And Teds1404.CalOffsetTempr <= 127 Then
            ' Offsets in 0..127 go out as their own value and -128..-1 are shifted by 256, so -10
            ' becomes 246, written "F6", the inverse of the parse.
            tstr = tstr & Teds1404.CalOffsetTempr.ToString("X02")
        ElseIf Teds1404.CalOffsetTempr < 0 And Teds1404.CalOffsetTempr >= -128 Then
            by = CByte(Teds1404.CalOffsetTempr + 256)
            tstr = tstr & by.ToString("X02")
        Else
            ' out of range: nothing appended
        End If

        If Teds1404.CalOffsetHumi >= 0 And Teds1404.CalOffsetHumi <= 127 Then
            tstr = tstr & Teds1404.CalOffsetHumi.ToString("X02")
        ElseIf Teds1404.CalOffsetHumi < 0 And Teds1404.CalOffsetHumi >= -128 Then
            by = CByte(Teds1404.CalOffsetHumi + 256)
            tstr = tstr & by.ToString("X02")
        Else
            ' out of range: nothing appended
        End If

        ' ConvSignedIntByte clamps each aux value to -128..127 before encoding, so a value outside
        ' that range is stored as its nearer limit.
        tstr = tstr & (ConvSignedIntByte(Teds1404.AuxOfs(0))).ToString("X02")
        tstr = tstr & (ConvSignedIntByte(Teds1404.AuxScl(0))).ToString("X02")
        tstr = tstr & (ConvSignedIntByte(Teds1404.AuxOfs(1))).ToString("X02")
        tstr = tstr & (ConvSignedIntByte(Teds1404.AuxScl(1))).ToString("X02")
        tstr = tstr & (ConvSignedIntByte(Teds1404.AuxOfs(2))).ToString("X02")
        tstr = tstr & (ConvSignedIntByte(Teds1404.AuxScl(2))).ToString("X02")
        tstr = tstr & (ConvSignedIntByte(Teds1404.AuxOfs(3))).ToString("X02")
        tstr = tstr & (ConvSignedIntByte(Teds1404.AuxScl(3))).ToString("X02")

        ' Present only for revision C, matching the parser moving the checksum from 40 to 44.
        If Teds1404.TedsRevision = "C"c Then
            tstr = tstr & (ConvSignedIntByte(Teds1404.CalScaleTempr)).ToString("X02")
            tstr = tstr & (ConvSignedIntByte(Teds1404.CalScaleHumi)).ToString("X02")
        End If

        ' Device Serial
        tstr = tstr & MyBase.BaseTeds.ChkSum.ToString("X02")
        ' Only four or five characters are accepted; for revision C a five-character serial gives
        ' the 97-character body.
        If MyBase.BaseTeds.Serial.Length = 4 Then
            tstr = tstr & (MyBase.BaseTeds.Serial & "    ").Substring(0, 4)
        ElseIf MyBase.BaseTeds.Serial.Length = 5 Then
            tstr = tstr & (MyBase.BaseTeds.Serial & "     ").Substring(0, 5)
        Else
            Throw New ArgumentException("Serial number length must be 4 or 5, but is " & MyBase.BaseTeds.Serial & ".")
        End If
        ' Exactly one character is written: an empty address becomes a space.
        tstr = tstr & (MyBase.BaseTeds.MyAdr & " ").Substring(0, 1)

        ' Calibration Date (and implicit Version)
        tstr = tstr & MyBase.BaseTeds.CalDate.ToString("yyyy-MM-dd")

        ' user and location Strings.
        If Teds1404.TedsRevision = "A"c Then
            'device specific part
            tstr = tstr & (MyBase.BaseTeds.Location & "                ").Substring(0, 16)
            ' Each text field is padded with spaces and cut to its width, so longer text is
            ' truncated; ParseTedsFromString trims the padding back off. Revision A uses 16
            ' characters for the location and 8 for the user string, while B and C use 8 for each
            ' of six fields.
            tstr = tstr & (MyBase.BaseTeds.UserStr & "        ").Substring(0, 8)
        ElseIf Teds1404.TedsRevision = "B"c Then
            tstr = tstr & (MyBase.BaseTeds.Location & "        ").Substring(0, 8)
            tstr = tstr & (Teds1404.LocationAux1 & "        ").Substring(0, 8)
            tstr = tstr & (Teds1404.LocationAux2 & "        ").Substring(0, 8)
            tstr = tstr & (Teds1404.LocationAux3 & "        ").Substring(0, 8)
            tstr = tstr & (Teds1404.LocationAux4 & "        ").Substring(0, 8)
            tstr = tstr & (MyBase.BaseTeds.UserStr & "        ").Substring(0, 8)
        ElseIf Teds1404.TedsRevision = "C"c Then
            tstr = tstr & (MyBase.BaseTeds.Location & "        ").Substring(0, 8)
            tstr = tstr & (Teds1404.LocationAux1 & "        ").Substring(0, 8)
            tstr = tstr & (Teds1404.LocationAux2 & "        ").Substring(0, 8)
            tstr = tstr & (Teds1404.LocationAux3 & "        ").Substring(0, 8)
            tstr = tstr & (Teds1404.LocationAux4 & "        ").Substring(0, 8)
            tstr = tstr & (MyBase.BaseTeds.UserStr & "        ").Substring(0, 8)
        Else
            ' Any revision other than A, B or C, such as '-' after ClearTeds, cannot be encoded.
            Throw New IXRARIX1400Exception("[TEDS09] Unknown Firmware Revision.")
        End If

        Return tstr
    End Function


    ''' <summary>
    ''' Sums the record's fields modulo 256: single bytes by value, 16-bit values as high byte plus
    ''' low byte, text by character codes, with the same padded widths as TedsToString. Field order
    ''' does not matter in a sum. A record whose ChkSum was set by WriteTedsToSensor sums to 0, and
    ''' ReadTedsFromSensor treats any other result as corruption.
    ''' </summary>
    Public Function CalcTedsChecksum() As Byte
        Dim check As Long = 0
        Select Case MyBase.LoggerTeds.LogIntervalUnit
            Case eLogIntervalUnits.seconds
                ' The unit counts as its code 2 or 3, the value TedsToString encodes; an unknown
                ' unit counts as 0.
                check += SumInt16(2)
            Case eLogIntervalUnits.minutes
                check += SumInt16(3)
            Case Else
                check += SumInt16(0)
        End Select
        check += SumInt16(MyBase.LoggerTeds.LogIntervalValue)

        ' Calibration Physical Channels
        Dim tmp As Byte

        ' Negative offsets count as their two's-complement byte, -10 as 246, so the sum matches
        ' the encoded byte.
        If Teds1404.CalOffsetHumi < 0 Then
            tmp = CByte(256 + Teds1404.CalOffsetHumi)
        Else
            tmp = CByte(Teds1404.CalOffsetHumi)
        End If
        check += tmp

        If Teds1404.CalOffsetTempr < 0 Then
            tmp = CByte(256 + Teds1404.CalOffsetTempr)
        Else
            tmp = CByte(Teds1404.CalOffsetTempr)
        End If
        check += tmp

        tmp = CByte(MyBase.LoggerTeds.LogSensors)
        check += tmp

        ' Aux values pass through the same clamp as in TedsToString, so the sum covers what is
        ' actually encoded.
        check += SumInt16(ConvSignedIntByte(Teds1404.AuxOfs(0)))
        check += SumInt16(ConvSignedIntByte(Teds1404.AuxScl(0)))
        check += SumInt16(ConvSignedIntByte(Teds1404.AuxOfs(1)))
        check += SumInt16(ConvSignedIntByte(Teds1404.AuxScl(1)))
        check += SumInt16(ConvSignedIntByte(Teds1404.AuxOfs(2)))
        check += SumInt16(ConvSignedIntByte(Teds1404.AuxScl(2)))
        check += SumInt16(ConvSignedIntByte(Teds1404.AuxOfs(3)))
        check += SumInt16(ConvSignedIntByte(Teds1404.AuxScl(3)))

        If Teds1404.TedsRevision = "C"c Then
            check += SumInt16(ConvSignedIntByte(Teds1404.CalScaleTempr))
            check += SumInt16(ConvSignedIntByte(Teds1404.CalScaleHumi))
        End If

        ' Device Serial

        check += SumInt16(MyBase.BaseTeds.ChkSum)
        ' The stored checksum byte has just been added; the serial and the address now count by
        ' character code.
        check += SumStr(MyBase.BaseTeds.Serial)
        check += SumStr(MyBase.BaseTeds.MyAdr)

        ' Calibration Date (and implicit Version)

        check += SumStr(MyBase.BaseTeds.CalDate.ToString("yyyy-MM-dd"))

        ' user and location Strings.
        If Teds1404.TedsRevision = "A"c Then
            ' device specific part
            check += SumStr((MyBase.BaseTeds.Location & "                ").Substring(0, 16))
        ElseIf Teds1404.TedsRevision = "B"c Then
            check += SumStr((MyBase.BaseTeds.Location & "        ").Substring(0, 8))
            check += SumStr((Teds1404.LocationAux1 & "        ").Substring(0, 8))
            check += SumStr((Teds1404.LocationAux2 & "        ").Substring(0, 8))
            check += SumStr((Teds1404.LocationAux3 & "        ").Substring(0, 8))
            check += SumStr((Teds1404.LocationAux4 & "        ").Substring(0, 8))
        ElseIf Teds1404.TedsRevision = "C"c Then
            check += SumStr((MyBase.BaseTeds.Location & "        ").Substring(0, 8))
            check += SumStr((Teds1404.LocationAux1 & "        ").Substring(0, 8))
            check += SumStr((Teds1404.LocationAux2 & "        ").Substring(0, 8))
            check += SumStr((Teds1404.LocationAux3 & "        ").Substring(0, 8))
            check += SumStr((Teds1404.LocationAux4 & "        ").Substring(0, 8))
        Else
            Throw New IXRARIX1400Exception("[TEDS10] Unknown Firmware Revision.")
        End If
        ' The user string is summed after the revision branch, for all three revisions, at 8
        ' characters.
        check += SumStr((MyBase.BaseTeds.UserStr & "        ").Substring(0, 8))

        Return CByte(check Mod 256)
    End Function


    ''' <summary>
    ''' Adds character codes from Asc and reduces mod 256, so "AB" gives 65 + 66 = 131. Reducing
    ''' each part early does not change the result, since the caller reduces mod 256 again.
    ''' </summary>
    Private Shared Function SumStr(ByVal s As String) As Long
        Dim check As Long = 0
        Dim idx As Integer

        For idx = 0 To s.Length - 1
            check += Asc(s(idx))
        Next
        check = check Mod 256
        Return (check)
    End Function

    ''' <summary>
    ''' Folds a 16-bit value into high byte plus low byte mod 256, mapping negatives first to their
    ''' 16-bit two's complement. Example: &amp;H1234 gives 18 + 52 = 70; -1 becomes 65535, giving
    ''' 255 + 255 = 510, reduced to 254. A byte value 0 to 255 comes back unchanged.
    ''' </summary>
    Private Function SumInt16(ByVal i As Integer) As Integer
        Dim sum As Long

        If i < 0 Then i = 65536 + i
        sum = i \ 256 + (i Mod 256)

        Return (sum Mod 256)
    End Function

    ''' <summary>
    ''' Reads a byte as two's complement: 0..127 stay as they are and 128..255 become -128..-1, so
    ''' 200 gives -56.
    ''' </summary>
    Private Function ConvByteSignedInt(ByVal b As Byte) As Integer
        Dim i As Integer

        If b > 127 Then
            i = b - 256
        Else
            i = b
        End If

        Return (i)
    End Function

    ''' <summary>
    ''' Inverse of ConvByteSignedInt with clamping: above 127 gives 127, below -128 gives 128 (the
    ''' byte for -128), and other negatives add 256, so -3 gives 253 and 300 gives 127.
    ''' </summary>
    Private Function ConvSignedIntByte(ByVal i As Integer) As Byte
        Dim b As Byte

        If i > 127 Then
            b = 127
        ElseIf i < -128 Then
            b = 128
        ElseIf i < 0 Then
            b = 256 + i
        Else
            b = CByte(i)
        End If
        Return (b)
    End Function


    ''' <summary>
    ''' Sets firmware, chip model and Generation. Revisions A and B are not queried and get fixed
    ''' values with generation 0. Otherwise h00 is queried: a 15-character reply has a
    ''' five-character firmware, the chip digit at 11 and the generation digit at 12; a 14-character
    ''' reply has a four-character firmware and both digits one position earlier. Any other length
    ''' keeps the old firmware text and sets generation 1 for revision C, 0 otherwise.
    ''' </summary>
    Friend Sub ReadLoggerDetails(ByVal Busadr As Char)
        Dim ans As String = ""

        ' Reset first so a reply without a known chip digit leaves Unknown rather than the
        ' previous device's model.
        mChipModel = eTHchip.Unknown

        If (Me.Teds1404.TedsRevision = "A"c) Or (Me.Teds1404.TedsRevision = "B"c) Then
            mGeneration = 0
            mFirmware = "0LA02"
        Else
            Bif.Query(" #" & Busadr & "h00", ans, 2000, True)
            If ans.Length = 15 Then
                mFirmware = ans.Substring(0, 5)
                ' Chip Type and 1404 Generation
                If ans.Substring(11, 1) = "1"c Then
                    mChipModel = eTHchip.SHT15
                ElseIf ans.Substring(11, 1) = "3"c Then
                    mChipModel = eTHchip.SHT35
                ElseIf ans.Substring(11, 1) = "4"c Then
                    mChipModel = eTHchip.SHT45
                ElseIf ans.Substring(11, 1) = "2"c Then
                    mChipModel = eTHchip.LC
                End If
                ' Byte.Parse of one character, so a non-digit generation throws FormatException
                ' and mGeneration keeps its old value.
                mGeneration = Byte.Parse(ans.Substring(12, 1))
            ElseIf ans.Length = 14 Then
                mFirmware = ans.Substring(0, 4)
                ' Chip Type and 1404 Generation
                If ans.Substring(10, 1) = "1"c Then
                    mChipModel = eTHchip.SHT15
                ElseIf ans.Substring(10, 1) = "3"c Then
                    mChipModel = eTHchip.SHT35
                ElseIf ans.Substring(10, 1) = "4"c Then
                    mChipModel = eTHchip.SHT45
                ElseIf ans.Substring(10, 1) = "2"c Then
                    mChipModel = eTHchip.LC
                End If
                mGeneration = Byte.Parse(ans.Substring(11, 1))
            Else
                If Teds1404.TedsRevision = "C"c Then
                    mGeneration = 1
                Else
                    mGeneration = 0
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Two steps: g89 must be answered with a reply ending in "OK", then after a one-second pause G
    ''' returns the identifier, which must be 12 characters long. The sleep blocks the calling
    ''' thread. IdString receives the reply before the length check, so on RIDS02 the caller's
    ''' variable already holds the rejected reply.
    ''' </summary>
    Public Sub ReadShtId(ByRef IdString As String)
        Dim ans As String = ""

        Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "g89", ans, 2000, True)
        If ans.EndsWith("OK") Then
        Else
            Throw New IXRARIX1400Exception("[RIDS01] Read Chip ID failed: " & ans)
        End If
        Threading.Thread.Sleep(1000)
        Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "G", ans, 2000, True)
        IdString = ans
        If IdString.Length <> 12 Then
            Throw New IXRARIX1400Exception("[RIDS02] Read Chip ID failed: " & ans)
        End If
    End Sub


    ''' <summary>
    ''' Saves the e-record coefficients in mMimicTeds, then replaces Teds1404's calibration values
    ''' with those from the f reply, which the conversion methods use from then on.
    ''' </summary>
    Private Sub ReadTrueCalibrationValues()
        Dim reply As String = ""
        Dim i As Integer
        Dim Tempr_adjustment As Byte
        Dim Humi_adjustment As Byte

        ' Assigning the structure copies its fields but shares its arrays, so new arrays are made
        ' and filled element by element; without that, the f values written below would also
        ' change the mimic copy.
        mMimicTeds = Teds1404
        mMimicTeds.AuxOfs = New Integer(3) {}
        mMimicTeds.AuxScl = New Integer(3) {}

        For i = 0 To 3
            ' copy the arrays so the mimic TEDS keeps its own values
            mMimicTeds.AuxOfs(i) = Teds1404.AuxOfs(i)
            mMimicTeds.AuxScl(i) = Teds1404.AuxScl(i)
        Next

        ' read and convert values to working coefficients
        Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "f", reply, 2000, True)
        ' The reply must be 28 hex characters, 14 bytes: temperature offset and scale, humidity
        ' offset and scale, four aux offset/scale pairs, then two more bytes. A wrong length
        ' throws RDTS01 after the mimic copy is taken but before Teds1404 changes.
        If reply.Length = 2 * 14 Then
            ' SByte.Parse with AllowHexSpecifier reads two's complement, so "F6" gives -10. The
            ' order here, offset then scale per quantity, differs from the e record.
            Teds1404.CalOffsetTempr = SByte.Parse(reply.Substring(0, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.CalScaleTempr = SByte.Parse(reply.Substring(2, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.CalOffsetHumi = SByte.Parse(reply.Substring(4, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.CalScaleHumi = SByte.Parse(reply.Substring(6, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.AuxOfs(0) = SByte.Parse(reply.Substring(8, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.AuxScl(0) = SByte.Parse(reply.Substring(10, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.AuxOfs(1) = SByte.Parse(reply.Substring(12, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.AuxScl(1) = SByte.Parse(reply.Substring(14, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.AuxOfs(2) = SByte.Parse(reply.Substring(16, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.AuxScl(2) = SByte.Parse(reply.Substring(18, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.AuxOfs(3) = SByte.Parse(reply.Substring(20, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Teds1404.AuxScl(3) = SByte.Parse(reply.Substring(22, 2), System.Globalization.NumberStyles.AllowHexSpecifier)

            Tempr_adjustment = Byte.Parse(reply.Substring(24, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Humi_adjustment = Byte.Parse(reply.Substring(26, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        Else
            Throw New IXRARIX1400Exception("[RDTS01] Read f-TEDS failed: " & reply)
        End If
    End Sub

    ''' <summary>
    ''' Divides the raw count's distance from 3600 by 80 and adds Teds1404.CalOffsetTempr in tenths;
    ''' raw 5600 with offset 15 gives 2000 / 80 + 1.5 = 26.5.
    ''' </summary>
    Private Function TemprDecodeRevC(ByVal raw As Integer, ByVal CalTofs As Integer, ByVal CalTscl As Integer) As Single
        Dim CTemp As Single
        CTemp = (((raw - 3600) / 80) + (Teds1404.CalOffsetTempr / 10))
        Return CTemp
    End Function

    ''' <summary>
    ''' Half the raw count plus the offset argument in quarters; raw 90 with offset -6 gives 45 -
    ''' 1.5 = 43.5.
    ''' </summary>
    Private Function HumiDecodeRevC(ByVal rawhumi As Integer, ByVal CalHofs As Integer, ByVal CalHscl As Integer) As Single
        Dim Hum As Single

        Hum = rawhumi / 2
        Hum = Hum + (CalHofs / 4)
        Return Hum
    End Function


    ''' <summary>
    ''' Chooses the formula by Generation, then by revision: generations 0 and 1 use the revision
    ''' A/B linearisation or the revision C decoder with the record offset, while generation 2 uses
    ''' the fixed scale with no calibration. Any other case, including &amp;HFF before a device
    ''' read, returns 0.
    ''' </summary>
    Private Function CalcPhysicalShtTmpr(ByVal RawTmpr As Integer) As Single
        Dim ret As Single
        If (mGeneration = 0 Or mGeneration = 1) Then
            If (Teds1404.TedsRevision = "A"c Or Teds1404.TedsRevision = "B"c) Then
                ret = SHT15TempLin(RawTmpr, Teds1404.CalOffsetTempr)
            ElseIf Teds1404.TedsRevision = "C"c Then
                ret = TemprDecodeRevC(RawTmpr, Teds1404.CalOffsetTempr, Teds1404.CalScaleTempr)
            End If
        ElseIf (mGeneration = 2) Then
            ret = (RawTmpr - 3600) / 80
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Same selection as the temperature conversion; generation 2 gives half a unit per count, so
    ''' raw 91 gives 45.5.
    ''' </summary>
    Private Function CalcPhysicalShtHumi(ByVal RawHumi As Integer) As Single
        Dim ret As Single

        If (mGeneration = 0 Or mGeneration = 1) Then
            If (Teds1404.TedsRevision = "A"c Or Teds1404.TedsRevision = "B"c) Then
                ret = SHT15HumiLin(RawHumi, 25, Teds1404.CalOffsetHumi)
            ElseIf Teds1404.TedsRevision = "C"c Then
                ret = HumiDecodeRevC(RawHumi, Teds1404.CalOffsetHumi, Teds1404.CalScaleHumi)
            End If
        ElseIf (mGeneration = 2) Then
            ret = RawHumi / 2
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Sensor is the aux index 0 to 3. Generations 0 and 1 use the current aux coefficients;
    ''' generation 2 uses the ones saved in MimicTeds for formats 0 and 1, since Teds1404's were
    ''' replaced by the f reply, and the fixed scale for format 2. Other cases return 0.
    ''' </summary>
    Private Function CalcPhysicalAux(ByVal Sensor As Byte, ByVal RawValue As Integer) As Single
        Dim ret As Single

        If (mGeneration = 0 Or mGeneration = 1) Then
            ret = Pt1000Celsius(RawValue, Teds1404.AuxOfs(Sensor), Teds1404.AuxScl(Sensor))
        ElseIf (mGeneration = 2) Then
            If (mReadoutFormat = 0 Or mReadoutFormat = 1) Then
                ret = Pt1000Celsius(RawValue, MimicTeds.AuxOfs(Sensor), MimicTeds.AuxScl(Sensor))
            ElseIf (mReadoutFormat = 2) Then
                ret = (RawValue - 3600) / 80
            End If

        End If
        Return ret
    End Function

    ''' <summary>
    ''' One M query for the given mask, then all six slots are converted whatever the mask:
    ''' unrequested temperature and humidity slots hold 0 and unrequested aux slots 65535 before
    ''' conversion. The result always has six entries in the order temperature, humidity, aux 1 to
    ''' 4.
    ''' </summary>
    Public Overrides Function ReadMeasurement(ByVal SensorMask As Integer) As Single()
        Dim arr() As Integer
        Dim val(5) As Single
        arr = ReadRawValues(SensorMask)

        val(0) = CalcPhysicalShtTmpr(arr(0))
        val(1) = CalcPhysicalShtHumi(arr(1))
        val(2) = CalcPhysicalAux(0, arr(2))
        val(3) = CalcPhysicalAux(1, arr(3))
        val(4) = CalcPhysicalAux(2, arr(4))
        val(5) = CalcPhysicalAux(3, arr(5))

        Return val
    End Function

    ''' <summary>
    ''' Returns raw counts in slot 0 for temperature, 1 for humidity and 2 to 5 for aux 1 to 4. The
    ''' reply lists only the requested channels, in that order, each followed by one separator
    ''' character: four hex digits for temperature and aux, two for humidity. With temperature and
    ''' aux 1 requested, "0E10 1234" gives 3600 in slot 0 and 4660 in slot 2. A reply too short for
    ''' the next expected field throws RRV02.
    ''' </summary>
    Public Function ReadRawValues(ByVal SensorMask As Byte) As Integer()
        Dim reply As String = ""
        Dim retval(5) As Integer
        Dim idx As Integer = 0

        ' 65535 marks aux channels that were not requested.
        retval(2) = 65535
        retval(3) = 65535
        retval(4) = 65535
        retval(5) = 65535
        Bif.Query("  #" & MyBase.BaseTeds.MyAdr & "M" & SensorMask.ToString("X02"), reply, 2500)

        If (SensorMask And eLogSensor.Tempr) <> 0 Then
            ' Read Temperature
            If (reply.Length < (idx + 4)) Then
                Throw New IXRARIX1400Exception("[RRV02] Answer format error: " & reply)
            End If
            retval(0) = Integer.Parse(reply.Substring(idx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            idx = idx + 5
        End If

        ' Read Humidity
        If (SensorMask And eLogSensor.Humi) <> 0 Then
            If (reply.Length < (idx + 2)) Then
                Throw New IXRARIX1400Exception("[RRV02] Answer format error: " & reply)
            End If
            retval(1) = Integer.Parse(reply.Substring(idx, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            idx = idx + 3
        End If

        ' Read Aux Sensors
        If (SensorMask And eLogSensor.Aux1) <> 0 Then
            If (reply.Length < (idx + 4)) Then
                Throw New IXRARIX1400Exception("[RRV02] Answer format error: " & reply)
            End If
            retval(2) = Integer.Parse(reply.Substring(idx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            idx = idx + 5
        End If
        If (SensorMask And eLogSensor.Aux2) <> 0 Then
            If (reply.Length < (idx + 4)) Then
                Throw New IXRARIX1400Exception("[RRV02] Answer format error: " & reply)
            End If
            retval(3) = Integer.Parse(reply.Substring(idx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            idx = idx + 5
        End If
        If (SensorMask And eLogSensor.Aux3) <> 0 Then
            If (reply.Length < (idx + 4)) Then
                Throw New IXRARIX1400Exception("[RRV02] Answer format error: " & reply)
            End If
            retval(4) = Integer.Parse(reply.Substring(idx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            idx = idx + 5
        End If
        If (SensorMask And eLogSensor.Aux4) <> 0 Then
            If (reply.Length < (idx + 4)) Then
                Throw New IXRARIX1400Exception("[RRV02] Answer format error: " & reply)
            End If
            retval(5) = Integer.Parse(reply.Substring(idx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
            idx = idx + 5
        End If

        Return retval
    End Function

#Region "Read Logger Buffer (not compressed)"

    ' ########################################################################################################################
    ' Read Logger Buffer (not compressed)
    ' ########################################################################################################################

    ' ########################################################################################################################

    Public Sub xxxStartQuickRead1()

        ' Prepares a quick readout of channel bit 1 only: it records Tempr as requested, reads the
        ' time since the last sample with d, and sets mask 01 and format 1 with L0101. The replies
        ' are not inspected and mReadoutFormat is not updated.
        Dim reply As String = ""

        ' Readout single precision data, only first sensor

        MyBase.ReadoutInfo.SensorsRequested = eLogSensor.Tempr

        ' read time since last readout
        Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "d", reply, 2000)

        ' Single precision readout, mask = 1, format = 1
        Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "L0101", reply, 2000)

    End Sub

    ''' <summary>
    ''' Requests one block from the given record index, sent as four hex digits, and decodes it in
    ''' the compressed format into the series arrays, so ReadoutInfo and the Value arrays must
    ''' already be set up as BeginReadoutData does. Returns the number of values written, or 0 on a
    ''' short reply or checksum error.
    ''' </summary>
    Public Function xxxQuickRead1(ByVal startidx As Integer) As Integer

        Dim reply As String = ""

        Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "l" & startidx.ToString("X04"), reply, 4000, True)

        Return DecodeRecordFormat1(reply)
    End Function

    ''' <summary>
    ''' Decodes a standard-format block into the ReadoutInfo arrays, not the series, and returns how
    ''' many records passed their checksum. Each record holds the requested channels in fixed order,
    ''' four hex digits per 16-bit value and two for humidity, then a checksum byte chosen so all
    ''' bytes sum to 0 mod 256. With temperature and humidity, "0E1032B0" has 14 + 16 + 50 + 176 =
    ''' 256.
    ''' </summary>
    Private Function DecodeRecordFormat0(ByVal recstr As String) As Integer

        Dim r As Integer
        Dim h As Integer
        Dim rh As Integer
        Dim rt As Integer
        Dim reclen As Integer
        Dim recidx As Integer
        Dim cidx As Integer

        recidx = 0      ' read position in string
        ' Starts at 2 for the checksum byte, then adds each requested channel's width in
        ' characters.
        reclen = 2      ' calulate record length
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Tempr) Then
            reclen += 4
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Humi) Then
            reclen += 2
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux1) Then
            reclen += 4
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux2) Then
            reclen += 4
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux3) Then
            reclen += 4
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux4) Then
            reclen += 4
        End If

        MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.UnspecifiedError

        rh = 0
        ' Extract the tupels and calc the prys. values
        ReDim MyBase.ReadoutInfo.Tempr((recstr.Length \ reclen) - 1)
        ' Arrays are sized for every whole record in the reply and trimmed to the accepted records
        ' after the loop; a reply shorter than one record gives empty arrays.
        ReDim MyBase.ReadoutInfo.Humi((recstr.Length \ reclen) - 1)
        ReDim MyBase.ReadoutInfo.Aux1((recstr.Length \ reclen) - 1)
        ReDim MyBase.ReadoutInfo.Aux2((recstr.Length \ reclen) - 1)
        ReDim MyBase.ReadoutInfo.Aux3((recstr.Length \ reclen) - 1)
        ReDim MyBase.ReadoutInfo.Aux4((recstr.Length \ reclen) - 1)

        Do
            ' Fewer characters left than a full record ends decoding with RecStringLengthError,
            ' keeping the records already accepted.
            If (recstr.Length - recidx) < reclen Then
                MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.RecStringLengthError
                Exit Do
            End If

            ' decode one tupel

            cidx = 0 ' clear tupel checksum

            ' Temperature
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Tempr) Then
                Try
                    r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                Catch ex As Exception
                    MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ParseError
                    Exit Do
                End Try
                ' IsRawData stores the count itself; otherwise the count goes through the
                ' generation-dependent conversion, and an exception there ends decoding.
                If MyBase.ReadoutInfo.IsRawData Then
                    MyBase.ReadoutInfo.Tempr(rh) = r
                Else
                    Try
                        MyBase.ReadoutInfo.Tempr(rh) = CalcPhysicalShtTmpr(r)
                    Catch ex As Exception
                        LogFeeder.Invoke(2, "", "*** Decode exception at index " & rh.ToString())
                        LogFeeder.Invoke(2, "", "*** Recstr: " & recstr)
                        MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.UnspecifiedError
                        Exit Do
                    End Try
                End If
                ' Both bytes of the 16-bit value enter the record sum.
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' Humidity
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Humi) Then

                Try
                    h = Byte.Parse(recstr.Substring(recidx, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
                Catch ex As Exception
                    MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ParseError
                    Exit Do
                End Try
                If MyBase.ReadoutInfo.IsRawData Then
                    MyBase.ReadoutInfo.Humi(rh) = h
                Else

                    Try
                        MyBase.ReadoutInfo.Humi(rh) = CalcPhysicalShtHumi(h)
                    Catch ex As Exception
                        MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.UnspecifiedError
                        Exit Do
                    End Try
                End If
                cidx += h
                recidx = recidx + 2
            End If

            ' Aux1
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux1) Then
                Try
                    r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                Catch ex As Exception
                    MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ParseError
                    Exit Do
                End Try
                If MyBase.ReadoutInfo.IsRawData Then
                    MyBase.ReadoutInfo.Aux1(rh) = r
                Else
                    Try
                        MyBase.ReadoutInfo.Aux1(rh) = CalcPhysicalAux(0, r)
                    Catch ex As Exception
                        MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.UnspecifiedError
                        Exit Do
                    End Try
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' Aux2
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux2) Then
                Try
                    r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                Catch ex As Exception
                    MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ParseError
                    Exit Do
                End Try
                If MyBase.ReadoutInfo.IsRawData Then
                    MyBase.ReadoutInfo.Aux2(rh) = r
                Else
                    Try
                        MyBase.ReadoutInfo.Aux2(rh) = CalcPhysicalAux(1, r)
                    Catch ex As Exception
                        MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.UnspecifiedError
                        Exit Do
                    End Try
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' Aux3
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux3) Then
                Try
                    r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                Catch ex As Exception
                    MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ParseError
                    Exit Do
                End Try
                If MyBase.ReadoutInfo.IsRawData Then
                    MyBase.ReadoutInfo.Aux3(rh) = r
                Else
                    Try
                        MyBase.ReadoutInfo.Aux3(rh) = CalcPhysicalAux(2, r)
                    Catch ex As Exception
                        MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.UnspecifiedError
                        Exit Do
                    End Try
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' Aux4
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux4) Then
                Try
                    r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                Catch ex As Exception
                    MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ParseError
                    Exit Do
                End Try
                If MyBase.ReadoutInfo.IsRawData Then
                    MyBase.ReadoutInfo.Aux4(rh) = r
                Else
                    Try
                        MyBase.ReadoutInfo.Aux4(rh) = CalcPhysicalAux(3, r)
                    Catch ex As Exception
                        MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.UnspecifiedError
                        Exit Do
                    End Try
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' The record's own checksum byte closes the sum; it is parsed outside a Try, so a
            ' malformed byte throws out of this method.
            cidx += Byte.Parse(recstr.Substring(recidx, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            recidx = recidx + 2

            cidx = cidx Mod 256

            ' Only a record whose sum is 0 mod 256 is kept; the first bad one stops decoding, so
            ' later records in the reply are dropped and the callback retries the block.
            If cidx = 0 Then
                ' Buffer Check ok.

                ' Transfer Tupel
                rh = rh + 1

            Else
                ' Buffer Check Failed.
                LogFeeder.Invoke(2, "", "*** Checksum-Error")
                MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ChecksumError
                Exit Do
            End If
            ' Exit Do if all requested Data is read.
            If MyBase.ReadoutInfo.IsFirstReadout Then
                rt = 0
            Else
                rt = 3 ' expecting an extra reading
            End If
            ' Later blocks start three records before the oldest stored point, so those three
            ' overlapping records are not counted toward the total. Example: 100 requested and 60
            ' stored; in the next block decoding stops after 43 records, since 60 + 43 - 3 = 100.
            ' If the reply runs out first, all its records were accepted and the status is
            ' DecodeOk too.
            If (MyBase.ReadoutInfo.DataPointsAvailable + rh - rt) = MyBase.ReadoutInfo.DataPointsRequested Then
                MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.DecodeOk
                Exit Do
            ElseIf rh = recstr.Length \ reclen Then
                ' this happens repreatedly after the last record is requested
                ' ExitDo if all Data from the Logger is read.
                MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.DecodeOk
                Exit Do
            End If

        Loop While True

        ' Trims to the accepted records; with none, each array becomes empty.
        ReDim Preserve MyBase.ReadoutInfo.Tempr(rh - 1)
        ReDim Preserve MyBase.ReadoutInfo.Humi(rh - 1)
        ReDim Preserve MyBase.ReadoutInfo.Aux1(rh - 1)
        ReDim Preserve MyBase.ReadoutInfo.Aux2(rh - 1)
        ReDim Preserve MyBase.ReadoutInfo.Aux3(rh - 1)
        ReDim Preserve MyBase.ReadoutInfo.Aux4(rh - 1)

        Return rh
    End Function

    ''' <summary>
    ''' Variant of the standard decoder that writes straight into the series Value arrays, newest
    ''' record at the highest slot and each following record one slot lower, then sets ValidStartIdx
    ''' on the series the logger records. It reports no parse or length status, and a checksum
    ''' mismatch just ends the loop.
    ''' </summary>
    Private Function DecodeRecordFormat0_Old(ByVal recstr As String) As Integer

        Dim r As Integer
        Dim h As Integer
        Dim rh As Integer
        Dim reclen As Integer
        Dim recidx As Integer
        Dim cidx As Integer
        Dim highestabsidx As Integer

        recidx = 0      ' read position in string
        reclen = 2      ' calulate record length
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Tempr) Then
            reclen += 4 ' 2 bytes
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Humi) Then
            reclen += 2
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux1) Then
            reclen += 4
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux2) Then
            reclen += 4
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux3) Then
            reclen += 4
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux4) Then
            reclen += 4
        End If

        rh = 0
        ' Extract the tupels and calc the prys. values

        highestabsidx = 0

        ' The highest ValidEndIdx across the series is the newest slot; subtracting the points
        ' already stored gives the slot for this block's first record. With ValidEndIdx 99 and 40
        ' stored, the first record goes to 59 and the next to 58.
        If Tempr.ValidEndIdx > highestabsidx Then highestabsidx = Tempr.ValidEndIdx
        If Humi.ValidEndIdx > highestabsidx Then highestabsidx = Humi.ValidEndIdx
        If AuxTempr1.ValidEndIdx > highestabsidx Then highestabsidx = AuxTempr1.ValidEndIdx
        If AuxTempr2.ValidEndIdx > highestabsidx Then highestabsidx = AuxTempr2.ValidEndIdx
        If AuxTempr3.ValidEndIdx > highestabsidx Then highestabsidx = AuxTempr3.ValidEndIdx
        If AuxTempr4.ValidEndIdx > highestabsidx Then highestabsidx = AuxTempr4.ValidEndIdx

        highestabsidx = highestabsidx - ReadoutInfo.DataPointsAvailable

        Do
            If (recstr.Length - recidx) < reclen Then Exit Do

            ' decode one tupel

            cidx = 0 ' clear tupel checksum

            ' Temperature
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Tempr) Then
                r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                If MyBase.ReadoutInfo.IsRawData Then
                    Tempr.Value(highestabsidx - rh) = r
                Else
                    If Teds1404.TedsRevision = "C"c Then
                        Tempr.Value(highestabsidx - rh) = TemprDecodeRevC(r, Teds1404.CalOffsetTempr, Teds1404.CalScaleTempr)
                    Else
                        Tempr.Value(highestabsidx - rh) = SHT15TempLin(r, Teds1404.CalOffsetTempr)
                    End If
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' Humidity
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Humi) Then
                h = Byte.Parse(recstr.Substring(recidx, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
                If MyBase.ReadoutInfo.IsRawData Then
                    Humi.Value(highestabsidx - rh) = h
                Else
                    If Teds1404.TedsRevision = "C"c Then
                        Humi.Value(highestabsidx - rh) = HumiDecodeRevC(h,
                                          Teds1404.CalOffsetHumi, Teds1404.CalScaleHumi)
                    Else
                        ' Humidity compensation reads the temperature just stored in the same
                        ' slot, so it depends on temperature being requested and coming before
                        ' humidity in the record.
                        Humi.Value(highestabsidx - rh) = SHT15HumiLin(h, Tempr.Value(highestabsidx - rh), Teds1404.CalOffsetHumi)
                    End If
                End If
                cidx += h
                recidx = recidx + 2
            End If

            ' Aux1
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux1) Then
                r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                If MyBase.ReadoutInfo.IsRawData Then
                    AuxTempr1.Value(highestabsidx - rh) = r
                Else
                    AuxTempr1.Value(highestabsidx - rh) = Pt1000Celsius(r, Teds1404.AuxOfs(0), Teds1404.AuxScl(0))
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' Aux2
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux2) Then
                r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                If MyBase.ReadoutInfo.IsRawData Then
                    AuxTempr2.Value(highestabsidx - rh) = r
                Else
                    AuxTempr2.Value(highestabsidx - rh) = Pt1000Celsius(r, Teds1404.AuxOfs(1), Teds1404.AuxScl(1))
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' Aux3
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux3) Then
                r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                If MyBase.ReadoutInfo.IsRawData Then
                    AuxTempr3.Value(highestabsidx - rh) = r
                Else
                    AuxTempr3.Value(highestabsidx - rh) = Pt1000Celsius(r, Teds1404.AuxOfs(2), Teds1404.AuxScl(2))
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' Aux4
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux4) Then
                r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                If MyBase.ReadoutInfo.IsRawData Then
                    AuxTempr4.Value(highestabsidx - rh) = r
                Else
                    AuxTempr4.Value(highestabsidx - rh) = Pt1000Celsius(r, Teds1404.AuxOfs(3), Teds1404.AuxScl(3))
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            cidx = cidx + Byte.Parse(recstr.Substring(recidx, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            recidx = recidx + 2

            cidx = cidx Mod 256

            If cidx = 0 Then
                ' Buffer Check ok.

                ' Transfer Tupel
                rh = rh + 1
            Else
                ' Buffer Check Failed.
                Exit Do
            End If
            ' Exit Do if all requested Data is read.
            If (MyBase.ReadoutInfo.DataPointsAvailable + rh = MyBase.ReadoutInfo.DataPointsRequested) Then
                Exit Do
            End If

        Loop While True

        ' The start of valid data is the requested count minus all points now stored: 100
        ' requested, 40 stored before and 20 in this block gives 40.
        If MyBase.LoggerTeds.LogSensors And eLogSensor.Tempr Then
            Tempr.ValidStartIdx = MyBase.ReadoutInfo.DataPointsRequested - MyBase.ReadoutInfo.DataPointsAvailable - rh
        End If

        If MyBase.LoggerTeds.LogSensors And eLogSensor.Humi Then
            Humi.ValidStartIdx = MyBase.ReadoutInfo.DataPointsRequested - MyBase.ReadoutInfo.DataPointsAvailable - rh
        End If

        If MyBase.LoggerTeds.LogSensors And eLogSensor.Aux1 Then
            AuxTempr1.ValidStartIdx = MyBase.ReadoutInfo.DataPointsRequested - MyBase.ReadoutInfo.DataPointsAvailable - rh
        End If

        If MyBase.LoggerTeds.LogSensors And eLogSensor.Aux2 Then
            AuxTempr2.ValidStartIdx = MyBase.ReadoutInfo.DataPointsRequested - MyBase.ReadoutInfo.DataPointsAvailable - rh
        End If

        If MyBase.LoggerTeds.LogSensors And eLogSensor.Aux3 Then
            AuxTempr3.ValidStartIdx = MyBase.ReadoutInfo.DataPointsRequested - MyBase.ReadoutInfo.DataPointsAvailable - rh
        End If

        If MyBase.LoggerTeds.LogSensors And eLogSensor.Aux4 Then
            AuxTempr4.ValidStartIdx = MyBase.ReadoutInfo.DataPointsRequested - MyBase.ReadoutInfo.DataPointsAvailable - rh
        End If
        Return rh
    End Function

    ''' <summary>
    ''' Compressed block for one channel: four hex digits give a base count, each following
    ''' character adds its distance from '0' to that base to form one value, and two hex digits at
    ''' the end close a checksum over the base's two bytes, every offset and themselves. Example:
    ''' "0E10" + "0123" + "DC" gives 3600, 3601, 3602 and 3603, and 14 + 16 + 0 + 1 + 2 + 3 + 220 =
    ''' 256. Values are written downward from the slot below those already stored.
    ''' </summary>
    Private Function DecodeRecordFormat1(ByVal recstr As String) As Integer

        ' Handle Readout with compressed data

        Dim r As Integer
        Dim rv As Integer
        Dim rw As Integer
        Dim rh As Integer
        Dim sum As Integer
        Dim toidx As Integer
        Dim highestabsidx As Integer

        ' Fewer than six characters cannot hold a base and a checksum; 0 is returned and
        ' DecodeStatus keeps its previous value.
        If recstr.Length < 6 Then Return 0

        ' EndIndexGlobal is the newest slot, so after n stored points the next value goes to slot
        ' EndIndexGlobal - n.
        highestabsidx = ReadoutInfo.EndIndexGlobal - ReadoutInfo.DataPointsAvailable

        rh = 0

        ' Extract the tupels and calc the prys. values
        r = Integer.Parse(recstr.Substring(0, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
        sum += r \ 256
        sum += r And 255

        ' upper Limit index
        toidx = System.Math.Min(ReadoutInfo.DataPointsRequested - ReadoutInfo.DataPointsAvailable, recstr.Length - 6)

        ' toidx limits the values written to those still missing, so a block longer than needed
        ' does not run past the oldest slot.
        For rw = 0 To toidx - 1
            ' Any character adds AscW minus 48: '0' to '9' give 0 to 9, and characters after '9'
            ' give larger offsets.
            rv = AscW(recstr(rw + 4)) - Asc("0")
            sum += rv
            ' Only the first channel bit set in SensorsInProgress, in the order temperature,
            ' humidity, aux 1 to 4, receives the values; the compressed readout sets a single bit
            ' at a time.
            If (ReadoutInfo.SensorsInProgress And eLogSensor.Tempr) Then
                If MyBase.ReadoutInfo.IsRawData Then
                    Tempr.Value(highestabsidx - rh) = r + rv
                Else
                    Tempr.Value(highestabsidx - rh) = CalcPhysicalShtTmpr(r + rv)
                End If
                ' ValidStartIdx 0 marks the whole series as valid.
                Tempr.ValidStartIdx = 0
            ElseIf (ReadoutInfo.SensorsInProgress And eLogSensor.Humi) Then
                If MyBase.ReadoutInfo.IsRawData Then
                    Humi.Value(highestabsidx - rh) = r + rv
                Else
                    Humi.Value(highestabsidx - rh) = CalcPhysicalShtHumi(r + rv)
                End If
                Humi.ValidStartIdx = 0
            ElseIf (ReadoutInfo.SensorsInProgress And eLogSensor.Aux1) Then
                If MyBase.ReadoutInfo.IsRawData Then
                    AuxTempr1.Value(highestabsidx - rh) = r + rv
                Else
                    AuxTempr1.Value(highestabsidx - rh) = CalcPhysicalAux(0, r + rv)
                End If
                AuxTempr1.ValidStartIdx = 0
            ElseIf (ReadoutInfo.SensorsInProgress And eLogSensor.Aux2) Then
                If MyBase.ReadoutInfo.IsRawData Then
                    AuxTempr2.Value(highestabsidx - rh) = r + rv
                Else
                    AuxTempr2.Value(highestabsidx - rh) = CalcPhysicalAux(1, r + rv)
                End If
                AuxTempr2.ValidStartIdx = 0
            ElseIf (ReadoutInfo.SensorsInProgress And eLogSensor.Aux3) Then
                If MyBase.ReadoutInfo.IsRawData Then
                    AuxTempr3.Value(highestabsidx - rh) = r + rv
                Else
                    AuxTempr3.Value(highestabsidx - rh) = CalcPhysicalAux(2, r + rv)
                End If
                AuxTempr3.ValidStartIdx = 0
            ElseIf (ReadoutInfo.SensorsInProgress And eLogSensor.Aux4) Then
                If MyBase.ReadoutInfo.IsRawData Then
                    AuxTempr4.Value(highestabsidx - rh) = r + rv
                Else
                    AuxTempr4.Value(highestabsidx - rh) = CalcPhysicalAux(3, r + rv)
                End If
                AuxTempr4.ValidStartIdx = 0
            End If
            rh = rh + 1

        Next
        ' Offsets beyond toidx are not stored but still enter the sum, since the checksum covers
        ' the whole block.
        For rw = toidx To recstr.Length - 3 - 4 ' count all further digits
            rv = AscW(recstr(rw + 4)) - Asc("0")
            sum += rv
        Next
        sum += Integer.Parse(recstr.Substring(recstr.Length - 2, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
        ' On a mismatch the values already written stay in the series but 0 is returned, so the
        ' caller does not count them and requests the block again.
        If sum Mod 256 = 0 Then
            MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.DecodeOk
            Return rh
        Else
            LogFeeder.Invoke(2, "", "*** Checksum-Error")
            MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ChecksumError
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Scaled-format block: a four-hex-digit record index that must equal StartIndex, then records
    ''' laid out as in the standard format. Values use fixed scales with no calibration, temperature
    ''' and aux as (count - 3600) / 80 and humidity as count / 2, so 5600 gives 25.0 and 91 gives
    ''' 45.5. The overlap and stop rules of the standard decoder apply here too.
    ''' </summary>
    Private Function DecodeRecordFormat2(ByVal recstr As String) As Integer

        ' Handle Readout with compressed data and alternate scale

        Dim recidx As Integer
        Dim r As Integer
        Dim h As Integer
        Dim rh As Integer
        Dim rt As Integer
        Dim reclen As Integer
        Dim cidx As Integer
        Dim HoCS As Integer

        reclen = 2      ' calulate record length
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Tempr) Then
            reclen += 4
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Humi) Then
            reclen += 2
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux1) Then
            reclen += 4
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux2) Then
            reclen += 4
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux3) Then
            reclen += 4
        End If
        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux4) Then
            reclen += 4
        End If

        MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.UnspecifiedError

        recidx = 0

        ' A header that is not hex throws here; one that parses but differs from StartIndex
        ' returns 0 with RecordIndexError and leaves the arrays as they were.
        HoCS = Integer.Parse(recstr.Substring(0, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
        If HoCS = MyBase.ReadoutInfo.StartIndex Then
            rh = recstr.Length \ reclen
        Else
            rh = 0
            MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.RecordIndexError
            LogFeeder.Invoke(2, "", "*** RecordIndex FAILED: " & HoCS.ToString())
            Exit Function
        End If
        ' Sizing uses the full length, header characters included, and the arrays are trimmed
        ' after decoding.
        ReDim MyBase.ReadoutInfo.Tempr(rh - 1)
        ReDim MyBase.ReadoutInfo.Humi(rh - 1)
        ReDim MyBase.ReadoutInfo.Aux1(rh - 1)
        ReDim MyBase.ReadoutInfo.Aux2(rh - 1)
        ReDim MyBase.ReadoutInfo.Aux3(rh - 1)
        ReDim MyBase.ReadoutInfo.Aux4(rh - 1)
        rh = 0

        ' Records start after the four header characters.
        recidx = recidx + 4

        Do
            If (recstr.Length - recidx) < reclen Then
                MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.RecStringLengthError
                Exit Do
            End If

            ' decode one tupel

            ' read tupel and check values
            cidx = 0


            ' Temperature
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Tempr) Then
                Try
                    r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                Catch ex As Exception
                    MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ParseError
                    Exit Do
                End Try
                If MyBase.ReadoutInfo.IsRawData Then
                    MyBase.ReadoutInfo.Tempr(rh) = r
                Else
                    MyBase.ReadoutInfo.Tempr(rh) = (r - 3600) / 80
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' Humidity
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Humi) Then
                Try
                    h = Byte.Parse(recstr.Substring(recidx, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
                Catch ex As Exception
                    MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ParseError
                    Exit Do
                End Try
                If MyBase.ReadoutInfo.IsRawData Then
                    MyBase.ReadoutInfo.Humi(rh) = h
                Else
                    MyBase.ReadoutInfo.Humi(rh) = h / 2
                End If
                cidx += h
                recidx = recidx + 2
            End If

            ' Aux1
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux1) Then
                Try
                    r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                Catch ex As Exception
                    MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ParseError
                    Exit Do
                End Try
                If MyBase.ReadoutInfo.IsRawData Then
                    MyBase.ReadoutInfo.Aux1(rh) = r
                Else
                    MyBase.ReadoutInfo.Aux1(rh) = (r - 3600) / 80
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' Aux2
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux2) Then
                Try
                    r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                Catch ex As Exception
                    MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ParseError
                    Exit Do
                End Try
                If MyBase.ReadoutInfo.IsRawData Then
                    MyBase.ReadoutInfo.Aux2(rh) = r
                Else
                    MyBase.ReadoutInfo.Aux2(rh) = (r - 3600) / 80
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' Aux3
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux3) Then
                Try
                    r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                Catch ex As Exception
                    MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ParseError
                    Exit Do
                End Try
                If MyBase.ReadoutInfo.IsRawData Then
                    MyBase.ReadoutInfo.Aux3(rh) = r
                Else
                    MyBase.ReadoutInfo.Aux3(rh) = (r - 3600) / 80
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            ' Aux4
            If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux4) Then
                Try
                    r = Integer.Parse(recstr.Substring(recidx, 4), System.Globalization.NumberStyles.AllowHexSpecifier)
                Catch ex As Exception
                    MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ParseError
                    Exit Do
                End Try
                If MyBase.ReadoutInfo.IsRawData Then
                    MyBase.ReadoutInfo.Aux4(rh) = r
                Else
                    MyBase.ReadoutInfo.Aux4(rh) = (r - 3600) / 80
                End If
                cidx += (r \ 256) + (r And &HFF)
                recidx = recidx + 4
            End If

            cidx += Byte.Parse(recstr.Substring(recidx, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            recidx = recidx + 2

            cidx = cidx Mod 256

            If cidx = 0 Then
                ' Buffer Check ok.

                ' Transfer Tupel
                rh += 1

            Else
                ' Buffer Check Failed.
                LogFeeder.Invoke(2, "", "*** Checksum-Error")
                MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.ChecksumError
                Exit Do

            End If

            ' Exit Function if all requested Data is read.
            If MyBase.ReadoutInfo.IsFirstReadout Then
                ' As in the standard decoder, later blocks repeat three records, which are
                ' subtracted from the count.
                rt = 0
            Else
                rt = 3 ' expecting an extra reading
            End If
            If (MyBase.ReadoutInfo.DataPointsAvailable + rh - rt) = MyBase.ReadoutInfo.DataPointsRequested Then
                MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.DecodeOk
                Exit Do
            ElseIf rh = recstr.Length \ reclen Then
                ' Exit Function if all Data from the Logger is read.
                MyBase.ReadoutInfo.DecodeStatus = clIXRARIXLogger.eDecodeStatus.DecodeOk
                Exit Do
            End If

        Loop While True
        ' Trims to the accepted records; with none, each array becomes empty.
        ReDim Preserve MyBase.ReadoutInfo.Tempr(rh - 1)
        ReDim Preserve MyBase.ReadoutInfo.Humi(rh - 1)
        ReDim Preserve MyBase.ReadoutInfo.Aux1(rh - 1)
        ReDim Preserve MyBase.ReadoutInfo.Aux2(rh - 1)
        ReDim Preserve MyBase.ReadoutInfo.Aux3(rh - 1)
        ReDim Preserve MyBase.ReadoutInfo.Aux4(rh - 1)
        Return rh

    End Function

#End Region 'Read Logger Buffer (not compressed)

#Region "Read Logger Buffer (compressed)"

    ' ########################################################################################################################
    ' Read Logger Buffer (compressed)
    ' ########################################################################################################################

    ' ########################################################################################################################

    Private Function NextMask(ByVal Mask As Byte) As Byte
        ' Steps through the six single-channel bits 1, 2, 4, 8, &H10 and &H20 and returns 0 after
        ' the last; any other value, combined masks included, also gives 0.
        Select Case Mask
            Case &H0
                Return &H1
            Case &H1
                Return &H2
            Case &H2
                Return &H4
            Case &H4
                Return &H8
            Case &H8
                Return &H10
            Case &H10
                Return &H20
            Case &H20
                Return &H0
            Case &H3
                Return &H0
            Case &H5
                Return &H0
            Case &H6
                Return &H0
            Case &H7
                Return &H0
        End Select
        Return &H0
    End Function

    ''' <summary>
    ''' Advances from CurrentMask to the next single channel bit that is in SensorsRequested, or 0
    ''' when none is left. With &amp;H05 requested: from 0 it returns 1, from 1 it skips 2 and
    ''' returns 4, and from 4 it passes 8, &amp;H10 and &amp;H20 and returns 0. A combined mask
    ''' returns 0 at once.
    ''' </summary>
    Private Function SelectNextSensormask(ByVal CurrentMask As Byte) As Byte
        Dim nm As Byte

        nm = CurrentMask
        Do
            nm = NextMask(nm)
        Loop Until nm = 0 OrElse (nm And ReadoutInfo.SensorsRequested) <> 0
        Return nm
    End Function

    ''' <summary>
    ''' Plain entry point: values are converted to physical units.
    ''' </summary>
    Public Overrides Sub BeginReadoutData(ByVal SensorMask As Integer, ByVal SecondsRequested As Integer, ByVal Method As eReadoutMethod)
        BeginReadoutData(SensorMask, SecondsRequested, Method, False)
    End Sub

    ''' <summary>
    ''' Starts readout of logging data. 
    ''' </summary>
    Public Overloads Sub BeginReadoutData(ByVal SensorMask As Integer, ByVal SecondsRequested As Integer,
                                ByVal Method As eReadoutMethod, ByVal IsRawData As Boolean)
        ' Sets up ReadoutInfo and the series for a new readout, reads the age of the last sample,
        ' selects the logger's readout mask and format, and sends the first block request
        ' asynchronously. No data is read here; the chosen callback carries the readout on.
        Dim ansStr As String = ""
        Dim pointsExpected As Integer
        Dim seconds As UInt16

        ' Cleared so an earlier abort request does not stop this readout.
        AbortReadout = False

        ' Capacity in records for the channels the logger records, which caps how many points can
        ' be requested.
        pointsExpected = LogBuflenRecords(LoggerTeds.LogSensors)

        ' One point per log interval plus the newest one: 3600 s at a 60 s interval gives 61, and
        ' integer division drops a partial interval.
        MyBase.ReadoutInfo.DataPointsRequested = (SecondsRequested \ MyBase.LogIntervalSeconds) + 1
        If MyBase.ReadoutInfo.DataPointsRequested > pointsExpected Then
            MyBase.ReadoutInfo.DataPointsRequested = pointsExpected
        End If

        ' Prepare ReadoutInfo for new readout
        MyBase.ReadoutInfo.DataPointsAvailable = 0
        MyBase.ReadoutInfo.SensorsRequested = CType(SensorMask, eLogSensor)
        MyBase.ReadoutInfo.SensorsCompleted = CType(0, eLogSensor)
        MyBase.ReadoutInfo.SensorsInProgress = CType(0, eLogSensor)
        MyBase.ReadoutInfo.RepeatCounter = 0
        MyBase.ReadoutInfo.IsFirstReadout = True

        MyBase.ReadoutInfo.ReadoutMethod = Method
        MyBase.ReadoutInfo.IsRawData = IsRawData

        ' Slots run from 0 for the oldest to EndIndexGlobal for the newest, so logger record k,
        ' counted back from the newest, lands in slot EndIndexGlobal - k.
        ReadoutInfo.EndIndexGlobal = ReadoutInfo.DataPointsRequested - 1

        ' Cleared for all six so series not requested this time report no end; the requested ones
        ' are set below.
        Tempr.ValidEndIdx = 0
        Humi.ValidEndIdx = 0
        AuxTempr1.ValidEndIdx = 0
        AuxTempr2.ValidEndIdx = 0
        AuxTempr3.ValidEndIdx = 0
        AuxTempr4.ValidEndIdx = 0

        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Tempr) Then
            ' The array gets DataPointsRequested + 1 elements, one more than the slots used. X0
            ' puts the newest point at x = 0: 61 points at 60 s give X0 = -3600.
            ReDim Tempr.Value(MyBase.ReadoutInfo.DataPointsRequested)
            Tempr.XInterval = MyBase.LogIntervalSeconds
            Tempr.X0 = -(MyBase.ReadoutInfo.DataPointsRequested - 1) * MyBase.LogIntervalSeconds
            Tempr.ValidEndIdx = MyBase.ReadoutInfo.DataPointsRequested - 1
            ' Start equals end, so no range counts as valid until the callbacks lower
            ' ValidStartIdx.
            Tempr.ValidStartIdx = MyBase.ReadoutInfo.DataPointsRequested - 1
        End If

        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Humi) Then
            ReDim Humi.Value(MyBase.ReadoutInfo.DataPointsRequested)
            Humi.XInterval = MyBase.LogIntervalSeconds
            Humi.X0 = -(MyBase.ReadoutInfo.DataPointsRequested - 1) * MyBase.LogIntervalSeconds
            Humi.ValidEndIdx = MyBase.ReadoutInfo.DataPointsRequested - 1
            Humi.ValidStartIdx = MyBase.ReadoutInfo.DataPointsRequested - 1
        End If

        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux1) Then
            ReDim AuxTempr1.Value(MyBase.ReadoutInfo.DataPointsRequested)
            AuxTempr1.XInterval = MyBase.LogIntervalSeconds
            AuxTempr1.X0 = -(MyBase.ReadoutInfo.DataPointsRequested - 1) * MyBase.LogIntervalSeconds
            AuxTempr1.ValidEndIdx = MyBase.ReadoutInfo.DataPointsRequested - 1
            AuxTempr1.ValidStartIdx = MyBase.ReadoutInfo.DataPointsRequested - 1
        End If

        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux2) Then
            ReDim AuxTempr2.Value(MyBase.ReadoutInfo.DataPointsRequested)
            AuxTempr2.XInterval = MyBase.LogIntervalSeconds
            AuxTempr2.X0 = -(MyBase.ReadoutInfo.DataPointsRequested - 1) * MyBase.LogIntervalSeconds
            AuxTempr2.ValidEndIdx = MyBase.ReadoutInfo.DataPointsRequested - 1
            AuxTempr2.ValidStartIdx = MyBase.ReadoutInfo.DataPointsRequested - 1
        End If

        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux3) Then
            ReDim AuxTempr3.Value(MyBase.ReadoutInfo.DataPointsRequested)
            AuxTempr3.XInterval = MyBase.LogIntervalSeconds
            AuxTempr3.X0 = -(MyBase.ReadoutInfo.DataPointsRequested - 1) * MyBase.LogIntervalSeconds
            AuxTempr3.ValidEndIdx = MyBase.ReadoutInfo.DataPointsRequested - 1
            AuxTempr3.ValidStartIdx = MyBase.ReadoutInfo.DataPointsRequested - 1
        End If

        If (MyBase.ReadoutInfo.SensorsRequested And eLogSensor.Aux4) Then
            ReDim AuxTempr4.Value(MyBase.ReadoutInfo.DataPointsRequested)
            AuxTempr4.XInterval = MyBase.LogIntervalSeconds
            AuxTempr4.X0 = -(MyBase.ReadoutInfo.DataPointsRequested - 1) * MyBase.LogIntervalSeconds
            AuxTempr4.ValidEndIdx = MyBase.ReadoutInfo.DataPointsRequested - 1
            AuxTempr4.ValidStartIdx = MyBase.ReadoutInfo.DataPointsRequested - 1
        End If

        ' Read Time since last Readout
        Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "d", ansStr, 2000)
        ' The d reply is the seconds since the last sample in hex, parsed as UInt16, so it must
        ' fit 0 to 65535; anything else throws after ReadoutInfo has already been reset.
        seconds = UInt16.Parse(ansStr, System.Globalization.NumberStyles.AllowHexSpecifier)

        ' DateTimeLatestSample is the time when the last measurement was taken
        MyBase.ReadoutInfo.DateTimeLatestSample = Now.AddSeconds(-seconds)

        ' Standard and G2scaled read all requested channels together in format 0 or 2 from record
        ' 0; compressed reads one channel at a time in format 1. A method matching none of these
        ' starts nothing and no callback follows.
        If Method = eReadoutMethod.standard Then
            ' Start read Data (all sensors)
            SetReadoutSensorsAndFormat(MyBase.ReadoutInfo.SensorsRequested, 0)
            MyBase.ReadoutInfo.SensorsInProgress = MyBase.ReadoutInfo.SensorsRequested
            MyBase.ReadoutInfo.StartIndex = 0

            ' Start Readout
            Bif.BeginQuery(" #" & MyBase.BaseTeds.MyAdr & "l0000", 100, 2500, 2, AddressOf ReadoutMethod0Callback)
        ElseIf Method = eReadoutMethod.compressed Then
            Dim sm As Byte
            sm = SelectNextSensormask(0)
            ' None of the six channel bits is requested.
            If sm = 0 Then Throw New Exception("No sensor requested!")
            MyBase.ReadoutInfo.SensorsInProgress = CType(sm, eLogSensor)
            LogFeeder.Invoke(0, "", "Start first: " & CByte(MyBase.ReadoutInfo.SensorsInProgress).ToString("X02"))
            ' Start readout of first Sensor
            SetReadoutSensorsAndFormat(sm, 1)
            ' Later channels are switched in by ReadoutTimer_Tick through MustSetNextSensor rather
            ' than by another call here.
            Bif.BeginQuery(" #" & MyBase.BaseTeds.MyAdr & "l0000", 100, 2500, 2, AddressOf ReadoutMethod1Callback)
        ElseIf Method = eReadoutMethod.G2scaled Then
            ' Start read Data (all sensors)
            SetReadoutSensorsAndFormat(MyBase.ReadoutInfo.SensorsRequested, 2)
            MyBase.ReadoutInfo.SensorsInProgress = MyBase.ReadoutInfo.SensorsRequested
            MyBase.ReadoutInfo.StartIndex = 0
            Bif.BeginQuery(" #" & MyBase.BaseTeds.MyAdr & "l0000", 100, 2500, 2, AddressOf ReadoutMethod2Callback)
        End If
    End Sub

    ''' <summary>
    ''' One-shot pacing timer: ProgressReadoutData arms it and each Tick disarms it before sending
    ''' the next request.
    ''' </summary>
    Private WithEvents ReadoutTimer As Timer   ' delay

    ''' <summary>
    ''' Schedules the next block request 50 ms later instead of sending it from inside the callback
    ''' that is still handling the previous reply.
    ''' </summary>
    Private Sub ProgressReadoutData()

        ' Soft Delay before next Event.
        ReadoutTimer.Interval = 50
        ReadoutTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' Sends the next block request for the running method. Standard and G2scaled ask from
    ''' StartIndex, which the callbacks set three records before the oldest stored point or leave
    ''' unchanged for a retry; compressed asks from DataPointsAvailable.
    ''' </summary>
    Private Sub ReadoutTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadoutTimer.Tick
        Dim ansStr As String = ""
        ' Disabled first so each ProgressReadoutData call produces exactly one request.
        ReadoutTimer.Enabled = False
        If ReadoutInfo.ReadoutMethod = eReadoutMethod.standard Then
            Bif.BeginQuery(" #" & MyBase.BaseTeds.MyAdr & "l" & MyBase.ReadoutInfo.StartIndex.ToString("X04"), 100, 2500, 2, AddressOf ReadoutMethod0Callback)
        ElseIf ReadoutInfo.ReadoutMethod = eReadoutMethod.compressed Then
            If MustSetNextSensor Then
                MustSetNextSensor = False
                ' Channel bit &H04, for example, gives "0401", and the logger must answer exactly
                ' "0401OK" or the exception is thrown inside this Tick handler.
                Dim cmd = CByte(MyBase.ReadoutInfo.SensorsInProgress).ToString("X02") & "01"
                Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "L" & cmd, ansStr, 2000)
                If ansStr <> cmd & "OK" Then Throw New Exception("The logger does not support the requested readout sensor " & cmd & ".")
            End If
            Bif.BeginQuery(" #" & MyBase.BaseTeds.MyAdr & "l" & MyBase.ReadoutInfo.DataPointsAvailable.ToString("X04"), 100, 2500, 2, AddressOf ReadoutMethod1Callback)
        ElseIf ReadoutInfo.ReadoutMethod = eReadoutMethod.G2scaled Then
            Bif.BeginQuery(" #" & MyBase.BaseTeds.MyAdr & "l" & MyBase.ReadoutInfo.StartIndex.ToString("X04"), 100, 2500, 2, AddressOf ReadoutMethod2Callback)
        End If
    End Sub


    ''' <summary>
    ''' Standard-format callback without the overlap check: each decoded block is added to
    ''' DataPointsAvailable as it is, and a block of 0 points fails the readout.
    ''' </summary>
    Private Sub ReadoutMethod0Callback_Old(ByVal Status As clIXRARIX1400Bif.eBifStatus, ByVal RetStr As String,
                                      ByVal TimeSinceSended As Integer, ByRef DoAbort As Boolean)
        Dim pointsAdded As Integer

        If AbortReadout Then DoAbort = True

        Select Case Status
            Case clIXRARIX1400Bif.eBifStatus.pending
                ' A request still pending after 7500 ms fails the readout and asks the bus to
                ' abort it.
                If (TimeSinceSended > 7500) Then
                    RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)

                    DoAbort = True
                Else
                    ' Return: still pending
                End If

            Case clIXRARIX1400Bif.eBifStatus.failed

                RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)

            Case clIXRARIX1400Bif.eBifStatus.success

                pointsAdded = DecodeRecordFormat0(RetStr)
                MyBase.ReadoutInfo.DataPointsAvailable += pointsAdded

                If pointsAdded > 0 Then
                    If MyBase.ReadoutInfo.DataPointsAvailable < MyBase.ReadoutInfo.DataPointsRequested Then
                        ' Start next block
                        RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.pending, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)
                        If Not AbortReadout Then
                            MyBase.ReadoutInfo.SensorsInProgress = MyBase.ReadoutInfo.SensorsRequested

                            ProgressReadoutData()
                        End If
                    Else
                        ' Done
                        MyBase.ReadoutInfo.SensorsCompleted = MyBase.ReadoutInfo.SensorsRequested
                        RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.success, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)
                    End If
                Else
                    ' Failed
                    RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)

                End If

        End Select

    End Sub


    ''' <summary>
    ''' Callback for the standard format, run by the bus with the query's status. Pending only
    ''' checks the timeout; failed retries on ERR:OPFL and otherwise reports failure; success
    ''' decodes, checks the three-record overlap, copies new values into the series, then schedules
    ''' the next block or reports completion. Decode and overlap failures are retried until
    ''' RepeatCounter reaches 2, so the third failure in a row ends the readout.
    ''' </summary>
    Private Sub ReadoutMethod0Callback(ByVal Status As clIXRARIX1400Bif.eBifStatus, ByVal RetStr As String,
                                       ByVal TimeSinceSended As Integer, ByRef DoAbort As Boolean)
        Dim eReply As Boolean = False
        Dim pointsAdded As Integer
        Dim pointsOverlap As Integer

        ' DoAbort is how the callback asks the bus to stop; an abort requested through
        ' AbortReadout is passed on at every status.
        If AbortReadout Then DoAbort = True

        Select Case Status
            Case clIXRARIX1400Bif.eBifStatus.pending
                If (TimeSinceSended > 7500) Then
                    LogFeeder.Invoke(2, "", "*** Timeout 7500 ms")

                    RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)

                    DoAbort = True
                Else
                    ' Return: still pending
                End If

            Case clIXRARIX1400Bif.eBifStatus.failed
                ' Retries the same block through the timer without touching RepeatCounter, so
                ' these retries are not limited.
                If RetStr.StartsWith("ERR:OPFL") Then
                    ' weird logger error: retry log readout for same x-range
                    LogFeeder.Invoke(1, "", "*** Repeat Logger-Readout in response to ERR:OPFL")
                    If Not AbortReadout Then
                        MyBase.ReadoutInfo.SensorsInProgress = MyBase.ReadoutInfo.SensorsRequested
                        ProgressReadoutData()
                    End If
                Else
                    LogFeeder.Invoke(2, "", "*** FAILED Logger-Readout in response to ERR:OPFL")
                    RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)
                End If

            Case clIXRARIX1400Bif.eBifStatus.success
                ' Replies of three characters or fewer are treated as error answers and not
                ' decoded; pointsAdded stays 0 and the block is retried as a decode failure.
                If RetStr.Length <= 3 Then
                    ' expected e.g. "ERR" for old firmware versions that don't support parameters
                    eReply = True
                    LogFeeder.Invoke(2, "", "*** Error-Answer: " & RetStr)
                Else
                    eReply = False
                    pointsAdded = DecodeRecordFormat0(RetStr)
                    LogFeeder.Invoke(0, "", "Decoded points: " & pointsAdded.ToString())
                    LogFeeder.Invoke(0, "", "Decode status: " & MyBase.ReadoutInfo.DecodeStatus.ToString())
                End If

                ' A block is usable only if it decoded cleanly and holds at least the three
                ' overlap records.
                If MyBase.ReadoutInfo.DecodeStatus = eDecodeStatus.DecodeOk AndAlso pointsAdded >= 3 AndAlso Not eReply Then
                    Dim i As Integer
                    Dim valOverlap As Boolean = True
                    Dim LastOverlapLen As Integer = 3
                    ' The first block has nothing to overlap with, so all of its records are new.
                    If ReadoutInfo.IsFirstReadout Then
                        valOverlap = True
                        LastOverlapLen = 0
                    Else
                        With ReadoutInfo
                            For i = 0 To 2
                                If Tempr.Value IsNot Nothing Then
                                    ' Record i of a later block belongs in slot EndIndexGlobal -
                                    ' DataPointsAvailable + 3 - i; with EndIndexGlobal 99 and 40
                                    ' points stored, records 0 to 2 map to slots 62, 61 and 60,
                                    ' the three oldest already stored, and must match them
                                    ' exactly.
                                    If Tempr.Value(.EndIndexGlobal - .DataPointsAvailable + 1 + 2 - i) <> .Tempr(i) Then
                                        valOverlap = False
                                    End If
                                End If
                                If Humi.Value IsNot Nothing Then
                                    If Humi.Value(.EndIndexGlobal - .DataPointsAvailable + 1 + 2 - i) <> .Humi(i) Then
                                        valOverlap = False
                                    End If
                                End If
                                If AuxTempr1.Value IsNot Nothing Then
                                    If AuxTempr1.Value(.EndIndexGlobal - .DataPointsAvailable + 1 + 2 - i) <> .Aux1(i) Then
                                        valOverlap = False
                                    End If
                                End If
                                If AuxTempr2.Value IsNot Nothing Then
                                    If AuxTempr2.Value(.EndIndexGlobal - .DataPointsAvailable + 1 + 2 - i) <> .Aux2(i) Then
                                        valOverlap = False
                                    End If
                                End If
                                If AuxTempr3.Value IsNot Nothing Then
                                    If AuxTempr3.Value(.EndIndexGlobal - .DataPointsAvailable + 1 + 2 - i) <> .Aux3(i) Then
                                        valOverlap = False
                                    End If
                                End If
                                If AuxTempr4.Value IsNot Nothing Then
                                    If AuxTempr4.Value(.EndIndexGlobal - .DataPointsAvailable + 1 + 2 - i) <> .Aux4(i) Then
                                        valOverlap = False
                                    End If
                                End If

                            Next
                            LastOverlapLen = 3
                        End With
                    End If
                    If valOverlap Then
                        With ReadoutInfo
                            ' Records from LastOverlapLen onward fill the slots below; in the
                            ' example record 3 goes to slot 59. On the first block record i goes
                            ' to slot EndIndexGlobal - i.
                            For i = LastOverlapLen To pointsAdded - 1
                                If Tempr.Value IsNot Nothing Then
                                    Tempr.Value(.EndIndexGlobal - .DataPointsAvailable + LastOverlapLen - i) = .Tempr(i)
                                End If
                                If Humi.Value IsNot Nothing Then
                                    Humi.Value(.EndIndexGlobal - .DataPointsAvailable + LastOverlapLen - i) = .Humi(i)
                                End If
                                If AuxTempr1.Value IsNot Nothing Then
                                    AuxTempr1.Value(.EndIndexGlobal - .DataPointsAvailable + LastOverlapLen - i) = .Aux1(i)
                                End If
                                If AuxTempr2.Value IsNot Nothing Then
                                    AuxTempr2.Value(.EndIndexGlobal - .DataPointsAvailable + LastOverlapLen - i) = .Aux2(i)
                                End If
                                If AuxTempr3.Value IsNot Nothing Then
                                    AuxTempr3.Value(.EndIndexGlobal - .DataPointsAvailable + LastOverlapLen - i) = .Aux3(i)
                                End If
                                If AuxTempr4.Value IsNot Nothing Then
                                    AuxTempr4.Value(.EndIndexGlobal - .DataPointsAvailable + LastOverlapLen - i) = .Aux4(i)
                                End If
                            Next
                            ' Only the new records are counted; the lowest slot written becomes
                            ' the start of valid data, so 100 requested and 40 stored gives 60.
                            ReadoutInfo.DataPointsAvailable += pointsAdded - LastOverlapLen
                            pointsOverlap = ReadoutInfo.DataPointsRequested - ReadoutInfo.DataPointsAvailable
                            If LoggerTeds.LogSensors And eLogSensor.Tempr Then
                                Tempr.ValidStartIdx = pointsOverlap
                            End If

                            If LoggerTeds.LogSensors And eLogSensor.Humi Then
                                Humi.ValidStartIdx = pointsOverlap
                            End If

                            If LoggerTeds.LogSensors And eLogSensor.Aux1 Then
                                AuxTempr1.ValidStartIdx = pointsOverlap
                            End If

                            If LoggerTeds.LogSensors And eLogSensor.Aux2 Then
                                AuxTempr2.ValidStartIdx = pointsOverlap
                            End If

                            If LoggerTeds.LogSensors And eLogSensor.Aux3 Then
                                AuxTempr3.ValidStartIdx = pointsOverlap
                            End If

                            If LoggerTeds.LogSensors And eLogSensor.Aux4 Then
                                AuxTempr4.ValidStartIdx = pointsOverlap
                            End If
                        End With
                        If MyBase.ReadoutInfo.DataPointsAvailable < MyBase.ReadoutInfo.DataPointsRequested Then
                            ' Start next block
                            LogFeeder.Invoke(0, "", "Start next")
                            RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.pending, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)
                            If Not AbortReadout Then
                                MyBase.ReadoutInfo.SensorsInProgress = MyBase.ReadoutInfo.SensorsRequested
                                MyBase.ReadoutInfo.RepeatCounter = 0
                                MyBase.ReadoutInfo.IsFirstReadout = False
                                ' The next block starts three records before the oldest stored
                                ' one, giving the overlap checked above.
                                MyBase.ReadoutInfo.StartIndex = MyBase.ReadoutInfo.DataPointsAvailable - 3
                                ProgressReadoutData()
                            End If
                        Else
                            ' Done
                            MyBase.ReadoutInfo.SensorsCompleted = MyBase.ReadoutInfo.SensorsRequested
                            LogFeeder.Invoke(0, "", "Readout completed.")
                            RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.success, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)
                        End If
                    Else ' overlap check failed
                        LogFeeder.Invoke(2, "", "Overlap check failed.")
                        ' RepeatCounter counts retries of the current block and is reset when a
                        ' block is accepted.
                        If ReadoutInfo.RepeatCounter = 2 Then
                            LogFeeder.Invoke(2, "", "Decode finally failed after 3 retries.")
                            RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)
                        Else
                            ReadoutInfo.RepeatCounter += 1
                            LogFeeder.Invoke(1, "", "Repeating " & ReadoutInfo.RepeatCounter.ToString())
                            ProgressReadoutData()
                        End If
                    End If
                Else
                    ' Repeat read Data
                    ' Failed
                    If ReadoutInfo.RepeatCounter = 2 Then
                        LogFeeder.Invoke(2, "", "Decode finally failed.")
                        RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)
                    Else
                        ReadoutInfo.RepeatCounter += 1
                        LogFeeder.Invoke(1, "", "Repeating " & ReadoutInfo.RepeatCounter.ToString())
                        ProgressReadoutData()
                    End If

                End If

        End Select

    End Sub

    ''' <summary>
    ''' Callback for the compressed readout, one channel at a time. Each accepted block adds its
    ''' values to DataPointsAvailable; once the requested count is reached the channel is marked
    ''' completed and the next requested channel starts from record 0 with MustSetNextSensor set,
    ''' until none remains. There is no overlap check and no retry on ERR:OPFL; decode failures are
    ''' retried as in the standard callback.
    ''' </summary>
    Private Sub ReadoutMethod1Callback(ByVal Status As clIXRARIX1400Bif.eBifStatus, ByVal RetStr As String,
                                       ByVal TimeSinceSended As Integer, ByRef DoAbort As Boolean)
        Dim eReply As Boolean = False
        Dim pointsAdded As Integer

        If AbortReadout Then DoAbort = True

        Select Case Status
            Case clIXRARIX1400Bif.eBifStatus.pending
                If (TimeSinceSended > 7500) Then
                    RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod1(), MyBase.ReadoutInfo.SensorsInProgress)

                    DoAbort = True
                Else
                    ' Return: still pending
                End If

            Case clIXRARIX1400Bif.eBifStatus.failed

                LogFeeder.Invoke(2, "", "*** FAILED Logger-Readout")
                RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod1(), MyBase.ReadoutInfo.SensorsInProgress)

            Case clIXRARIX1400Bif.eBifStatus.success
                If RetStr.Length <= 3 Then
                    eReply = True
                    LogFeeder.Invoke(2, "", "*** Error-Answer: " & RetStr)
                Else
                    eReply = False
                    pointsAdded = DecodeRecordFormat1(RetStr)
                    LogFeeder.Invoke(0, "", "Decoded points: " & pointsAdded.ToString())
                    LogFeeder.Invoke(0, "", "Decode status: " & MyBase.ReadoutInfo.DecodeStatus.ToString())
                End If

                If MyBase.ReadoutInfo.DecodeStatus = eDecodeStatus.DecodeOk AndAlso Not eReply Then
                    MyBase.ReadoutInfo.DataPointsAvailable += pointsAdded
                    ' DecodeRecordFormat1 writes no more than the missing count, so the total
                    ' reaches DataPointsRequested without passing it.
                    If MyBase.ReadoutInfo.DataPointsAvailable >= MyBase.ReadoutInfo.DataPointsRequested Then
                        MyBase.ReadoutInfo.SensorsCompleted = MyBase.ReadoutInfo.SensorsCompleted Or MyBase.ReadoutInfo.SensorsInProgress

                        Dim nm As Byte
                        ' Steps on from the current channel bit, so channels are read in bit
                        ' order.
                        nm = SelectNextSensormask(MyBase.ReadoutInfo.SensorsInProgress)
                        If nm = 0 Then
                            ' Done
                            LogFeeder.Invoke(0, "", "Readout completed.")
                            ' Reports success with the completed mask; progress for this method
                            ' counts completed channels.
                            RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.success, PercentCompletedMethod1(), MyBase.ReadoutInfo.SensorsCompleted)
                        Else
                            LogFeeder.Invoke(0, "", "Readout sensor " & CByte(MyBase.ReadoutInfo.SensorsInProgress).ToString("X02") & " completed.")
                            ' start next sensor readout
                            If Not AbortReadout Then
                                MyBase.ReadoutInfo.SensorsInProgress = nm

                                MustSetNextSensor = True

                                LogFeeder.Invoke(0, "", "Start next: " & CByte(MyBase.ReadoutInfo.SensorsInProgress).ToString("X02"))
                                RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.pending, PercentCompletedMethod1(), MyBase.ReadoutInfo.SensorsCompleted)
                                MyBase.ReadoutInfo.RepeatCounter = 0
                                MyBase.ReadoutInfo.IsFirstReadout = True

                                MyBase.ReadoutInfo.StartIndex = 0
                                ' Counting restarts for the new channel, whose values go into its
                                ' own series from the newest slot down.
                                MyBase.ReadoutInfo.DataPointsAvailable = 0
                                ProgressReadoutData()
                            End If
                        End If
                    Else
                        ' Start next block
                        LogFeeder.Invoke(0, "", "Start next")
                        RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.pending, PercentCompletedMethod1(), MyBase.ReadoutInfo.SensorsInProgress)
                        If Not AbortReadout Then
                            MyBase.ReadoutInfo.RepeatCounter = 0
                            MyBase.ReadoutInfo.IsFirstReadout = False

                            ' The Tick for this method requests from DataPointsAvailable, which
                            ' equals this value.
                            MyBase.ReadoutInfo.StartIndex = MyBase.ReadoutInfo.DataPointsAvailable
                            ProgressReadoutData()
                        End If
                    End If
                Else
                    ' Repeat read Data
                    If ReadoutInfo.RepeatCounter = 2 Then
                        LogFeeder.Invoke(2, "", "Decode finally failed.")
                        RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod1(), MyBase.ReadoutInfo.SensorsInProgress)
                    Else
                        ReadoutInfo.RepeatCounter += 1
                        LogFeeder.Invoke(1, "", "Repeating " & ReadoutInfo.RepeatCounter.ToString())
                        ProgressReadoutData()
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Callback for the G2scaled readout; it follows the standard callback step for step, including
    ''' the overlap check and retries, but decodes with DecodeRecordFormat2, whose record-index
    ''' header must match StartIndex.
    ''' </summary>
    Private Sub ReadoutMethod2Callback(ByVal Status As clIXRARIX1400Bif.eBifStatus, ByVal RetStr As String,
                                       ByVal TimeSinceSended As Integer, ByRef DoAbort As Boolean)
        Dim eReply As Boolean = False
        Dim pointsAdded As Integer
        Dim pointsOverlap As Integer

        If AbortReadout Then DoAbort = True

        Select Case Status
            Case clIXRARIX1400Bif.eBifStatus.pending
                If (TimeSinceSended > 7500) Then
                    LogFeeder.Invoke(2, "", "*** Timeout 7500 ms")

                    RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)

                    DoAbort = True
                Else
                    ' Return: still pending
                End If

            Case clIXRARIX1400Bif.eBifStatus.failed
                If RetStr.StartsWith("ERR:OPFL") Then
                    ' weird logger error: retry log readout for same x-range
                    LogFeeder.Invoke(1, "", "*** Repeat Logger-Readout in response to ERR:OPFL")
                    If Not AbortReadout Then
                        MyBase.ReadoutInfo.SensorsInProgress = MyBase.ReadoutInfo.SensorsRequested
                        ProgressReadoutData()
                    End If
                Else
                    LogFeeder.Invoke(2, "", "*** FAILED Logger-Readout in response to ERR:OPFL")
                    RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)
                End If

            Case clIXRARIX1400Bif.eBifStatus.success
                If RetStr.Length <= 3 Then
                    eReply = True
                    LogFeeder.Invoke(2, "", "*** Error-Answer: " & RetStr)
                Else
                    eReply = False
                    pointsAdded = DecodeRecordFormat2(RetStr)
                    LogFeeder.Invoke(0, "", "Decoded points: " & pointsAdded.ToString())
                    LogFeeder.Invoke(0, "", "Decode status: " & MyBase.ReadoutInfo.DecodeStatus.ToString())
                End If

                If MyBase.ReadoutInfo.DecodeStatus = eDecodeStatus.DecodeOk AndAlso pointsAdded >= 3 AndAlso Not eReply Then
                    Dim i As Integer
                    Dim valOverlap As Boolean = True
                    Dim LastOverlapLen As Integer = 3
                    If ReadoutInfo.IsFirstReadout Then
                        valOverlap = True
                        LastOverlapLen = 0
                    Else
                        With ReadoutInfo
                            For i = 0 To 2
                                If Tempr.Value IsNot Nothing Then
                                    If Tempr.Value(.EndIndexGlobal - .DataPointsAvailable + 1 + 2 - i) <> .Tempr(i) Then
                                        valOverlap = False
                                    End If
                                End If
                                If Humi.Value IsNot Nothing Then
                                    If Humi.Value(.EndIndexGlobal - .DataPointsAvailable + 1 + 2 - i) <> .Humi(i) Then
                                        valOverlap = False
                                    End If
                                End If
                                If AuxTempr1.Value IsNot Nothing Then
                                    If AuxTempr1.Value(.EndIndexGlobal - .DataPointsAvailable + 1 + 2 - i) <> .Aux1(i) Then
                                        valOverlap = False
                                    End If
                                End If
                                If AuxTempr2.Value IsNot Nothing Then
                                    If AuxTempr2.Value(.EndIndexGlobal - .DataPointsAvailable + 1 + 2 - i) <> .Aux2(i) Then
                                        valOverlap = False
                                    End If
                                End If
                                If AuxTempr3.Value IsNot Nothing Then
                                    If AuxTempr3.Value(.EndIndexGlobal - .DataPointsAvailable + 1 + 2 - i) <> .Aux3(i) Then
                                        valOverlap = False
                                    End If
                                End If
                                If AuxTempr4.Value IsNot Nothing Then
                                    If AuxTempr4.Value(.EndIndexGlobal - .DataPointsAvailable + 1 + 2 - i) <> .Aux4(i) Then
                                        valOverlap = False
                                    End If
                                End If

                            Next
                            LastOverlapLen = 3
                        End With
                    End If
                    If valOverlap Then
                        With ReadoutInfo
                            For i = LastOverlapLen To pointsAdded - 1
                                If Tempr.Value IsNot Nothing Then
                                    Tempr.Value(.EndIndexGlobal - .DataPointsAvailable + LastOverlapLen - i) = .Tempr(i)
                                End If
                                If Humi.Value IsNot Nothing Then
                                    Humi.Value(.EndIndexGlobal - .DataPointsAvailable + LastOverlapLen - i) = .Humi(i)
                                End If
                                If AuxTempr1.Value IsNot Nothing Then
                                    AuxTempr1.Value(.EndIndexGlobal - .DataPointsAvailable + LastOverlapLen - i) = .Aux1(i)
                                End If
                                If AuxTempr2.Value IsNot Nothing Then
                                    AuxTempr2.Value(.EndIndexGlobal - .DataPointsAvailable + LastOverlapLen - i) = .Aux2(i)
                                End If
                                If AuxTempr3.Value IsNot Nothing Then
                                    AuxTempr3.Value(.EndIndexGlobal - .DataPointsAvailable + LastOverlapLen - i) = .Aux3(i)
                                End If
                                If AuxTempr4.Value IsNot Nothing Then
                                    AuxTempr4.Value(.EndIndexGlobal - .DataPointsAvailable + LastOverlapLen - i) = .Aux4(i)
                                End If
                            Next
                            ReadoutInfo.DataPointsAvailable += pointsAdded - LastOverlapLen
                            pointsOverlap = ReadoutInfo.DataPointsRequested - ReadoutInfo.DataPointsAvailable
                            If LoggerTeds.LogSensors And eLogSensor.Tempr Then
                                Tempr.ValidStartIdx = pointsOverlap
                            End If

                            If LoggerTeds.LogSensors And eLogSensor.Humi Then
                                Humi.ValidStartIdx = pointsOverlap
                            End If

                            If LoggerTeds.LogSensors And eLogSensor.Aux1 Then
                                AuxTempr1.ValidStartIdx = pointsOverlap
                            End If

                            If LoggerTeds.LogSensors And eLogSensor.Aux2 Then
                                AuxTempr2.ValidStartIdx = pointsOverlap
                            End If

                            If LoggerTeds.LogSensors And eLogSensor.Aux3 Then
                                AuxTempr3.ValidStartIdx = pointsOverlap
                            End If

                            If LoggerTeds.LogSensors And eLogSensor.Aux4 Then
                                AuxTempr4.ValidStartIdx = pointsOverlap
                            End If
                        End With
                        If MyBase.ReadoutInfo.DataPointsAvailable < MyBase.ReadoutInfo.DataPointsRequested Then
                            ' Start next block
                            LogFeeder.Invoke(0, "", "Start next" & vbCrLf)
                            RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.pending, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)
                            If Not AbortReadout Then
                                MyBase.ReadoutInfo.SensorsInProgress = MyBase.ReadoutInfo.SensorsRequested
                                MyBase.ReadoutInfo.RepeatCounter = 0
                                MyBase.ReadoutInfo.IsFirstReadout = False
                                ' Three records back, as in the standard readout;
                                ' DecodeRecordFormat2 checks the reply's header against this
                                ' value.
                                MyBase.ReadoutInfo.StartIndex = MyBase.ReadoutInfo.DataPointsAvailable - 3
                                ProgressReadoutData()
                            End If
                        Else
                            ' Done
                            MyBase.ReadoutInfo.SensorsCompleted = MyBase.ReadoutInfo.SensorsRequested
                            LogFeeder.Invoke(0, "", "Readout completed." & vbCrLf)
                            RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.success, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)
                        End If
                    Else ' overlap check failed
                        LogFeeder.Invoke(2, "", "Overlap check failed.")
                        If ReadoutInfo.RepeatCounter = 2 Then
                            LogFeeder.Invoke(2, "", "Decode finally failed after 3 retries.")
                            RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)
                        Else
                            ReadoutInfo.RepeatCounter += 1
                            LogFeeder.Invoke(1, "", "Repeating " & ReadoutInfo.RepeatCounter.ToString())
                            ProgressReadoutData()
                        End If
                    End If
                Else
                    ' Repeat read Data
                    ' Failed
                    If ReadoutInfo.RepeatCounter = 2 Then
                        LogFeeder.Invoke(2, "", "Decode finally failed.")
                        RaiseEventReadoutProgress(clIXRARIX1400Bif.eBifStatus.failed, PercentCompletedMethod0(), MyBase.ReadoutInfo.SensorsInProgress)
                    Else
                        ReadoutInfo.RepeatCounter += 1
                        LogFeeder.Invoke(1, "", "Repeating " & ReadoutInfo.RepeatCounter.ToString())
                        ProgressReadoutData()
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Percentage of requested points stored, rounded down by integer division and capped at 100,
    ''' so 37 of 61 gives 60. DataPointsRequested is at least 1 after BeginReadoutData.
    ''' </summary>
    Private Function PercentCompletedMethod0() As Integer
        Dim p As Integer

        p = (100 * MyBase.ReadoutInfo.DataPointsAvailable) \ MyBase.ReadoutInfo.DataPointsRequested

        If p > 100 Then p = 100

        Return p
    End Function

    Private Function PercentCompletedMethod1() As Integer
        Dim p As Integer
        Dim n As Byte
        Dim s As Byte
        Dim bit As Byte

        n = 0
        s = 0
        bit = 1
        ' Counts the set bits among the low eight bits of the requested and completed masks.
        For p = 0 To 7
            If MyBase.ReadoutInfo.SensorsRequested And bit Then
                n = n + 1
            End If
            If MyBase.ReadoutInfo.SensorsCompleted And bit Then
                s = s + 1
            End If
            bit <<= 1
        Next
        ' The / gives a fraction that is rounded when returned as Integer, so one of three
        ' channels gives 33. n is at least 1 in a compressed readout, since BeginReadoutData
        ' throws when no channel bit is requested.
        Return (100 * s) / n
    End Function


#End Region

#Region " Sensor Measurement "
    ' ########################################################################################################################
    ' Sensormeasurement
    ' ########################################################################################################################

    ' ########################################################################################################################


    Friend Shared Function MaxRecords(ByVal Mask As Byte) As Integer
        ' Returns 99 whatever the mask.
        Dim max As Integer

        max = 99
        Return max
    End Function


    ''' <summary>
    ''' Buffer capacity in records depends only on the highest aux channel in the mask: 85 × 768 =
    ''' 65280 with no aux channel, then 51, 36, 28 and 23 times 768 for aux 1 to 4, so 17664 when
    ''' aux 4 is set. Temperature and humidity bits do not change it.
    ''' </summary>
    Public Shared Function LogBuflenRecords(ByVal Mask As Byte) As Integer
        Dim ua As Integer()
        Dim ub As Byte

        ua = New Integer() {85, 51, 36, 28, 23}
        If (Mask And eLogSensor.Aux4) Then
            ub = 4
        ElseIf (Mask And eLogSensor.Aux3) Then
            ub = 3
        ElseIf (Mask And eLogSensor.Aux2) Then
            ub = 2
        ElseIf (Mask And eLogSensor.Aux1) Then
            ub = 1
        Else
            ub = 0
        End If

        Return ua(ub) * 768

    End Function

    ''' <summary>
    ''' Converts the capacity into hours of logging: minutes divide by 60, seconds by 3600 and hours
    ''' multiply directly, so 65280 records at 10 minutes give 10880 hours. The Single result is
    ''' rounded to Integer on return; any other unit returns the record count.
    ''' </summary>
    Public Overrides Function LogBuflenHours(ByVal LogSensors As eLogSensor, ByVal LogUnit As eLogIntervalUnits, ByVal LogInterval As Integer) As Integer
        Dim records As Single

        records = LogBuflenRecords(LogSensors)

        Select Case LogUnit
            Case eLogIntervalUnits.hours
                records = records * LogInterval
            Case eLogIntervalUnits.minutes
                records = records * LogInterval / 60
            Case eLogIntervalUnits.seconds
                records = records * LogInterval / 3600
        End Select

        Return records
    End Function

    Public Overrides Sub ResetLoggerUpTime()
        Dim reply As String = ""

        ' The <<>> command; the reply must be exactly "OK" or RSL02 is thrown.
        Bif.Query(" #" & MyBase.BaseTeds.MyAdr & "<<>>", reply, 2000)
        If reply <> "OK" Then
            Throw New IXRARIX1400Exception("[RSL02] Reset Logger failed: " & reply)
        End If
    End Sub

#End Region

#Region " Modlib "

    ' http://assets.newport.com/webDocuments-EN/images/13907.pdf
    Private Const PtAlpha As Single = 3.85 ' Temperature coefficient

    ''' <summary>
    ''' Used in the term raw × 2 × 1500 / 65536 - 1000 that both routines below compute from a raw
    ''' count.
    ''' </summary>
    Private Const ResistorCurrentSet As Single = 1500

    ' ########################################################################################################################
    ' Calculate Physical value of Ptsensors
    ' ########################################################################################################################

    ' ########################################################################################################################


    ' ########################################################################################################
    ' Calculation Utilitys for Internal Use
    ' ########################################################################################################

    ' Returns Physical value
    Public Function Pt1000Celsius(ByVal AduValue As Integer, ByVal Offset As Integer, ByVal ScaleCorrection As Integer) As Single
        ' Result = (1 + ScaleCorrection / 1024) / PtAlpha × (AduValue × 3000 / 65536 - 1000) +
        ' Offset / 10, so the scale correction is in steps of 1/1024 and the offset in tenths.
        ' Example: raw 24000 gives 98.63 inside the bracket and 25.62 with no correction; an
        ' offset of 5 adds 0.5.
        Dim presult As Single

        presult = (1 + (ScaleCorrection / 1024)) / PtAlpha
        presult = presult * ((AduValue * 2 * ResistorCurrentSet) / 65536 - 1000)

        Return presult + Offset / 10
    End Function

    ' ##
    ' ## IXRARIX only !! Main Laboratory use only !!
    ' ##
    Public Sub Pt1000TwoPointCalibration(ByVal T1 As Single, ByVal Raw1 As Integer, ByVal T2 As Single, ByVal Raw2 As Integer, ByRef Offset As Integer, ByRef ScaleCorrection As Integer)
        ' Inverse of Pt1000Celsius for two known points: the scale correction makes the slope
        ' between the points match, then the offset makes the first point match, using the scale
        ' already rounded. Example: T1 - T2 = 30 with bracket terms 110 apart gives (30 / 110 ×
        ' 3.85 - 1) × 1024 = 51.2, stored as 51. Equal raw values make the slope infinite and CInt
        ' throws OverflowException.
        Dim presult As Single
        Dim preadout1 As Single
        Dim preadout2 As Single

        preadout1 = Raw1 * 2 * ResistorCurrentSet / 65536 - 1000
        preadout2 = Raw2 * 2 * ResistorCurrentSet / 65536 - 1000
        presult = ((T1 - T2) / (preadout1 - preadout2) * PtAlpha - 1) * 1024
        ScaleCorrection = CInt(presult)
        presult = 10 * (T1 - preadout1 * (1 + ScaleCorrection / 1024) / PtAlpha)
        Offset = CInt(presult)
    End Sub

#End Region

End Class

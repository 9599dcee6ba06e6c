' Stand-in for one sensor on the bus interface (see SimBus.vb): its TEDS, readings and logged
' records come from the data file, and its answers are computed from that state.

''' <summary>
''' One simulated sensor: 1401AT, 1401T, 1402, 1403, 1401H or 1404.
''' </summary>
Public Class SimSensor
    Public BusLine As Integer
    Public Address As Char
    Private F As Dictionary(Of String, String)
    Private LogLines As List(Of String)
    Private Records As New List(Of Integer())      ' logged records, newest first
    Private Type As String
    Private Tags As New Dictionary(Of Integer, String) ' 1401AT: TEDS by tag
    Private Teds As String                             ' 1402/1403/1401H/1404: TEDS record
    Private Ext As String                              ' 1401H: Location:Date:User
    Private ReadMask, ReadFormat As Integer            ' 1404: set by L

    Private Shared ReadOnly AtTagNames() As String = {"", "", "", "", "CHKSUM", "CALDATE", "LOCATION", "CALOFSA", "CALSCLA", "CALALGA",
        "CALOFSB", "CALSCLB", "CALALGB", "TMPROFS", "TMPRCOMP", "AVGTOL", "MOUNTOFSA", "MOUNTOFSB", "MOUNTSTR", "USERSTR", "CENTERX", "CENTERY"}
    Private Shared ReadOnly Tilt1402Fields() As String = {"CALOFSA", "CALSCLA", "CALALGA", "CALOFSB", "CALSCLB", "CALALGB", "CORRECTA", "CORRECTB",
        "TMPROFS", "TMPRSCL", "MOUNTOFSA", "MOUNTOFSB", "CENTERX", "CENTERY", "LEVELTOL", "CHKSUM"}

    Public Sub New(ByVal Fields As Dictionary(Of String, String), ByVal LogLines As List(Of String))
        F = Fields
        Me.LogLines = LogLines
    End Sub

    ''' <summary>
    ''' Builds the sensor's memory from the fields of the data file.
    ''' </summary>
    Public Sub Build()
        Type = Value("TYPE", "")
        BusLine = Num("LINE", 1)
        Address = Value("ADR", "1")(0)
        For Each l As String In LogLines
            Dim parts() As String = l.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim times As Integer = 1
            If parts.Length > 0 AndAlso parts(parts.Length - 1).StartsWith("*") Then
                times = CInt(parts(parts.Length - 1).Substring(1))
                ReDim Preserve parts(parts.Length - 2)
            End If
            Dim rec(5) As Integer
            For i As Integer = 0 To Math.Min(parts.Length, 6) - 1
                rec(i) = ParseNum(parts(i))
            Next
            For i As Integer = 1 To times
                Records.Add(rec)
            Next
        Next
        Dim serial As String = Value("SERIAL", "0000")
        Select Case Type
            Case "1401AT"
                For t As Integer = 4 To 21
                    If t = 5 OrElse t = 6 OrElse t = 18 OrElse t = 19 Then Tags(t) = Value(AtTagNames(t), "") Else Tags(t) = H4(Num(AtTagNames(t), 0))
                Next
                Tags(1) = H4(AscW(Address))
                Tags(2) = H4(AscW(serial(0)) + 256 * AscW(serial(1)))
                Tags(3) = H4(AscW(serial(2)) + 256 * AscW(serial(3)))
            Case "1402"
                Teds = String.Concat(Tilt1402Fields.Select(Function(k) H4(Num(k, 0)))) & serial & Address & Value("CALDATE", "2000-01-01") &
                       Pad("LOCATION", 16) & Pad("MOUNTSTR", 3) & Pad("USERSTR", 8)
            Case "1403"
                Teds = H2(Num("FULLSCALETAG", 0)) & H2(Num("NUMAVG", 1)) & H4(Num("SCALEVOLT", 0)) & H4(Num("SCALENEWTON", 0)) & "0000" &
                       serial & Address & Value("CALDATE", "2000-01-01") & Pad("LOCATION", 16) & Pad("USERSTR", 8)
                Teds = Teds.Substring(0, 12) & H4(CheckByte(Teds, 0, 16, 16)) & Teds.Substring(16)
            Case "1401H"
                Dim d As Integer = Num("UPTIME", 0)
                Dim rest As Integer = d Mod 300 Mod 30
                Dim interval As String = (100 - Num("INTERVAL", 1)).ToString("00")
                Dim unit As Integer = If(Value("UNIT", "min") = "s", 2, If(Value("UNIT", "min") = "h", 5, 3))
                Dim aux As Integer = (Num("AUXOFS", 0) And 63) Or If(Value("AUXTYPE", "NONE") = "KTY16", 128, If(Value("AUXTYPE", "NONE") = "ADURAW", 192, 0))
                Teds = Num("LOGEVENTS", 0).ToString("X6") & H2(16 * (rest \ 10) + rest Mod 10 + 1) & H2(16 * (d \ 300) + d Mod 300 \ 30 + 1) &
                       String.Concat(serial.Select(Function(c) H2(AscW(c)))) & H2(AscW(Address)) & H2(Num("CALTOFS", 0)) &
                       H2(Num("BATCAP", 1)) & H2(Num("CONSUMPTION", 0)) & "00" & interval & H2(unit) & H2(aux) &
                       H2((512 - (Convert.ToInt32(interval, 16) + unit + aux) Mod 256) Mod 256)
                Ext = Value("LOCATION", "") & ":" & Value("CALDATE", "2000-01-01") & ":" & Value("USERSTR", "")
            Case "1404"
                Dim revC As Boolean = Value("REV", "C") = "C"
                Teds = Num("LOGEVENTS", 0).ToString("X6") & H4(Num("UPTIME", 0)) & H2(Num("CONSUMPTION", 0)) & H2(Num("BATCAP", 0)) &
                       If(Value("UNIT", "min") = "s", "02", "03") & H2(Num("INTERVAL", 1)) & H2(Num("LOGSENSORS", 3)) &
                       H2(Num("CALOFSTEMPR", 0)) & H2(Num("CALOFSHUMI", 0)) &
                       String.Concat({1, 2, 3, 4}.Select(Function(n) H2(Num("AUXOFS" & n, 0)) & H2(Num("AUXSCL" & n, 0)))) &
                       If(revC, H2(Num("CALSCLTEMPR", 0)) & H2(Num("CALSCLHUMI", 0)), "") & "00" & serial & Address & Value("CALDATE", "2000-01-01")
                If Value("REV", "C") = "A" Then
                    Teds &= Pad("LOCATION", 16) & Pad("USERSTR", 8)
                Else
                    Teds &= Pad("LOCATION", 8) & Pad("LOCAUX1", 8) & Pad("LOCAUX2", 8) & Pad("LOCAUX3", 8) & Pad("LOCAUX4", 8) & Pad("USERSTR", 8)
                End If
                Dim k As Integer = If(revC, 44, 40)
                Teds = Teds.Substring(0, k) & H2(CheckByte(Teds, 14, k, k + 2)) & Teds.Substring(k + 2)
        End Select
    End Sub

    ''' <summary>
    ''' The answer to a command (the query after "#" and the address), or Nothing for no answer.
    ''' </summary>
    Public Function Answer(ByVal Cmd As String) As String
        Dim raw() As Integer = Value("RAW", "0").Split(" "c).Where(Function(s) s <> "").Select(AddressOf ParseNum).ToArray()
        If Cmd = "i" Then Return Type & Value("SERIAL", "0000") & Value(If(Type = "1404", "REV", "FIRMWARE"), If(Type = "1404", "C", ""))
        Select Case Type
            Case "1401AT"
                Dim tag As Integer = If(Cmd.Length >= 3, Convert.ToInt32(Cmd.Substring(1, 2), 16), -1)
                If (Cmd(0) = "e"c OrElse Cmd(0) = "s"c) AndAlso Tags.ContainsKey(tag) Then Return Tags(tag)
                If Cmd(0) = "E"c AndAlso Cmd.Length = 7 Then
                    Tags(tag) = Cmd.Substring(3)
                    If tag = 1 Then Address = ChrW(Convert.ToInt32(Cmd.Substring(3), 16))
                    Return "OK"
                End If
                If Cmd(0) = "S"c Then
                    Tags(tag) = Cmd.Substring(3)
                    Return "OK"
                End If
                If Cmd = "m" OrElse Cmd = "c" Then Return String.Join(" ", raw.Take(3).Select(AddressOf H4))
            Case "1402"
                If Cmd = "e" Then Return Teds
                If Cmd.StartsWith("$!") Then
                    Teds = Cmd.Substring(2)
                    Address = Teds(Teds.Length - 38)
                    Return "OK"
                End If
                If Cmd = "m" OrElse Cmd = "c" Then Return String.Join(" ", raw.Take(3).Select(AddressOf H4))
            Case "1403"
                If Cmd = "e" Then Return Teds
                If Cmd.StartsWith("$!") Then
                    Teds = Cmd.Substring(2)
                    Address = Teds(20)
                    Return "OK"
                End If
                If Cmd = "m" Then Return H4(raw(0))
            Case "1401H"
                Dim hasAux As Boolean = (Convert.ToInt32(Teds.Substring(32, 2), 16) And 128) <> 0
                If Cmd = "e" Then Return Teds
                If Cmd = "s" Then Return Ext
                If Cmd.StartsWith("$") AndAlso Cmd.Length = 27 Then
                    Teds = Teds.Substring(0, 10) & Cmd.Substring(1)
                    Return "OK"
                End If
                If Cmd.StartsWith("S") Then
                    Ext = Cmd.Substring(1)
                    Return "OK"
                End If
                If Cmd = "><" Then
                    Teds = Teds.Substring(0, 6) & "0101" & Teds.Substring(10)
                    Return "OK"
                End If
                If Cmd = "m" Then Return H4(raw(0)) & " " & H2(raw(1)) & If(hasAux, " " & H4(raw(2)), "")
                If Cmd.StartsWith("l") AndAlso Cmd.Length = 3 Then
                    Dim first As Integer = 32 * Convert.ToInt32(Cmd.Substring(1), 16)
                    Return String.Concat(Records.Skip(first).Take(32).Select(Function(r) ":" & H4(r(0)) & " " & H2(r(1)) & If(hasAux, " " & H4(r(2)), "")))
                End If
            Case "1404"
                Select Case Cmd
                    Case "v" : Return H2(Num("CHANNELS", 63))
                    Case "e" : Return Teds
                    Case "h00" : Return (Value("FIRMWARE", "0LC05") & "     ").Substring(0, 5) & "000000" & Value("CHIP", "1") & Value("GENERATION", "1") & "00"
                    Case "f" : Return String.Concat({"CALOFSTEMPR", "CALSCLTEMPR", "CALOFSHUMI", "CALSCLHUMI", "AUXOFS1", "AUXSCL1", "AUXOFS2", "AUXSCL2",
                                                     "AUXOFS3", "AUXSCL3", "AUXOFS4", "AUXSCL4"}.Select(Function(k) H2(Num(k, 0)))) & "0000"
                    Case "d" : Return H4(Num("AGE", 0))
                    Case "g89" : Return "OK"
                    Case "G" : Return Pad("SHTID", 12)
                    Case "<<>>"
                        Teds = Teds.Substring(0, 6) & "0000" & Teds.Substring(10)
                        Return "OK"
                End Select
                If Cmd.StartsWith("$!") Then
                    Dim rec As String = Cmd.Substring(2)
                    If rec.StartsWith("00") Then rec = Teds.Substring(14, 2) & rec.Substring(2) ' "00": keep the logging settings
                    Teds = Teds.Substring(0, 14) & rec
                    Address = Teds(Teds.Length - If(Value("REV", "C") = "A", 24, 48) - 11)
                    Return "OK"
                End If
                If Cmd.StartsWith("L") AndAlso Cmd.Length = 5 Then
                    ReadMask = Convert.ToInt32(Cmd.Substring(1, 2), 16)
                    ReadFormat = Convert.ToInt32(Cmd.Substring(3, 2), 16)
                    Return Cmd.Substring(1) & "OK"
                End If
                If Cmd.StartsWith("M") AndAlso Cmd.Length = 3 Then
                    Return String.Concat(Fields(Convert.ToInt32(Cmd.Substring(1), 16), raw.Concat({0, 0, 0, 0, 0, 0}).ToArray(), False).Select(Function(s) s & " "))
                End If
                If Cmd.StartsWith("l") AndAlso Cmd.Length = 5 Then
                    Dim first As Integer = Convert.ToInt32(Cmd.Substring(1), 16)
                    Dim block As String = String.Concat(Records.Skip(first).Take(32).Select(Function(r) String.Concat(Fields(ReadMask, r, True))))
                    If ReadFormat = 2 AndAlso block <> "" Then block = H4(first) & block
                    Return block
                End If
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The 1404 fields of the channels in a mask, in bit order: T 4 hex, H 2 hex, Aux1..4 4 hex;
    ''' with a check byte that brings the sum of all bytes to 0 mod 256.
    ''' </summary>
    Private Function Fields(ByVal Mask As Integer, ByVal r() As Integer, ByVal WithCheck As Boolean) As List(Of String)
        Dim l As New List(Of String)
        For bit As Integer = 0 To 5
            If (Mask And (1 << bit)) <> 0 Then l.Add(If(bit = 1, H2(r(bit)), H4(r(bit))))
        Next
        If WithCheck Then l.Add(H2(CheckByte(String.Concat(l), 0, String.Concat(l).Length, Integer.MaxValue)))
        Return l
    End Function

    ''' <summary>
    ''' The byte that brings the hex bytes of Rec(HexFrom..HexTo) and the character codes from
    ''' TextFrom on to a sum of 0 mod 256.
    ''' </summary>
    Private Shared Function CheckByte(ByVal Rec As String, ByVal HexFrom As Integer, ByVal HexTo As Integer, ByVal TextFrom As Integer) As Integer
        Dim sum As Integer = 0
        For i As Integer = HexFrom To HexTo - 2 Step 2
            sum += Convert.ToInt32(Rec.Substring(i, 2), 16)
        Next
        For i As Integer = TextFrom To Rec.Length - 1
            sum += AscW(Rec(i))
        Next
        Return (256 - sum Mod 256) Mod 256
    End Function

    Private Function Value(ByVal Key As String, ByVal DefaultValue As String) As String
        Return SimBus.Value(F, Key, DefaultValue)
    End Function

    Private Function Num(ByVal Key As String, ByVal DefaultValue As Integer) As Integer
        Return If(F.ContainsKey(Key), ParseNum(F(Key)), DefaultValue)
    End Function

    Private Function Pad(ByVal Key As String, ByVal Len As Integer) As String
        Return (Value(Key, "") & Space(Len)).Substring(0, Len)
    End Function

    ''' <summary>
    ''' A decimal number, or a hex one written 0x...
    ''' </summary>
    Private Shared Function ParseNum(ByVal s As String) As Integer
        If s.StartsWith("0x") Then Return Convert.ToInt32(s.Substring(2), 16)
        Return Integer.Parse(s, Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function H4(ByVal v As Integer) As String
        Return (v And &HFFFF).ToString("X4")
    End Function

    Private Shared Function H2(ByVal v As Integer) As String
        Return (v And &HFF).ToString("X2")
    End Function
End Class

''' <summary>
''' Licence check of TiltView: the lock of this computer, the site licence of the INI file, the
''' licence keys stored in the registry, and the dialog that asks the user for a key.
''' </summary>
Public Class fLicensePC

    Private Const KeyTag As String = "TVK26"       ' closes the text of a 26-character key
    Private Const OwnTag As String = "I"           ' old keys made by IXRARIX
    Private Const ThirdTag As String = "3"         ' old keys made by another programmer
    Private Crc As New clCRC
    Private Scrambler As New clScramble
    Private WithEvents PasteWatcher As TextBoxOnPaste

    ''' <summary>
    ''' True only for a site licence key made for this company and location.
    ''' </summary>
    Public Function CheckLicenseFromIni(ByVal Company As String, ByVal Location As String, ByVal Key As String) As Boolean
        Return Scrambler.DeScramble(Key) = CrcHex(Company.ToUpper & ":" & Location.ToUpper & ":TiltView2026")
    End Function

    ''' <summary>
    ''' The lock of this computer for a product name: 8 hex characters.
    ''' </summary>
    Public Function CalcLock(ByVal Product As String) As String
        Return CrcHex(Environment.MachineName & ":" & Environment.ProcessorCount.ToString & ":" & Product)
    End Function

    ''' <summary>
    ''' True only for a key made for this lock: a new key of 26 characters or an old one of 12.
    ''' NumChan and ProductOptions take what the key allows.
    ''' </summary>
    Public Function IsLicenseValid(ByVal Lock As String, ByVal Key As String, ByRef NumChan As Integer, ByRef ProductOptions As Byte) As Boolean
        If Key Is Nothing Then Return False
        Dim s As String = Scrambler.DeScramble(Key)
        If Key.Length = 26 AndAlso s.Length = 24 Then
            If s.Substring(0, 19) <> KeyText(Lock, s(8), s.Substring(9, 2)) OrElse s.Substring(19) <> KeyTag Then Return False
            If s(8) <> "2"c AndAlso s(8) <> "4"c Then Return False
            NumChan = Integer.Parse(s(8))
            ProductOptions = Byte.Parse(s.Substring(9, 2), Globalization.NumberStyles.AllowHexSpecifier)
            Return True
        ElseIf Key.Length = 12 AndAlso s.Length = 10 AndAlso s.StartsWith(Lock) Then
            If s(8) <> "2"c AndAlso s(8) <> "4"c Then Return False
            If s(9) <> OldCheck(s, OwnTag) AndAlso s(9) <> OldCheck(s, ThirdTag) Then Return False
            NumChan = Integer.Parse(s(8))
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The 26-character key for a lock, a number of channels and the option bits.
    ''' </summary>
    Public Function MakeLicenseKey(ByVal Lock As String, ByVal NumChan As Integer, ByVal Options As Byte) As String
        Return Scrambler.Scramble(KeyText(Lock, NumChan.ToString()(0), Options.ToString("X2")) & KeyTag)
    End Function

    ''' <summary>
    ''' True for an old key made by IXRARIX, False for one of another programmer.
    ''' </summary>
    Public Function IsIxrarixLicense(ByVal Key As String) As Boolean
        Dim s As String = Scrambler.DeScramble(Key)
        Return s.Length = 10 AndAlso s(9) = OldCheck(s, OwnTag)
    End Function

    ''' <summary>
    ''' Shows the lock and asks for a key: the key as XXXX-XXXX-XXXX-XXXX-XXXX-XXXX-XX, or "" on Cancel.
    ''' </summary>
    Public Function PromtLicense(ByVal Lock As String) As String
        TextBox5.Text = Lock.Substring(0, 4)
        TextBox6.Text = Lock.Substring(4, 4)
        For Each tb As TextBox In KeyBoxes()
            tb.Text = ""
        Next
        If ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Join("-", Array.ConvertAll(KeyBoxes(), Function(tb) tb.Text))
    End Function

    Private Function KeyBoxes() As TextBox()
        Return New TextBox() {TextBox1, TextBox2, TextBox3, TextBox4, TextBox7, TextBox8, TextBox9}
    End Function

    Private Function KeyText(ByVal Lock As String, ByVal NumChan As Char, ByVal Options As String) As String
        Dim s As String = Lock & NumChan & Options
        Return s & CrcHex(s & ":TiltView")
    End Function

    Private Function OldCheck(ByVal s As String, ByVal Tag As String) As Char
        Return CrcHex(s.Substring(0, 9) & Tag)(7)
    End Function

    Private Function CrcHex(ByVal s As String) As String
        Return Crc.CalcCRC32(s).ToString("X8")
    End Function

    Private Sub fLicensePC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If PasteWatcher Is Nothing Then PasteWatcher = New TextBoxOnPaste(TextBox1)
        TextBox1.Focus()
    End Sub

    ' A whole key pasted into the first field is spread over all fields.
    Private Sub PasteWatcher_Pasted(ByVal s As String) Handles PasteWatcher.Pasted
        s = s.Replace("-", "").Replace(" ", "").Trim()
        For Each tb As TextBox In KeyBoxes()
            tb.Text = s.Substring(0, Math.Min(tb.MaxLength, s.Length))
            s = s.Substring(tb.Text.Length)
        Next
    End Sub

End Class

Public Class clScramble
    Const CodeString As String = "Xbc6efghijklAnopB1stuvwGyz0r2L45d78O_mqCDUFxHIJK3MN9PQRSTEVWaYZ"
    Public Function Scramble(ByVal s As String) As String
        If s.Length < 6 Then Return ""              'returns an empty string if the string has less than six chars
        Dim ret As String                           'the scramble result
        Dim i As Integer
        Dim x As Integer                            'position of the char s(i) in CodeString
        Dim y As Integer                            'position of the char to be included in the ret string
        Dim p As Integer                            'the "key" that defines the code
        p = Int(CodeString.Length * Rnd())          'random generate the scramble code
        ret = CodeString(p)
        'the first four characters of s are used as a key
        For i = 0 To 3
            x = CodeString.IndexOf(s(i))
            If x = -1 Then Return ""
            y = x + p + i
            y = y Mod CodeString.Length
            ret = ret & CodeString(y)
        Next
        i = Int(CodeString.Length * Rnd())
        ret = ret + CodeString(i)
        For i = 4 To s.Length - 1
            x = CodeString.IndexOf(s(i))
            If x = -1 Then Return ""
            y = x + p + i
            y = y Mod CodeString.Length
            ret = ret & CodeString(y)
        Next
        Return ret
    End Function
    Public Function DeScramble(ByVal s As String) As String
        If s.Length < 8 Then Return ""              'returns an empty string if the string has less than eight chars
        'The first character defines the scramble code
        Dim ret As String                           'the descramble result
        Dim i As Integer
        Dim x As Integer                            'position of the char s(i) in CodeString
        Dim y As Integer                            'position of the char to be included in the ret string
        Dim p As Integer                            'the "key" that defines the code
        x = CodeString.IndexOf(s(0))                'defining the decript code
        If x = -1 Then Return ""
        p = x
        ret = ""
        'the first four characters after the ramdon are used as a key
        For i = 0 To 3
            x = CodeString.IndexOf(s(i + 1))
            If x = -1 Then Return ""
            y = x - p - i
            y = y Mod CodeString.Length
            If y < 0 Then y = y + CodeString.Length
            ret = ret & CodeString(y)
        Next
        For i = 4 To s.Length - 1 - 2
            x = CodeString.IndexOf(s(i + 2))
            If x = -1 Then Return ""
            y = x - p - i
            y = y Mod CodeString.Length
            If y < 0 Then y = y + CodeString.Length
            ret = ret & CodeString(y)
        Next
        Return ret
    End Function
End Class

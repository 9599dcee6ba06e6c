' Polls a chest pressure device every half second and shows four readings as coloured blocks. Each
' timer tick sends the "#0m" query through Bif, splits the 16-character reply into four hex raw
' values, and maps each raw value to a level from 0 to 15. The levels go into the LinMeas fields,
' which the PictureBox paint handler reads to choose each block's colour. Bif must be assigned
' before the form is first activated, because the timer starts then and its first tick calls
' Bif.Query.
Imports System.Threading
Imports System.Globalization

Public Class fChestPressure
    ''' <summary>
    ''' Activated fires on every activation, so this flag makes the timer start only once; Closing
    ''' clears it so that reopening the form starts polling again.
    ''' </summary>
    Dim IsFormInitialised As Boolean = False

    Public Bif As clIXRARIX1400Bif

    'Timer der periodsich neue Chest-Press. abfragt.
    Private WithEvents ChestTimer As New System.Windows.Forms.Timer
    'Aktueller linearisierter Druckwert (ca 0F15)
    Dim x As Integer
    ''' <summary>
    ''' Hold levels 0 to 15 that are shared between the tick and paint handlers; a failed reply sets
    ''' all four to 0, which paints black.
    ''' </summary>
    Dim LinMeas1, LinMeas2, LinMeas3, LinMeas4 As Integer

    Private Sub fChestPressure_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If IsFormInitialised = False Then
            ChestTimer.Interval = 500
            ChestTimer.Start()
            IsFormInitialised = True
        End If
    End Sub

    Private Sub ChestTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChestTimer.Tick
        ' The timer is paused around the query, so the next 500 ms interval counts from the end of
        ' this tick rather than from its start.
        ChestTimer.Stop()
        Dim Result As String = Nothing
        Bif.Query("#0m", Result, 1000)

        Dim Meas1, Meas2, Meas3, Meas4 As Integer
        If ParseChestAnswer(Result, Meas1, Meas2, Meas3, Meas4) Then
            LinMeas1 = LinPressure(Meas1)
            LinMeas2 = LinPressure(Meas2)
            LinMeas3 = LinPressure(Meas3)
            LinMeas4 = LinPressure(Meas4)
        Else
            LinMeas1 = 0
            LinMeas2 = 0
            LinMeas3 = 0
            LinMeas4 = 0
        End If
        ' Invalidate only queues a repaint, and PictureBox1_Paint then draws with the new LinMeas
        ' values.
        PictureBox1.Invalidate()
        ChestTimer.Start()
    End Sub

    Private Sub fChestPressure_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ChestTimer.Stop()
        IsFormInitialised = False
    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim grph As System.Drawing.Graphics = e.Graphics

        ' Using disposes the four brushes on each repaint.
        Using b1 As New SolidBrush(ColorFromPressVal(LinMeas1)), b2 As New SolidBrush(ColorFromPressVal(LinMeas2)),
              b3 As New SolidBrush(ColorFromPressVal(LinMeas3)), b4 As New SolidBrush(ColorFromPressVal(LinMeas4))
            ' The blocks are 55 pixels high and start 55 pixels apart, so they stack directly
            ' without gaps (260, 315, 370, 425).
            grph.FillRectangle(b1, 206, 260, 65, 55)
            grph.FillRectangle(b2, 206, 315, 65, 55)
            grph.FillRectangle(b3, 206, 370, 65, 55)
            grph.FillRectangle(b4, 206, 425, 65, 55)
        End Using

    End Sub

    Private Function ParseChestAnswer(ByVal ans As String, ByRef Meas1 As Integer, ByRef Meas2 As Integer, ByRef Meas3 As Integer, ByRef Meas4 As Integer) As Boolean
        ' A valid reply is exactly four 4-digit hex fields; any other length is rejected before
        ' parsing.
        If ans.Length <> 16 Then
            Return False
        End If

        Try
            Dim hex As String
            hex = ans.Substring(0, 4)
            ' For example, "0064" parses to 100. A non-hex field throws, the Catch returns False
            ' and the tick zeroes all levels.
            Meas1 = Int32.Parse(hex, NumberStyles.AllowHexSpecifier)

            hex = ans.Substring(4, 4)
            Meas2 = Int32.Parse(hex, NumberStyles.AllowHexSpecifier)

            hex = ans.Substring(8, 4)
            Meas3 = Int32.Parse(hex, NumberStyles.AllowHexSpecifier)

            hex = ans.Substring(12, 4)
            Meas4 = Int32.Parse(hex, NumberStyles.AllowHexSpecifier)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the index of the first table entry that raw reaches, so a larger raw value gives a
    ''' smaller level. For example, raw 100 fails 550 through 120 and matches 100, giving 6, while
    ''' raw 600 gives 0.
    ''' </summary>
    Private Function LinPressure(ByVal raw As Integer) As Integer
        ' Entries fall strictly, and the final 0 catches any non-negative raw value, so every
        ' parsed field maps to a level from 0 to 15.
        Dim raw2val() As Integer = New Integer() {550, 450, 280, 200, 150, 120, 100, 80, 60, 48, 41, 39, 35, 32, 30, 0}
        Dim myPressure As Integer
        For myPressure = 0 To 15
            If raw >= raw2val(myPressure) Then
                LinPressure = myPressure
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Blue rises 64 per level and clamps at 255 from level 4 up, while red and green start at
    ''' level 2. For example, level 3 gives (20, 20, 192) and level 15 gives (255, 255, 255) after
    ''' clamping 260.
    ''' </summary>
    Private Function Old3_ColorFromPressVal(ByVal x As Integer) As Color
        If x > 15 Then x = 15

        Dim BlueColor As Integer = 64 * x
        If BlueColor > 255 Then BlueColor = 255

        Dim RedGreenColor As Integer
        If x >= 2 Then
            RedGreenColor = (x - 2) * 20
        Else
            RedGreenColor = 0
        End If
        If RedGreenColor > 255 Then RedGreenColor = 255

        Old3_ColorFromPressVal = Color.FromArgb(RedGreenColor, RedGreenColor, BlueColor)
    End Function


    Private Function Old2_ColorFromPressVal(ByVal x As Integer) As Color
        If x > 15 Then x = 15

        Dim BlueColor As Integer = 64 * x
        If BlueColor > 255 Then BlueColor = 255

        Dim RedGreenColor As Integer
        If x >= 2 Then
            RedGreenColor = (x - 2) * 20
        Else
            RedGreenColor = 0
        End If
        If RedGreenColor > 255 Then RedGreenColor = 255

        Old2_ColorFromPressVal = Color.FromArgb(RedGreenColor, RedGreenColor, BlueColor)
    End Function


    ''' <summary>
    ''' Levels 0 to 15 each have a fixed colour, with 0 as black; any other value matches no case
    ''' and returns the default Color.
    ''' </summary>
    Private Function ColorFromPressVal(ByVal x As Integer) As Color
        Select Case x
            Case 0
                ColorFromPressVal = Color.Black
            Case 1
                ColorFromPressVal = Color.FromArgb(&H0, &H5E, &HBB)
            Case 2
                ColorFromPressVal = Color.FromArgb(&H0, &H76, &HEC)
            Case 3
                ColorFromPressVal = Color.FromArgb(&H46, &HA3, &HFF)
            Case 4
                ColorFromPressVal = Color.FromArgb(&H6F, &HB7, &HFF)
            Case 5
                ColorFromPressVal = Color.FromArgb(&H9F, &HCF, &HFF)
            Case 6
                ColorFromPressVal = Color.FromArgb(&HDD, &HEE, &HFF)
            Case 7
                ColorFromPressVal = Color.FromArgb(&HFF, &HFF, &HFF)
            Case 8
                ColorFromPressVal = Color.FromArgb(&HFF, &HD9, &HC1)
            Case 9
                ColorFromPressVal = Color.FromArgb(&HFF, &HC0, &H9B)
            Case 10
                ColorFromPressVal = Color.FromArgb(&HFF, &HA5, &H69)
            Case 11
                ColorFromPressVal = Color.FromArgb(&HFF, &H83, &H37)
            Case 12
                ColorFromPressVal = Color.FromArgb(&HFF, &H6D, &H15)
            Case 13
                ColorFromPressVal = Color.FromArgb(&HF4, &H5B, &H0)
            Case 14
                ColorFromPressVal = Color.FromArgb(&HD9, &H52, &H0)
            Case 15
                ColorFromPressVal = Color.FromArgb(&HCA, &H4B, &H0)

        End Select
    End Function


End Class

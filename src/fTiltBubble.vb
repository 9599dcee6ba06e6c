Public Class fTiltBubble

    Shared Event ViewPointChanged(ByVal IsViewFromDriverside As Boolean)

    Private mViewFromDriverside As Boolean = True
    ''true if facing front end of wagon

    Private Const BubbleCenterLimit As Single = 1.5
    Private Const BubbleDefaultRadius As Single = 0.55
    Private Const BubbleMinRadius As Single = 0.2
    Private Const DisplayWidth As Single = 4 ' tilt display width would be 4 degrees // should be even
    Private Const FontDefaultScale As Single = 1 / 75
    ''' <summary>
    ''' The averaging loops in UpdateDisplay hard-code 31 and 32.
    ''' </summary>
    Private Const MeanCount As Integer = 32

    Private TiltX As Single = 0.00
    Private TiltY As Single = 0.00
    Private Tempr As Single = 0.00
    Private TiltXstr As String = "0.0"
    Private TiltYstr As String = "0.0"
    Private CenterXstr As String = "0.0"
    Private CenterYstr As String = "0.0"
    Private IsBubbleInside As Boolean = True
    Private BubbleCenter As New PointF(0, 0)
    Private BubbleRadius As Single = BubbleDefaultRadius

    Private f As Single ' scale factor instrument->display 
    Private MeanTiltX(MeanCount - 1) As Single
    Private MeanTiltY(MeanCount - 1) As Single

    Private LevelBorderPen As New Pen(Color.Black, 2)
    Private BlackPen As New Pen(Color.Black)
    Private GrayPen As New Pen(Color.Gray)
    Private GrayBrush As New SolidBrush(Color.Gray)
    Private BlackBrush As New SolidBrush(Color.Black)
    Private BubbleRedBrush As New SolidBrush(Color.OrangeRed)
    Private BubbleGreenBrush As New SolidBrush(Color.YellowGreen)
    Private BubbleBrush As SolidBrush ' assigned by draw
    Private LocFont As Font
    Private AxFont As Font
    Private UsrFont As Font
    Private DigitsFont As Font

    'public vars transferred from parent window when required
    Public SensorIndex As Integer = -1
    Public LocationString As String = "unknown"
    Public LocationVisible As Boolean = True
    Public UserString As String = ""
    Public UserStrVisible As Boolean = True
    Public RoundStyle As String = "0.1"
    Public BigDigitsVisible As Boolean = True
    Public StatusBarVisible As Boolean = True
    Public SensorTypeSerial As String = "unknown"
    Public SensorCalDate As String = "1970-01-01"
    Public CenterX As Single = 0
    Public CenterY As Single = 0
    Public Tolerance As Single = 2.5

    Property IsViewFromDriverside() As Boolean
        Get
            Return mViewFromDriverside
        End Get
        Set(ByVal value As Boolean)
            mViewFromDriverside = value
            If mViewFromDriverside Then
                ' ImageList1 must hold at least two images: index 0 for driverside, index 1 for
                ' the other view.
                PictureBox1.Image = ImageList1.Images(0)
            Else
                PictureBox1.Image = ImageList1.Images(1)
            End If
            Me.Invalidate()
        End Set
    End Property


#Region "form implementation"

    Public Sub UpdateDisplay(ByVal SensorIndex As Integer, _
                            ByVal TiltByX As Single, ByVal TiltByY As Single, ByVal Temperature As Single)

        Dim r, kp As Single ' radial distance of bubble from center

        'set RoundStyle
        If RoundStyle = "1.0" Then
            ' Any RoundStyle not listed falls through to the Else branch and behaves like "0.1".
            TiltX = RoundNearest(TiltByX, 0)
            TiltY = RoundNearest(TiltByY, 0)
            TiltXstr = TiltX.ToString("F0") + "°"
            TiltYstr = TiltY.ToString("F0") + "°"
        ElseIf RoundStyle = "0.5" Then
            ' Rounds to the nearest half. Example: 1.3 becomes 2.6, then 3, then 1.5.
            TiltX = RoundNearest(2 * TiltByX, 0) / 2
            TiltY = RoundNearest(2 * TiltByY, 0) / 2
            TiltXstr = TiltX.ToString("F1") + "°"
            TiltYstr = TiltY.ToString("F1") + "°"
        ElseIf RoundStyle = "0.1" Then
            TiltX = TiltByX
            TiltY = TiltByY
            TiltXstr = TiltX.ToString("F1") + "°"
            TiltYstr = TiltY.ToString("F1") + "°"
        ElseIf RoundStyle = "0.01" Then 'determine mean of 32 readings to eliminate bubble flicker
            Dim j As Integer
            ' The slots start at 0, so until MeanCount readings have arrived the mean is pulled
            ' toward zero.
            For j = 1 To MeanCount - 1 ' shift stack down
                MeanTiltX(j - 1) = MeanTiltX(j)
                MeanTiltY(j - 1) = MeanTiltY(j)
            Next
            MeanTiltX(MeanCount - 1) = TiltByX
            MeanTiltY(MeanCount - 1) = TiltByY

            TiltX = 0 : TiltY = 0 'determine mean from stack 
            For j = 0 To MeanCount - 1
                TiltX += MeanTiltX(j)
                TiltY += MeanTiltY(j)
            Next
            TiltX = RoundNearest(TiltX / MeanCount, 2)
            TiltY = RoundNearest(TiltY / MeanCount, 2) '2 digits resolution
            TiltXstr = TiltX.ToString("F2") + "°"
            TiltYstr = TiltY.ToString("F2") + "°"
        Else
            TiltX = TiltByX
            TiltY = TiltByY
            TiltXstr = TiltX.ToString("F1") + "°"
            TiltYstr = TiltY.ToString("F1") + "°"
        End If

        CenterXstr = CenterX.ToString("F1") 'convert to strings
        CenterYstr = CenterY.ToString("F1")
        ' Reset on every update so the shrink does not compound across readings.
        BubbleRadius = BubbleDefaultRadius

        ' Maps a deviation equal to Tolerance onto 0.45 units. Example: Tolerance 2.5, tilt 2.5
        ' from center gives 2.5*0.45/2.5 = 0.45, which sits on the inside limit.
        kp = 0.45 ' kp is from 1/2 display width (DisplayWidth/2= 4/2)in degree minus bubble radius in units of DisplayWidth

        ' Guards the division below against zero or negative values. This writes back to the
        ' public field, so the status bar shows 0.1.
        If Tolerance < 0.1 Then Tolerance = 0.1

        BubbleCenter.X = ((TiltX - CenterX) * kp) / Tolerance 'scaling and expanding based on tolerance
        BubbleCenter.Y = ((TiltY - CenterY) * kp) / Tolerance ' scaling in units of DisplayWidth
        r = Math.Sqrt((BubbleCenter.X ^ 2) + (BubbleCenter.Y ^ 2)) 'bubble distance to center


        ' The 0.01 margin keeps the bubble green slightly beyond tolerance. With Tolerance 2.5, a
        ' deviation of 2.56 gives r 0.4608, which is above 0.46, so the bubble turns red.
        If (r > (kp + 0.01)) Then   'check if bubble center is inside of level border
            IsBubbleInside = False
        Else
            IsBubbleInside = True
        End If


        ' Shrinks the bubble in proportion once it passes 1.5 units. Example: r 3 gives 0.55*1.5/3
        ' = 0.275. The 0.2 floor is reached at r 4.125.
        If r > BubbleCenterLimit Then  'bubble edge outside ?
            BubbleRadius *= (BubbleCenterLimit / r) 'decrement according to bubble outside position
        End If

        'clamp bubble center over inner level border (BubbleCenterLimit)
        If BubbleRadius < BubbleMinRadius Then BubbleRadius = BubbleMinRadius
        ' X and Y are clamped separately, so a diagonal reading can sit at (1.5, 1.5), which is
        ' about 2.12 units from center.
        If BubbleCenter.X > BubbleCenterLimit Then
            BubbleCenter.X = BubbleCenterLimit
        ElseIf BubbleCenter.X < -BubbleCenterLimit Then
            BubbleCenter.X = -BubbleCenterLimit
        End If

        If BubbleCenter.Y > BubbleCenterLimit Then
            BubbleCenter.Y = BubbleCenterLimit
        ElseIf BubbleCenter.Y < -BubbleCenterLimit Then
            BubbleCenter.Y = -BubbleCenterLimit
        End If

        'update status line
        Tempr = Temperature
        ' The bar follows StatusBarVisible, which Paint and Resize also read for their height.
        If StatusBarVisible Then
            StatusBar1.Visible = True
            StatusBar1.Panels(0).Text = Tempr.ToString("F1") + "°C"
            StatusBar1.Panels(1).Text = SensorCalDate
            StatusBar1.Panels(2).Text = Tolerance.ToString("F1") + "°"
            StatusBar1.Panels(3).Text = SensorTypeSerial
        Else
            StatusBar1.Visible = False
        End If

        Me.Invalidate()

    End Sub


    Private Sub TiltBubble_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim g As Graphics = e.Graphics
        Dim w, h, x, y, r As Single
        Dim p As New Point
        Dim q As New PointF
        Dim sz As New SizeF

        'set center origin location
        w = ClientSize.Width / 2
        If StatusBarVisible Then
            h = (ClientSize.Height - StatusBar1.Height) / 2 ' plane origin location
        Else
            h = ClientSize.Height / 2
        End If

        'account for UserStr after location string and to digits string(s)
        Text = " "
        If UserStrVisible Then
            Text = UserString + " - "
            ' The user string is placed below the location line's height even when the location is
            ' hidden.
            sz = g.MeasureString(LocationString, LocFont)
            g.DrawString(UserString, UsrFont, GrayBrush, 5, 5 + sz.Height + 1)
        End If

        Text = Text + LocationString
        If LocationVisible Then g.DrawString(LocationString, LocFont, BlackBrush, 5, 3)

        If BigDigitsVisible Then
            Dim siz As SizeF 'temp
            ''get the size of the biggest string (normally always X: and Y: strings)
            If RoundStyle = "0.01" Then 'display aligned digits
                siz = g.MeasureString("X:-55,55°", DigitsFont)
            Else
                siz = g.MeasureString("X:-55,5°", DigitsFont)
            End If

            sz = g.MeasureString(TiltXstr, DigitsFont)
            q.X = ClientSize.Width - sz.Width - 3   ' X tilt digits 
            q.Y = 3
            g.DrawString(TiltXstr, DigitsFont, BlackBrush, q)
            ' siz is the widest expected string, so the "X:" and "Y:" labels line up in one column
            ' while the values are right-aligned.
            q.X = ClientSize.Width - siz.Width - 3
            g.DrawString("X:", DigitsFont, GrayBrush, q)
            q.Y = q.Y + (sz.Height + 0) ' line spacing
            sz = g.MeasureString(TiltYstr, DigitsFont)
            q.X = ClientSize.Width - sz.Width - 3   ' Y tilt digits 
            g.DrawString(TiltYstr, DigitsFont, BlackBrush, q)
            q.X = ClientSize.Width - siz.Width - 3
            g.DrawString("Y:", DigitsFont, GrayBrush, q)
        Else
            ' Without big digits, the values go into the caption instead.
            Text = Text + " (" + TiltXstr + " " + TiltYstr + ")"

        End If

        'draw crossing diameters
        y = -1.1 * f : x = 0
        ' The cross extends 1.1 units, just past the border circle of radius 1.0.
        g.DrawLine(GrayPen, w + y, h + x, w - y, h + x) ' plus sign for center cross
        g.DrawLine(GrayPen, w + x, h + y, w + x, h - y)

        'draw measurement number center
        sz = g.MeasureString(CenterYstr, AxFont)
        g.DrawString(CenterYstr, AxFont, GrayBrush, w - (sz.Width / 2), h + 1.15 * f)

        sz = g.MeasureString(CenterXstr, AxFont)
        If mViewFromDriverside Then
            ' The 32 is the PictureBox width and 16 is half its height, which centres the icon on
            ' the horizontal axis beside the number.
            p.X = w - 1.15 * f - 32
            q.X = w + 1.15 * f
        Else
            p.X = w + 1.15 * f
            q.X = w - 1.15 * f - sz.Width
        End If

        p.Y = h - 16
        q.Y = h - sz.Height / 2
        PictureBox1.Location = p
        g.DrawString(CenterXstr, AxFont, GrayBrush, q)


        ' draw level border
        r = 1.0 * f
        g.DrawEllipse(LevelBorderPen, w - r, h - r, (2 * r), (2 * r))

        ' draw bubble 
        If IsBubbleInside Then
            BubbleBrush = BubbleGreenBrush
        Else
            BubbleBrush = BubbleRedBrush

        End If

        ' Tilt X moves the bubble vertically and tilt Y moves it horizontally. The other viewpoint
        ' mirrors both axes.
        If mViewFromDriverside Then
            x = w + (f * BubbleCenter.Y)
            y = h - (f * BubbleCenter.X) 'double as tiltY goes in negative y-dir
        Else
            x = w - (f * BubbleCenter.Y)
            y = h + (f * BubbleCenter.X) 'double as tiltY goes in negative y-dir

        End If

        r = BubbleRadius * f
        g.FillEllipse(BubbleBrush, x - r, y - r, (2 * r), (2 * r)) ' Bubble fill 
        g.DrawEllipse(BlackPen, x - r, y - r, (2 * r), (2 * r)) ' Bubble border 

    End Sub


    ''' <summary>
    ''' Rounds half away from zero to the given number of digits. Example: 0.125 with 2 digits gives
    ''' 12.5, then 13, then 0.13. Digits must be 0 to 9: a negative value parses an empty string,
    ''' and 10 or more overflows Int32.
    ''' </summary>
    Private Function RoundNearest(ByVal x As Double, ByVal digits As Integer) As Double

        Dim RStr As String = "1000000000000000"
        Dim tval As Integer

        tval = Int32.Parse(RStr.Substring(0, digits + 1)) 'integer of tenth or hundreth rounding power

        x = x * tval
        If x >= 0.0 Then
            x = Fix(x + 0.5)
        Else
            x = Fix(x - 0.5)
        End If
        RoundNearest = x / tval

    End Function

    Private Sub fTiltBubble_Resize(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles MyBase.Resize
        ''fix to digital line size
        'full screen is 240x295
        If StatusBarVisible Then
            ' Keeps the client area square, plus the status bar when shown. The nested Resize that
            ' setting Height triggers finds the height already correct.
            Me.Height = ClientSize.Width + (Me.Height - ClientSize.Height) + StatusBar1.Height
        Else
            Me.Height = ClientSize.Width + (Me.Height - ClientSize.Height)
        End If

        'adjust display and set fonts
        f = Me.Width / DisplayWidth

        ' f is a quarter of the window width. Example: width 300 gives f 75, so sizes equal their
        ' nominal points.
        ' The fonts of the previous size are released before they are replaced.
        If LocFont IsNot Nothing Then LocFont.Dispose()
        If DigitsFont IsNot Nothing Then DigitsFont.Dispose()
        If AxFont IsNot Nothing Then AxFont.Dispose()
        If UsrFont IsNot Nothing Then UsrFont.Dispose()
        LocFont = New Font("MS SansSerif", 18 * f * FontDefaultScale, FontStyle.Bold Or FontStyle.Underline)
        DigitsFont = New Font("MsSansSerif", 18 * f * FontDefaultScale, FontStyle.Regular)
        AxFont = New Font("mssansserif", 12 * f * FontDefaultScale, FontStyle.Regular)
        UsrFont = New Font("MsSansSerif", 15 * f * FontDefaultScale, FontStyle.Regular)
        Me.Invalidate()

    End Sub

    ''' <summary>
    ''' Only raises the shared event with the inverted view. Nothing here changes
    ''' mViewFromDriverside, so a handler must set IsViewFromDriverside on each window for the view
    ''' to flip.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        RaiseEvent ViewPointChanged(Not mViewFromDriverside)

    End Sub

#End Region

End Class

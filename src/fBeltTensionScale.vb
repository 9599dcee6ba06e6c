' Shows a belt tension reading as a horizontal tolerance scale with a colored triangle marker and
' large digits, drawn onto the form by its Paint handler. The form has two modes. In Setup the
' user picks a load cell and a setpoint from combo boxes and confirms with the button. In Measure
' the same button starts zeroing. The caller passes raw microvolt readings to UpdateDisplay, which
' converts them, tracks the zero state and invalidates the display rectangle so DrawTensionScale
' repaints it; ResizeTensionScale lays out the bands, controls and fonts and sets IsVisible, so
' nothing is drawn before it runs.
Option Explicit On
Option Strict On

Partial Public Class fBeltTensionScale
  ''' <summary>
  ''' NotZeroed until the button is pressed in Measure mode, Zeroing while UpdateDisplay averages
  ''' five readings, then Zeroed.
  ''' </summary>
  Enum eZeroStatus
    NotZeroed = 0
    Zeroing = 1
    Zeroed = 2
  End Enum

  ''' <summary>
  ''' Field initializers run before InitializeComponent in Sub New, so NewAll binds these control
  ''' fields again; assigning a WithEvents field re-hooks the Handles methods below to the new
  ''' control.
  ''' </summary>
  Dim WithEvents ZeroButton As Button = Button1
  Dim ZeroStatus As eZeroStatus
  ''' <summary>
  ''' Readings gathered so far while zeroing; the Zero button resets it to 0.
  ''' </summary>
  Dim ZeroMeasuresCount As Integer
  ''' <summary>
  ''' Running sum of readings while zeroing, then their average in newtons, which is subtracted from
  ''' every later reading.
  ''' </summary>
  Dim ZeroComp As Single = 0.0
  ''' <summary>
  ''' Flips on each Measure-mode paint while not zeroed, so the location name and "not zeroed"
  ''' alternate at the update rate.
  ''' </summary>
  Dim LocDispToggleFlag As Boolean = False
  Dim WithEvents LoadCellCombo As ComboBox = ComboBox1
  Dim CenterCombo As ComboBox = ComboBox2
  Dim LoadCellLabel As Label = Label1
  Dim SelCenterLabel As Label = Label2
  Dim LoadCells As clLoadCellList
  ''' <summary>
  ''' Divisor from microvolts to newtons: a sensitivity in mV/kN equals µV/N, so a microvolt reading
  ''' divided by it gives newtons. It stays 0 until a load cell is confirmed or the
  ''' fixed-sensitivity constructor sets it.
  ''' </summary>
  Dim LoadCellSens As Double = 0
  Enum eDisplayMode
    Setup = 0
    Measure = 1
  End Enum
  Dim mDisplayMode As eDisplayMode
  Dim IsVisible As Boolean = False
  ''' <summary>
  ''' Deviation of the zeroed tension from CenterTension, clamped to plus or minus twice the
  ''' tolerance; it positions the triangle.
  ''' </summary>
  Dim TriDevi As Single = 0
  Dim CenterTension As Integer = 50
  Dim TensionStr As String = "--"
  ''' <summary>
  ''' Axis labels for the left end of the left band (center minus two tolerances), the left and
  ''' middle of the central band, and the left edge of the right band; the chosen setpoint fills
  ''' them in.
  ''' </summary>
  Dim ScaleStr0 As String = "00"
  Dim ScaleStr1 As String = "00"
  Dim ScaleStr2 As String = "00"
  Dim ScaleStr3 As String = "00"
  ''' <summary>
  ''' Pixel width of one division of the central band, 15 or 30 depending on display width; the
  ''' central band spans 10 divisions.
  ''' </summary>
  Dim f As Single
  Dim DisplayRect As Rectangle
  Dim MyParent As Control
  Dim BlackPen As New Pen(Color.Black)
  Dim GrayPen As New Pen(Color.Gray)
  Dim GrayBrush As New SolidBrush(Color.Gray)
  Dim LightGrayBrush As New SolidBrush(Color.LightGray)
  Dim BlackBrush As New SolidBrush(Color.Black)
  Dim RedBrush As New SolidBrush(Color.OrangeRed)
  Dim GreenBrush As New SolidBrush(Color.LimeGreen)
  Dim TriBrush As SolidBrush = GrayBrush
  Dim ScaleRectL As Rectangle
  Dim ScaleRectM As Rectangle
  Dim ScaleRectR As Rectangle
  ''' <summary>
  ''' The tip (index 0) sits on the bottom edge of the scale, and the two base corners sit 10 pixels
  ''' either side, half a bar height above the scale.
  ''' </summary>
  Dim TriCorners(2) As Point
  Dim LocFont As Drawing.Font
  Dim AxFont As Drawing.Font
  Dim DigitsFont As Drawing.Font
  Public SensorIndex As Integer = -1
  Public LocationString As String = "unknown"
  Public BigDigitsVisible As Boolean = True

  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

  Private Property DisplayMode As eDisplayMode
    Get
      Return mDisplayMode
    End Get
    Set(value As eDisplayMode)
      mDisplayMode = value
      ' Compared as 0, which is eDisplayMode.Setup: Setup shows the selectors and the button
      ' confirms the choice; Measure hides them and the button starts zeroing.
      If value = 0 Then
        LoadCellCombo.Visible = True
        LoadCellLabel.Visible = True
        CenterCombo.Visible = True
        SelCenterLabel.Visible = True
        ZeroButton.Text = "Selection OK"
      Else
        LoadCellCombo.Visible = False
        LoadCellLabel.Visible = False
        CenterCombo.Visible = False
        SelCenterLabel.Visible = False
        ZeroButton.Text = "Zero"
      End If
    End Set
  End Property

  Public Sub New(ByVal MyParent As Control, ByVal LoadCells As clLoadCellList)
    'used for tilt alignment
    'displays both center tension and tolerance

    Me.New()

    ' Rebinds the control fields and runs a first layout before the combos are filled.
    NewAll()

    SelCenterLabel.Text = "Range"
    LoadCellLabel.Text = "Select Load Cell"

    ' Index 0 is "none", so each load cell sits one above its list index; the handlers subtract 1.
    LoadCellCombo.Items.Add("none")

    Dim i, n As Integer

    If LoadCells IsNot Nothing Then
      n = LoadCells.Count
      For i = 1 To n
        LoadCellCombo.Items.Add(LoadCells(i - 1).Name)
      Next
    End If

    ' This raises SelectedIndexChanged before Me.LoadCells is assigned; the handler reads
    ' LoadCells only for indices above 0, so the list is not touched here.
    LoadCellCombo.SelectedIndex = 0

    Me.LoadCells = LoadCells

    n = LoadCells.Setpoints.Length - 1
    For i = 0 To n
      CenterCombo.Items.Add(LoadCells.Setpoints(i).Center.ToString())
    Next

    CenterCombo.SelectedIndex = 0

    ' Starts in Setup; the setpoint and sensitivity take effect only when the button is clicked.
    DisplayMode = eDisplayMode.Setup

  End Sub

  Public Sub New(ByVal MyParent As Control, ByVal FixedSens_mVperkN As Double)
    'used for tension meters
    'has FIXED sensitivity, no need to install load cells in list
    'displays only center tension with reference tolerance

    Me.New()

    NewAll()

    ' Without a load cell list, the tolerance falls back to 5, CenterTension stays 50 and the axis
    ' labels keep their "00" start values.
    LoadCellSens = FixedSens_mVperkN
    LoadCells = Nothing

    DisplayMode = eDisplayMode.Measure
  End Sub

  Private Sub NewAll()
    ZeroStatus = eZeroStatus.NotZeroed
    Me.Text = LocationString
    ZeroButton = Button1
    LoadCellCombo = ComboBox1
    CenterCombo = ComboBox2
    LoadCellLabel = Label1
    SelCenterLabel = Label2
    ResizeTensionScale(New Rectangle(0, 0, Me.Width, Me.Height), 1)
  End Sub

  Public Overloads Sub Dispose()
    MyBase.Dispose()
  End Sub


  Public Sub UpdateDisplay(ByVal SensorIndex As Integer, ByVal TensionMicroVolts As Double)
    ' Example: 1200 µV at a sensitivity of 20 gives 60 N.
    Dim tensionm As Single = CSng(TensionMicroVolts / LoadCellSens)
    ' Tolerance of the setpoint selected in CenterCombo, or 5 without a list; DrawTensionScale
    ' uses the same value to scale the marker.
    Dim SetPointTolerance As Single = If(LoadCells Is Nothing, 5, LoadCells.Setpoints(CenterCombo.SelectedIndex).Tolerance)

    Select Case ZeroStatus
      Case eZeroStatus.Zeroed
        tensionm = tensionm - ZeroComp

        TensionStr = tensionm.ToString("F0")

        ' With CenterTension 50 and tolerance 5: 57 N gives 7, drawn red; 63 N gives 13, clamped
        ' to 10, so the marker stops at the right end; 46 N gives -4, drawn green.
        TriDevi = tensionm - CenterTension

        If TriDevi > (2 * SetPointTolerance) Then TriDevi = 2 * SetPointTolerance
        If TriDevi < (-2 * SetPointTolerance) Then TriDevi = -2 * SetPointTolerance

        If Math.Abs(TriDevi) <= SetPointTolerance Then
          TriBrush = GreenBrush
        Else
          TriBrush = RedBrush
        End If

      Case eZeroStatus.NotZeroed
        ' Parks the gray marker at the left end of the scale.
        TriDevi = -2 * SetPointTolerance
        TensionStr = "--"
        TriBrush = GrayBrush
      Case eZeroStatus.Zeroing
        ZeroMeasuresCount += 1
        ' Averages five raw readings by adding the fifth and dividing the sum by 5; for example,
        ' readings of 2, 2, 3, 3 and 0 give a ZeroComp of 2.
        If ZeroMeasuresCount = 5 Then
          ZeroComp += tensionm
          ZeroComp /= 5.0!
          ZeroStatus = eZeroStatus.Zeroed
        Else
          ZeroComp += tensionm
        End If
        TriBrush = GrayBrush
        TriDevi = 0
        TensionStr = "=="
    End Select

    'to update measured tension
    Invalidate(DisplayRect)
  End Sub


  ''' <summary>
  ''' Only hides the controls; with IsVisible False, DrawTensionScale draws nothing until
  ''' ResizeTensionScale sets it again.
  ''' </summary>
  Public Sub HideAll()
    ZeroButton.Visible = False
    CenterCombo.Visible = False
    LoadCellCombo.Visible = False
    LoadCellLabel.Visible = False
    SelCenterLabel.Visible = False
    IsVisible = False
  End Sub


  Public Sub DrawTensionScale(ByVal g As Graphics)


    Dim LocStrSize As New SizeF
    Dim SizeOfStr As New SizeF
    Dim i As Integer
    Dim SetPointTolerance As Single = If(LoadCells Is Nothing, 5, LoadCells.Setpoints(CenterCombo.SelectedIndex).Tolerance)

    If IsVisible = False Then Exit Sub

    If DisplayMode = eDisplayMode.Measure Then
      LocStrSize = g.MeasureString(LocationString, LocFont)

      ' Places the location text so its bottom lines up with the bottom of the Zero button.
      Dim Locy As Integer = CInt(ZeroButton.Top + ZeroButton.Height - LocStrSize.Height)

      'draw location string:
      Select Case ZeroStatus
        Case eZeroStatus.NotZeroed
          If LocDispToggleFlag Then
            g.DrawString(LocationString, LocFont, BlackBrush, 5.0!, Locy)
          Else
            g.DrawString("not zeroed", LocFont, RedBrush, 5.0!, Locy)
          End If
          LocDispToggleFlag = Not LocDispToggleFlag 'toggle
        Case eZeroStatus.Zeroed
          g.DrawString(LocationString, LocFont, BlackBrush, 5.0!, Locy)
        Case eZeroStatus.Zeroing
          g.DrawString("zeroing...", LocFont, GreenBrush, 5.0!, Locy)
      End Select

      'draw scale:
      g.FillRectangle(LightGrayBrush, ScaleRectL)
      g.DrawRectangle(BlackPen, ScaleRectL)

      g.DrawRectangle(BlackPen, ScaleRectM)

      g.FillRectangle(LightGrayBrush, ScaleRectR)
      g.DrawRectangle(BlackPen, ScaleRectR)

      ' Eleven lines, f pixels apart, split the central band into 10 divisions; each division is
      ' one fifth of a tolerance, since the band runs from center minus one tolerance to center
      ' plus one.
      For i = 0 To 10
        g.DrawLine(BlackPen, ScaleRectM.Left + CInt(i * f), ScaleRectM.Top, ScaleRectM.Left + CInt(i * f), ScaleRectM.Bottom)
      Next

      'draw scale axes values:
      SizeOfStr = g.MeasureString("55", AxFont)

      g.DrawString(ScaleStr0, AxFont, GrayBrush, CSng(ScaleRectL.Left - SizeOfStr.Width / 2), ScaleRectL.Bottom + 3)
      g.DrawString(ScaleStr1, AxFont, GrayBrush, CSng(ScaleRectM.Left - SizeOfStr.Width / 2), ScaleRectM.Bottom + 3)
      ' 5 * f is the middle of the central band, where CenterTension sits.
      g.DrawString(ScaleStr2, AxFont, GrayBrush, CSng(ScaleRectM.Left + 5 * f - SizeOfStr.Width / 2), ScaleRectM.Bottom + 3)
      g.DrawString(ScaleStr3, AxFont, GrayBrush, CSng(ScaleRectR.Left - SizeOfStr.Width / 2), ScaleRectR.Bottom + 3)
      g.DrawString(" N", AxFont, GrayBrush, CSng(ScaleRectR.Right - SizeOfStr.Width / 2), ScaleRectR.Bottom + 3)

      'draw tolerance triangle:
      TriCorners(0).X = ScaleRectM.Left + CInt((SetPointTolerance + TriDevi) * 5! / SetPointTolerance * f)
      ' Tip X maps TriDevi at 5 * f pixels per tolerance from the left of the central band, so -2
      ' tolerances reaches the left end of the scale, 0 the center and +2 the right end; e.g.
      ' tolerance 5, TriDevi 2.5 and f 15 give Left + 112.
      TriCorners(1).X = ScaleRectM.Left + CInt((SetPointTolerance + TriDevi) * 5! / SetPointTolerance * f) + 10
      TriCorners(2).X = ScaleRectM.Left + CInt((SetPointTolerance + TriDevi) * 5! / SetPointTolerance * f) - 10

      g.FillPolygon(TriBrush, TriCorners)

      ' draw current tension
      If BigDigitsVisible Then
        SizeOfStr = g.MeasureString(TensionStr, DigitsFont)
        ' Centers the digits over the tip, just above the triangle's base.
        g.DrawString(TensionStr, DigitsFont, BlackBrush, TriCorners(0).X - SizeOfStr.Width / 2, TriCorners(1).Y - SizeOfStr.Height - 2.0!)
      End If

    ElseIf DisplayMode = eDisplayMode.Setup Then
      LocStrSize = g.MeasureString(LocationString, LocFont)

      g.DrawString(LocationString, LocFont, BlackBrush, 5.0!, ZeroButton.Top + ZeroButton.Height - LocStrSize.Height)
    End If

    'draw bottom separator line
    g.DrawLine(GrayPen, DisplayRect.Left, DisplayRect.Bottom, DisplayRect.Right, DisplayRect.Bottom)

  End Sub

  ''' <summary>
  ''' Rounds x to the given number of decimals, half away from zero. The multiplier, 10^digits, is
  ''' the first digits+1 characters of powers; e.g. -1.26 with 1 digit becomes -12.6, then
  ''' Fix(-13.1) = -13, so the result is -1.3. digits must be 0 to 9, since 10^10 does not fit an
  ''' Integer and Integer.Parse then throws.
  ''' </summary>
  Private Function RoundNearest(ByVal x As Double, ByVal digits As Integer) As Double

    Dim powers As String = "1000000000000000"
    Dim multiplier As Integer = Integer.Parse(powers.Substring(0, digits + 1))
    x = x * multiplier
    If x >= 0 Then x = Fix(x + 0.5) Else x = Fix(x - 0.5)
    Return x / multiplier

  End Function

  Public Sub ResizeTensionScale(ByVal r As Rectangle, ByVal NumSensors As Integer)

    DisplayRect = r

    Dim LocFactor As Single 'dimension ratio for fonts and digits
    Dim HorzFactor As Integer
    Dim CenterX As Integer = DisplayRect.Width \ 2
    Dim Buttonx As Integer = DisplayRect.Right - 15
    Dim VertFac As Integer

    ' Wide displays double every pixel size, while LocFactor halves, so AxFactor stays 0.07 * 15 =
    ' 1.05 in both cases and the fonts stay at 18.9, 16.8 and 12.6 points.
    If DisplayRect.Width > 360 Then
      LocFactor = 0.5
      HorzFactor = 2
    Else
      LocFactor = 1.0
      HorzFactor = 1
    End If

    f = 15 * HorzFactor
    Dim AxFactor As Single = 0.07! * f * LocFactor
    Dim hThick As Integer = 30 * HorzFactor
    Dim VertPos As Integer = 140 * HorzFactor

    Dim ScaleSem As Single = 5.0! ' is half scale full size in Newton, half scale range = 5 * sem

    TriCorners(0).Y = DisplayRect.Top + VertPos + hThick
    TriCorners(1).Y = DisplayRect.Top + VertPos - hThick \ 2
    TriCorners(2).Y = DisplayRect.Top + VertPos - hThick \ 2

    ' The left band spans CenterX - 10f to -5f, the central band -5f to +5f and the right band +5f
    ' to +10f, so the scale is 20f wide: 300 pixels, or 600 on wide displays. CenterX is half the
    ' rectangle width, counted from x 0.
    ScaleRectL = New Rectangle(CenterX - CInt(f * 2 * ScaleSem), DisplayRect.Top + VertPos, CInt(ScaleSem * f), hThick)
    ScaleRectM = New Rectangle(CenterX - CInt(f * ScaleSem), DisplayRect.Top + VertPos, CInt(2 * ScaleSem * f), hThick)
    ScaleRectR = New Rectangle(CenterX + CInt(f * ScaleSem), DisplayRect.Top + VertPos, CInt(ScaleSem * f), hThick)

    LoadCellCombo.Location = New Point(10 * HorzFactor, DisplayRect.Top + VertPos)
    LoadCellCombo.Size = New Size(170 * HorzFactor, hThick)
    LoadCellLabel.Location = New Point(LoadCellCombo.Location.X, LoadCellCombo.Location.Y - hThick)
    LoadCellLabel.Size = LoadCellCombo.Size
    CenterCombo.Size = New Size(60 * HorzFactor, hThick)
    CenterCombo.Location = New Point(Buttonx - CenterCombo.Width, DisplayRect.Top + VertPos)
    SelCenterLabel.Location = New Point(CenterCombo.Location.X, CenterCombo.Location.Y - hThick)
    SelCenterLabel.Size = CenterCombo.Size

    ' The fonts of the previous size are released before they are replaced.
    If LocFont IsNot Nothing Then LocFont.Dispose()
    If DigitsFont IsNot Nothing Then DigitsFont.Dispose()
    If AxFont IsNot Nothing Then AxFont.Dispose()
    LocFont = New Drawing.Font("MS SansSerif", CSng(18.0! * AxFactor), FontStyle.Bold)
    DigitsFont = New Drawing.Font("MsSansSerif", CSng(16.0! * AxFactor), FontStyle.Regular)
    AxFont = New Drawing.Font("mssansserif", CSng(12.0! * AxFactor), FontStyle.Regular)

    VertFac = 10 * HorzFactor

    ' The button keeps a fixed 120 by 30 size at both scales and is right-aligned 15 pixels inside
    ' the display.
    ZeroButton.Size = New Size(120, 30)
    ZeroButton.Location = New Point(Buttonx - ZeroButton.Width, DisplayRect.Top + VertFac + 2)

    IsVisible = True

    ZeroButton.Visible = True

    If DisplayMode = eDisplayMode.Setup Then
      CenterCombo.Visible = True
      LoadCellCombo.Visible = True
      ' Orange marks the load cell selector until its selection changes; the SelectedIndexChanged
      ' handler resets it to white.
      LoadCellCombo.BackColor = Color.OrangeRed
      LoadCellLabel.Visible = True
      SelCenterLabel.Visible = True
    End If

  End Sub

  ''' <summary>
  ''' In Setup, applies the chosen setpoint to the center and axis labels even with "none" selected,
  ''' but switches to Measure only for a real load cell whose sensitivity exceeds 0.1 in magnitude;
  ''' otherwise the form stays in Setup. In Measure, the click restarts averaging over the next five
  ''' readings.
  ''' </summary>
  Private Sub ZeroButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZeroButton.Click
    If DisplayMode = eDisplayMode.Measure Then
      ZeroStatus = eZeroStatus.Zeroing
      ZeroMeasuresCount = 0
      ZeroComp = 0.0!
    Else
      Dim StpIndex As Integer = CenterCombo.SelectedIndex
      With LoadCells
        CenterTension = .Setpoints(StpIndex).Center
        ScaleStr0 = (.Setpoints(StpIndex).Center - 2 * .Setpoints(StpIndex).Tolerance).ToString
        ScaleStr1 = (.Setpoints(StpIndex).Center - .Setpoints(StpIndex).Tolerance).ToString
        ScaleStr2 = .Setpoints(StpIndex).Center.ToString
        ScaleStr3 = (.Setpoints(StpIndex).Center + .Setpoints(StpIndex).Tolerance).ToString
      End With
      If LoadCellCombo.SelectedIndex > 0 Then
        LoadCellSens = LoadCells(LoadCellCombo.SelectedIndex - 1).Sensitivity
        If Math.Abs(LoadCellSens) > 0.1 Then
          DisplayMode = eDisplayMode.Measure
        End If
      End If
    End If
  End Sub


  Private Sub LoadCellCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadCellCombo.SelectedIndexChanged

    LoadCellCombo.BackColor = Color.White
    LoadCellCombo.Refresh()

    ' Only a real load cell renames the display; choosing "none" keeps the previous name.
    If Me.LoadCellCombo.SelectedIndex > 0 Then
      LocationString = LoadCells(Me.LoadCellCombo.SelectedIndex - 1).Name
      Text = LocationString
    End If
  End Sub

  ''' <summary>
  ''' Repaints triggered by Invalidate in UpdateDisplay end up here.
  ''' </summary>
  Private Sub fBeltTensionScale_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
    DrawTensionScale(e.Graphics)
  End Sub

End Class

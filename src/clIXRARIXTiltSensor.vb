''' <summary>
''' Base for bus tilt sensors: it holds the tilt configuration (centre X/Y and level tolerance) and
''' declares the measuring and raw-read operations that derived classes implement, which report
''' results through TiltMeasured.
''' </summary>
Public MustInherit Class clIXRARIXTiltSensor
    Inherits clIXRARIX1400Sensor

    Public Structure tTiltTeds
        Public CenterX As Single
        Public CenterY As Single
        Public LevelTol As Single
    End Structure

    Public TiltTeds As tTiltTeds

    Public Event TiltMeasured(ByVal SensorIndex As Integer, ByVal TiltByX As Single, ByVal TiltByY As Single, ByVal Temperature As Single)
    Public MustOverride Sub BeginTiltMeasurement()
    Public MustOverride Sub TiltMeasurement(ByRef TiltByX As Single, ByRef TiltByY As Single, ByRef Temperature As Single)
    Public MustOverride Sub TiltMeasurement(ByRef TiltByX As Single, ByRef TiltByY As Single, ByRef Temperature As Single, ByVal IgnoreMountInfo As Boolean)
    Public MustOverride Sub ReadRawvalues(ByRef RawTiltA As Integer, ByRef RawTiltB As Integer, ByRef RawTemperature As Integer)
    Public MustOverride Function CheckHeadOverMount(ByVal MountStr As String) As Boolean
    Public Sub New(MyAdr As Char, BusInterface As clIXRARIX1400Bif)
        MyBase.New(MyAdr, BusInterface)
    End Sub
    ''' <summary>
    ''' Visual Basic lets only the declaring class raise TiltMeasured, so derived classes call this
    ''' to report a sensor index, both tilts and temperature.
    ''' </summary>
    Protected Sub RaiseTiltMeasuredEvent(ByVal SensorIndex As Integer, ByVal TiltByX As Single, ByVal TiltByY As Single, ByVal Temperature As Single)
        RaiseEvent TiltMeasured(SensorIndex, TiltByX, TiltByY, Temperature)
    End Sub
End Class

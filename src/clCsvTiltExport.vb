' Writes tilt readings to a semicolon-separated file named after the location, one row per Update
' call, with seconds elapsed since construction. The header line is left open; each Update begins
' a new line, and Close ends the last row before closing the file.
Imports System.Math

Public Class clCsvTiltExport

    Public SensorIndex As Integer = 0
    Private CsvFile As IO.StreamWriter
    Private CsvStartTime As DateTime

    Public Sub New(DirName As String, Location As String)
        ' Create directory if necessary
        IO.Directory.CreateDirectory(DirName)

        CsvFile = New IO.StreamWriter(IO.Path.Combine(DirName, Location & ".csv"), False)
        CsvFile.WriteLine(Location & ";;;")
        CsvFile.Write("Time in sec.;Tilt by X;Tilt by Y;")
        CsvStartTime = Now()
    End Sub

    Public Sub Update(
            ByVal SensorIndex As Integer,
            ByVal TiltByX As Single,
            ByVal TiltByY As Single,
            ByVal Temperature As Single
        )
        ' For example, 2.34 seconds after construction the row starts with 2.3.
        Dim TimeSpan As TimeSpan = Now.Subtract(CsvStartTime)
        ' Start writing new data set
        CsvFile.WriteLine()
        ' Write elapsed time
        CsvFile.Write(TimeSpan.TotalSeconds.ToString("F1") & ";")
        ' Write data columns in CSV format
        CsvFile.Write(TiltByX.ToString("F1") & ";")
        CsvFile.Write(TiltByY.ToString("F1") & ";")
    End Sub

    Public Sub Close()
        CsvFile.WriteLine()
        CsvFile.Close()
    End Sub

End Class

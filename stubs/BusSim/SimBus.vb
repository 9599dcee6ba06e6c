' Stand-in for the sensor bus interface and the sensors on it (there is no device here). It holds the
' sensors of a data file and answers each bus query the program sends from their state.

''' <summary>
''' The simulated bus: the sensors of a data file, read again when the file changes, and the
''' interface's own commands (address 'A').
''' </summary>
Public Class SimBus
    Private ReadOnly DataFile As String
    Private FileTime As Date
    Private Sensors As New List(Of SimSensor)
    Private Interface1400 As New Dictionary(Of String, String)

    Public Sub New(ByVal DataFile As String)
        Me.DataFile = DataFile
        Load()
    End Sub

    ''' <summary>
    ''' Serial and firmware the IXRARIX1407 names on IDFY.
    ''' </summary>
    Public ReadOnly Property Identity As String
        Get
            Return "IXRARIX1407" & Value(Interface1400, "SERIAL", "0001") & Value(Interface1400, "FIRMWARE", "UD16")
        End Get
    End Property

    ''' <summary>
    ''' The answer of the bus to a query on a bus line, without echo; Nothing where nothing answers.
    ''' </summary>
    Public Function Answer(ByVal BusLine As Integer, ByVal Query As String) As String
        SyncLock Me
            If File.GetLastWriteTime(DataFile) <> FileTime Then Load()
            Dim q As String = Query.TrimStart(" "c).TrimEnd(ControlChars.Lf)
            If q.Length < 3 OrElse q(0) <> "#"c Then Return Nothing
            If q(1) = "A"c Then Return InterfaceAnswer(q.Substring(2))
            For Each s As SimSensor In Sensors
                If s.BusLine = BusLine AndAlso s.Address = q(1) Then Return s.Answer(q.Substring(2))
            Next
            Return Nothing
        End SyncLock
    End Function

    Private Function InterfaceAnswer(ByVal Cmd As String) As String
        Select Case Cmd
            Case "i" : Return Value(Interface1400, "TYPE", "1400IF")
            Case "x" : Return "OK"
            Case "b" : Return CInt(Value(Interface1400, "BATTERY", "100")).ToString("X2")
        End Select
        Return Nothing
    End Function

    Friend Shared Function Value(ByVal d As Dictionary(Of String, String), ByVal Key As String, ByVal DefaultValue As String) As String
        If d.ContainsKey(Key) Then Return d(Key)
        Return DefaultValue
    End Function

    ''' <summary>
    ''' The data file: [INTERFACE] and [SENSOR] sections of KEY=VALUE lines, ";" starts a comment.
    ''' LOG lines of a sensor add logged records, newest first.
    ''' </summary>
    Private Sub Load()
        Dim current As Dictionary(Of String, String) = Nothing
        Dim logs As List(Of String) = Nothing
        Sensors.Clear()
        Interface1400.Clear()
        FileTime = File.GetLastWriteTime(DataFile)
        For Each l As String In File.ReadAllLines(DataFile)
            l = l.Trim()
            If l = "[INTERFACE]" Then
                current = Interface1400
            ElseIf l = "[SENSOR]" Then
                current = New Dictionary(Of String, String)
                logs = New List(Of String)
                Sensors.Add(New SimSensor(current, logs))
            ElseIf l <> "" AndAlso Not l.StartsWith(";") AndAlso l.Contains("=") AndAlso current IsNot Nothing Then
                Dim key As String = l.Substring(0, l.IndexOf("=")).Trim().ToUpper()
                Dim val As String = l.Substring(l.IndexOf("=") + 1).Trim()
                If key = "LOG" AndAlso logs IsNot Nothing Then logs.Add(val) Else current(key) = val
            End If
        Next
        For Each s As SimSensor In Sensors
            s.Build()
        Next
    End Sub
End Class

' Stand-in for a bus library loaded as DLL ([BUSIF] PORT=DLL BusSim.exe <data file>): the simulated
' bus of SimBus.vb behind the Open, Close, Send and Receive calls that ThirdPartyDllCmd makes.

''' <summary>
''' A bus library as ThirdPartyDllCmd loads it: Send takes a query, Receive gives back the echo,
''' the answer and a line feed.
''' </summary>
Public Class BusCmdInterface
    Private Bus As SimBus
    Private Pending As String = ""

    Public Sub Open(ByVal DataFile As String, ByRef errs As String)
        Try
            Bus = New SimBus(DataFile)
            errs = ""
        Catch ex As Exception
            errs = ex.Message
        End Try
    End Sub

    Public Sub Close(ByRef errs As String)
        Bus = Nothing
        errs = ""
    End Sub

    Public Sub Send(ByVal Query As String, ByRef errs As String)
        Dim ans As String = Bus.Answer(1, Query)
        If ans IsNot Nothing Then Pending &= Query & ans & ControlChars.Lf
        errs = ""
    End Sub

    Public Sub Receive(ByRef RecChars As String, ByRef errs As String)
        RecChars = Pending
        Pending = ""
        errs = ""
    End Sub
End Class

''' <summary>
''' A bus interface link as clIXRARIX1400Bif drives it: text out with Send, text back with Receive,
''' or a whole query at once where IsQuerySupported is True.
''' </summary>
Public Interface I1400ComPort
    Function Open(ByVal Param1 As String, ByVal Param2 As String, ByRef errs As String) As Boolean
    Function Close(ByRef errs As String) As Boolean
    Function Send(ByVal Cmd As String, ByRef errs As String) As Boolean
    Function Receive(ByRef RecChars As String) As Integer
    Sub Query(ByVal BusLine As Integer, ByVal Query As String, ByRef Answer As String, ByVal TimeoutMs As Integer, ByRef errs As String)
    ReadOnly Property IsQuerySupported As Boolean
End Interface

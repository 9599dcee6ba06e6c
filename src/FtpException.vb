''' <summary>
''' Thrown by clFtpClient; messages begin with an [FTPnn] code tag.
''' </summary>
Public Class FtpException
    Inherits System.ApplicationException

    ' the signature of the constructor for FtpException types.
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

End Class

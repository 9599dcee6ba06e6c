''' <summary>
''' Holds Single samples plus the inclusive index range holding valid data.
''' </summary>
Public Class clYVector
    Public Value() As Single
    Public ValidStartIdx As Integer
    Public ValidEndIdx As Integer
    Public X0 As Single
    Public XInterval As Single
End Class

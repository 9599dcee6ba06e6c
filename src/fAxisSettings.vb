''' <summary>
''' Minimum, maximum and number of divisions of a graph axis (clGraphXaxis, clGraphYaxis).
''' </summary>
Public Class fAxisSettings
End Class

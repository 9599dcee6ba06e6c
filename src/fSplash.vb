''' <summary>
''' Start screen: fTVmain shows it while it loads, with the revision in lblRevision.
''' </summary>
Public Class fSplash
End Class

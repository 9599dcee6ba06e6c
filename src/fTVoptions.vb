Public Class fTVoptions
    Public Settings As clSettings
    Public Core As clIXRARIX1400Core
    Public Bif As clIXRARIX1400Bif
End Class

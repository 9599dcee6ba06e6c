Partial Class fTiltSetup
    Inherits System.Windows.Forms.Form
End Class

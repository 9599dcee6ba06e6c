Partial Class fLogSetup
    Inherits System.Windows.Forms.Form
End Class

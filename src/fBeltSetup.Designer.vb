Partial Class fBeltSetup
    Inherits System.Windows.Forms.Form
End Class

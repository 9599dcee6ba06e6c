Partial Class fLog1404Setup
    Inherits System.Windows.Forms.Form
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fBeltSetup
    Inherits fTedsSetup

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextBox5Caption = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.TextBox6Caption = New System.Windows.Forms.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.TextBox7Caption = New System.Windows.Forms.Label()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'TextBox5Caption
        '
        Me.TextBox5Caption.Location = New System.Drawing.Point(472, 15)
        Me.TextBox5Caption.Name = "TextBox5Caption"
        Me.TextBox5Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox5Caption.Text = "Number of averages"
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(630, 12)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(80, 20)
        Me.TextBox5.TabIndex = 20
        '
        'TextBox6Caption
        '
        Me.TextBox6Caption.Location = New System.Drawing.Point(472, 43)
        Me.TextBox6Caption.Name = "TextBox6Caption"
        Me.TextBox6Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox6Caption.Text = "Scale (uV)"
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(630, 40)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(80, 20)
        Me.TextBox6.TabIndex = 21
        '
        'TextBox7Caption
        '
        Me.TextBox7Caption.Location = New System.Drawing.Point(472, 71)
        Me.TextBox7Caption.Name = "TextBox7Caption"
        Me.TextBox7Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox7Caption.Text = "Scale (N)"
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(630, 68)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(80, 20)
        Me.TextBox7.TabIndex = 22
        '
        'fBeltSetup
        '
        Me.ClientSize = New System.Drawing.Size(920, 264)
        Me.Controls.Add(Me.TextBox5Caption)
        Me.Controls.Add(Me.TextBox5)
        Me.Controls.Add(Me.TextBox6Caption)
        Me.Controls.Add(Me.TextBox6)
        Me.Controls.Add(Me.TextBox7Caption)
        Me.Controls.Add(Me.TextBox7)
        Me.Name = "fBeltSetup"
        Me.Text = "Belt Tension Sensor Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox5Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
End Class

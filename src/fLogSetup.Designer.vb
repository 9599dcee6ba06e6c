<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fLogSetup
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
        Me.ComboBox1Caption = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.ComboBox2Caption = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.TextBox6Caption = New System.Windows.Forms.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.TextBox7Caption = New System.Windows.Forms.Label()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TextBox5Caption
        '
        Me.TextBox5Caption.Location = New System.Drawing.Point(472, 15)
        Me.TextBox5Caption.Name = "TextBox5Caption"
        Me.TextBox5Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox5Caption.Text = "Log interval"
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(630, 12)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(80, 20)
        Me.TextBox5.TabIndex = 20
        '
        'ComboBox1Caption
        '
        Me.ComboBox1Caption.Location = New System.Drawing.Point(472, 43)
        Me.ComboBox1Caption.Name = "ComboBox1Caption"
        Me.ComboBox1Caption.Size = New System.Drawing.Size(150, 20)
        Me.ComboBox1Caption.Text = "Log interval unit"
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.Location = New System.Drawing.Point(630, 40)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(80, 20)
        Me.ComboBox1.TabIndex = 21
        '
        'ComboBox2Caption
        '
        Me.ComboBox2Caption.Location = New System.Drawing.Point(472, 71)
        Me.ComboBox2Caption.Name = "ComboBox2Caption"
        Me.ComboBox2Caption.Size = New System.Drawing.Size(150, 20)
        Me.ComboBox2Caption.Text = "Aux sensor"
        '
        'ComboBox2
        '
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.Location = New System.Drawing.Point(630, 68)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(80, 20)
        Me.ComboBox2.TabIndex = 22
        '
        'TextBox6Caption
        '
        Me.TextBox6Caption.Location = New System.Drawing.Point(472, 99)
        Me.TextBox6Caption.Name = "TextBox6Caption"
        Me.TextBox6Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox6Caption.Text = "Aux offset (0.1 C)"
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(630, 96)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(80, 20)
        Me.TextBox6.TabIndex = 23
        '
        'TextBox7Caption
        '
        Me.TextBox7Caption.Location = New System.Drawing.Point(472, 127)
        Me.TextBox7Caption.Name = "TextBox7Caption"
        Me.TextBox7Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox7Caption.Text = "Buffer length (h)"
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(630, 124)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.ReadOnly = True
        Me.TextBox7.Size = New System.Drawing.Size(80, 20)
        Me.TextBox7.TabIndex = 24
        Me.TextBox7.TabStop = False
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(472, 152)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(200, 25)
        Me.Button3.TabIndex = 25
        Me.Button3.Text = "Reset uptime (new battery)"
        '
        'fLogSetup
        '
        Me.ClientSize = New System.Drawing.Size(920, 264)
        Me.Controls.Add(Me.TextBox5Caption)
        Me.Controls.Add(Me.TextBox5)
        Me.Controls.Add(Me.ComboBox1Caption)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.ComboBox2Caption)
        Me.Controls.Add(Me.ComboBox2)
        Me.Controls.Add(Me.TextBox6Caption)
        Me.Controls.Add(Me.TextBox6)
        Me.Controls.Add(Me.TextBox7Caption)
        Me.Controls.Add(Me.TextBox7)
        Me.Controls.Add(Me.Button3)
        Me.Name = "fLogSetup"
        Me.Text = "Temperature/Humidity Logger Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox5Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox1Caption As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox2Caption As System.Windows.Forms.Label
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox6Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
End Class

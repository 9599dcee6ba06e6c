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
        Me.TextBox1Caption = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2Caption = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox3Caption = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox4Caption = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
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
        Me.TextBox9Caption = New System.Windows.Forms.Label()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TextBox1Caption
        '
        Me.TextBox1Caption.Location = New System.Drawing.Point(12, 15)
        Me.TextBox1Caption.Name = "TextBox1Caption"
        Me.TextBox1Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox1Caption.Text = "Serial"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(170, 12)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(275, 20)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.TabStop = False
        '
        'TextBox2Caption
        '
        Me.TextBox2Caption.Location = New System.Drawing.Point(12, 43)
        Me.TextBox2Caption.Name = "TextBox2Caption"
        Me.TextBox2Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox2Caption.Text = "Calibration date"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(170, 40)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(275, 20)
        Me.TextBox2.TabIndex = 1
        Me.TextBox2.TabStop = False
        '
        'TextBox3Caption
        '
        Me.TextBox3Caption.Location = New System.Drawing.Point(12, 71)
        Me.TextBox3Caption.Name = "TextBox3Caption"
        Me.TextBox3Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox3Caption.Text = "Location"
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(170, 68)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(275, 20)
        Me.TextBox3.TabIndex = 2
        '
        'TextBox4Caption
        '
        Me.TextBox4Caption.Location = New System.Drawing.Point(12, 99)
        Me.TextBox4Caption.Name = "TextBox4Caption"
        Me.TextBox4Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox4Caption.Text = "User string"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(170, 96)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(275, 20)
        Me.TextBox4.TabIndex = 3
        '
        'TextBox5Caption
        '
        Me.TextBox5Caption.Location = New System.Drawing.Point(12, 127)
        Me.TextBox5Caption.Name = "TextBox5Caption"
        Me.TextBox5Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox5Caption.Text = "Log interval"
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(170, 124)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(80, 20)
        Me.TextBox5.TabIndex = 4
        '
        'ComboBox1Caption
        '
        Me.ComboBox1Caption.Location = New System.Drawing.Point(12, 155)
        Me.ComboBox1Caption.Name = "ComboBox1Caption"
        Me.ComboBox1Caption.Size = New System.Drawing.Size(150, 20)
        Me.ComboBox1Caption.Text = "Log interval unit"
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.Location = New System.Drawing.Point(170, 152)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(80, 20)
        Me.ComboBox1.TabIndex = 5
        '
        'ComboBox2Caption
        '
        Me.ComboBox2Caption.Location = New System.Drawing.Point(12, 183)
        Me.ComboBox2Caption.Name = "ComboBox2Caption"
        Me.ComboBox2Caption.Size = New System.Drawing.Size(150, 20)
        Me.ComboBox2Caption.Text = "Aux sensor"
        '
        'ComboBox2
        '
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.Location = New System.Drawing.Point(170, 180)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(80, 20)
        Me.ComboBox2.TabIndex = 6
        '
        'TextBox6Caption
        '
        Me.TextBox6Caption.Location = New System.Drawing.Point(12, 211)
        Me.TextBox6Caption.Name = "TextBox6Caption"
        Me.TextBox6Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox6Caption.Text = "Aux offset (0.1 C)"
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(170, 208)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(80, 20)
        Me.TextBox6.TabIndex = 7
        '
        'TextBox7Caption
        '
        Me.TextBox7Caption.Location = New System.Drawing.Point(12, 239)
        Me.TextBox7Caption.Name = "TextBox7Caption"
        Me.TextBox7Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox7Caption.Text = "Buffer length (h)"
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(170, 236)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.ReadOnly = True
        Me.TextBox7.Size = New System.Drawing.Size(80, 20)
        Me.TextBox7.TabIndex = 8
        Me.TextBox7.TabStop = False
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(12, 264)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(200, 25)
        Me.Button3.TabIndex = 9
        Me.Button3.Text = "Reset uptime (new battery)"
        '
        'TextBox9Caption
        '
        Me.TextBox9Caption.Location = New System.Drawing.Point(12, 300)
        Me.TextBox9Caption.Name = "TextBox9Caption"
        Me.TextBox9Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox9Caption.Text = "Backup folder"
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(170, 297)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(275, 20)
        Me.TextBox9.TabIndex = 10
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 325)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(120, 25)
        Me.Button1.TabIndex = 11
        Me.Button1.Text = "Backup TEDS"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(142, 358)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(120, 25)
        Me.Button2.TabIndex = 12
        Me.Button2.Text = "Restore TEDS"
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(268, 397)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(80, 25)
        Me.OK_Button.TabIndex = 13
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(358, 397)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(80, 25)
        Me.Cancel_Button.TabIndex = 14
        Me.Cancel_Button.Text = "Cancel"
        '
        'fLogSetup
        '
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(460, 437)
        Me.Controls.Add(Me.TextBox1Caption)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.TextBox2Caption)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox3Caption)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.TextBox4Caption)
        Me.Controls.Add(Me.TextBox4)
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
        Me.Controls.Add(Me.TextBox9Caption)
        Me.Controls.Add(Me.TextBox9)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fLogSetup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Temperature/Humidity Logger Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox1Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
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
    Friend WithEvents TextBox9Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class

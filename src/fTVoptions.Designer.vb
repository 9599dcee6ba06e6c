<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fTVoptions
    Inherits System.Windows.Forms.Form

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
        Me.CheckBox1Caption = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.TextBox3Caption = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.NumericUpDown1Caption = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.CheckBox2Caption = New System.Windows.Forms.Label()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.ComboBox1Caption = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.CheckBox3Caption = New System.Windows.Forms.Label()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.TextBox4Caption = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.ComboBox2Caption = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.ComboBox3Caption = New System.Windows.Forms.Label()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.CheckBox4Caption = New System.Windows.Forms.Label()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5Caption = New System.Windows.Forms.Label()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6Caption = New System.Windows.Forms.Label()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.CheckBox7Caption = New System.Windows.Forms.Label()
        Me.CheckBox7 = New System.Windows.Forms.CheckBox()
        Me.ComboBox4Caption = New System.Windows.Forms.Label()
        Me.ComboBox4 = New System.Windows.Forms.ComboBox()
        Me.CheckBox8Caption = New System.Windows.Forms.Label()
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.Label9Caption = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TextBox9Caption = New System.Windows.Forms.Label()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.TextBox10Caption = New System.Windows.Forms.Label()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TextBox1Caption
        '
        Me.TextBox1Caption.Location = New System.Drawing.Point(12, 15)
        Me.TextBox1Caption.Name = "TextBox1Caption"
        Me.TextBox1Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox1Caption.Text = "Test name template"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(170, 12)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(275, 20)
        Me.TextBox1.TabIndex = 0
        '
        'TextBox2Caption
        '
        Me.TextBox2Caption.Location = New System.Drawing.Point(12, 43)
        Me.TextBox2Caption.Name = "TextBox2Caption"
        Me.TextBox2Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox2Caption.Text = "Data root folder"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(170, 40)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(275, 20)
        Me.TextBox2.TabIndex = 1
        '
        'CheckBox1Caption
        '
        Me.CheckBox1Caption.Location = New System.Drawing.Point(12, 71)
        Me.CheckBox1Caption.Name = "CheckBox1Caption"
        Me.CheckBox1Caption.Size = New System.Drawing.Size(150, 20)
        Me.CheckBox1Caption.Text = "Debug window"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(170, 68)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(20, 20)
        Me.CheckBox1.TabIndex = 2
        '
        'TextBox3Caption
        '
        Me.TextBox3Caption.Location = New System.Drawing.Point(12, 99)
        Me.TextBox3Caption.Name = "TextBox3Caption"
        Me.TextBox3Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox3Caption.Text = "Bus interface port"
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(170, 96)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(275, 20)
        Me.TextBox3.TabIndex = 3
        '
        'NumericUpDown1Caption
        '
        Me.NumericUpDown1Caption.Location = New System.Drawing.Point(12, 127)
        Me.NumericUpDown1Caption.Name = "NumericUpDown1Caption"
        Me.NumericUpDown1Caption.Size = New System.Drawing.Size(150, 20)
        Me.NumericUpDown1Caption.Text = "Highest bus address"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(170, 124)
        Me.NumericUpDown1.Maximum = 9
        Me.NumericUpDown1.Minimum = 1
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(60, 20)
        Me.NumericUpDown1.TabIndex = 4
        '
        'CheckBox2Caption
        '
        Me.CheckBox2Caption.Location = New System.Drawing.Point(12, 155)
        Me.CheckBox2Caption.Name = "CheckBox2Caption"
        Me.CheckBox2Caption.Size = New System.Drawing.Size(150, 20)
        Me.CheckBox2Caption.Text = "Tilt CSV recorder"
        '
        'CheckBox2
        '
        Me.CheckBox2.Location = New System.Drawing.Point(170, 152)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(20, 20)
        Me.CheckBox2.TabIndex = 5
        '
        'ComboBox1Caption
        '
        Me.ComboBox1Caption.Location = New System.Drawing.Point(12, 183)
        Me.ComboBox1Caption.Name = "ComboBox1Caption"
        Me.ComboBox1Caption.Size = New System.Drawing.Size(150, 20)
        Me.ComboBox1Caption.Text = "Tilt cal. warning (years)"
        '
        'ComboBox1
        '
        Me.ComboBox1.Location = New System.Drawing.Point(170, 180)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(60, 20)
        Me.ComboBox1.TabIndex = 6
        '
        'CheckBox3Caption
        '
        Me.CheckBox3Caption.Location = New System.Drawing.Point(12, 211)
        Me.CheckBox3Caption.Name = "CheckBox3Caption"
        Me.CheckBox3Caption.Size = New System.Drawing.Size(150, 20)
        Me.CheckBox3Caption.Text = "Temp/Humi quicklook"
        '
        'CheckBox3
        '
        Me.CheckBox3.Location = New System.Drawing.Point(170, 208)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(20, 20)
        Me.CheckBox3.TabIndex = 7
        '
        'TextBox4Caption
        '
        Me.TextBox4Caption.Location = New System.Drawing.Point(12, 239)
        Me.TextBox4Caption.Name = "TextBox4Caption"
        Me.TextBox4Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox4Caption.Text = "Temp/Humi default read time"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(170, 236)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(80, 20)
        Me.TextBox4.TabIndex = 8
        '
        'ComboBox2Caption
        '
        Me.ComboBox2Caption.Location = New System.Drawing.Point(12, 267)
        Me.ComboBox2Caption.Name = "ComboBox2Caption"
        Me.ComboBox2Caption.Size = New System.Drawing.Size(150, 20)
        Me.ComboBox2Caption.Text = "Temp/Humi cal. warning (years)"
        '
        'ComboBox2
        '
        Me.ComboBox2.Location = New System.Drawing.Point(170, 264)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(60, 20)
        Me.ComboBox2.TabIndex = 9
        '
        'ComboBox3Caption
        '
        Me.ComboBox3Caption.Location = New System.Drawing.Point(12, 295)
        Me.ComboBox3Caption.Name = "ComboBox3Caption"
        Me.ComboBox3Caption.Size = New System.Drawing.Size(150, 20)
        Me.ComboBox3Caption.Text = "Belt cal. warning (years)"
        '
        'ComboBox3
        '
        Me.ComboBox3.Location = New System.Drawing.Point(170, 292)
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(60, 20)
        Me.ComboBox3.TabIndex = 10
        '
        'CheckBox4Caption
        '
        Me.CheckBox4Caption.Location = New System.Drawing.Point(12, 323)
        Me.CheckBox4Caption.Name = "CheckBox4Caption"
        Me.CheckBox4Caption.Size = New System.Drawing.Size(150, 20)
        Me.CheckBox4Caption.Text = "Bubble: big location"
        '
        'CheckBox4
        '
        Me.CheckBox4.Location = New System.Drawing.Point(170, 320)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(20, 20)
        Me.CheckBox4.TabIndex = 11
        '
        'CheckBox5Caption
        '
        Me.CheckBox5Caption.Location = New System.Drawing.Point(12, 351)
        Me.CheckBox5Caption.Name = "CheckBox5Caption"
        Me.CheckBox5Caption.Size = New System.Drawing.Size(150, 20)
        Me.CheckBox5Caption.Text = "Bubble: user string"
        '
        'CheckBox5
        '
        Me.CheckBox5.Location = New System.Drawing.Point(170, 348)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(20, 20)
        Me.CheckBox5.TabIndex = 12
        '
        'CheckBox6Caption
        '
        Me.CheckBox6Caption.Location = New System.Drawing.Point(12, 379)
        Me.CheckBox6Caption.Name = "CheckBox6Caption"
        Me.CheckBox6Caption.Size = New System.Drawing.Size(150, 20)
        Me.CheckBox6Caption.Text = "Bubble: big digits"
        '
        'CheckBox6
        '
        Me.CheckBox6.Location = New System.Drawing.Point(170, 376)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(20, 20)
        Me.CheckBox6.TabIndex = 13
        '
        'CheckBox7Caption
        '
        Me.CheckBox7Caption.Location = New System.Drawing.Point(12, 407)
        Me.CheckBox7Caption.Name = "CheckBox7Caption"
        Me.CheckBox7Caption.Size = New System.Drawing.Size(150, 20)
        Me.CheckBox7Caption.Text = "Bubble: status bar"
        '
        'CheckBox7
        '
        Me.CheckBox7.Location = New System.Drawing.Point(170, 404)
        Me.CheckBox7.Name = "CheckBox7"
        Me.CheckBox7.Size = New System.Drawing.Size(20, 20)
        Me.CheckBox7.TabIndex = 14
        '
        'ComboBox4Caption
        '
        Me.ComboBox4Caption.Location = New System.Drawing.Point(12, 435)
        Me.ComboBox4Caption.Name = "ComboBox4Caption"
        Me.ComboBox4Caption.Size = New System.Drawing.Size(150, 20)
        Me.ComboBox4Caption.Text = "Bubble: rounding"
        '
        'ComboBox4
        '
        Me.ComboBox4.Location = New System.Drawing.Point(170, 432)
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Size = New System.Drawing.Size(60, 20)
        Me.ComboBox4.TabIndex = 15
        '
        'CheckBox8Caption
        '
        Me.CheckBox8Caption.Location = New System.Drawing.Point(12, 463)
        Me.CheckBox8Caption.Name = "CheckBox8Caption"
        Me.CheckBox8Caption.Size = New System.Drawing.Size(150, 20)
        Me.CheckBox8Caption.Text = "DuPos server"
        '
        'CheckBox8
        '
        Me.CheckBox8.Location = New System.Drawing.Point(170, 460)
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.Size = New System.Drawing.Size(20, 20)
        Me.CheckBox8.TabIndex = 16
        '
        'Label9Caption
        '
        Me.Label9Caption.Location = New System.Drawing.Point(12, 491)
        Me.Label9Caption.Name = "Label9Caption"
        Me.Label9Caption.Size = New System.Drawing.Size(150, 20)
        Me.Label9Caption.Text = "Revision"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(170, 488)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(275, 20)
        '
        'TextBox9Caption
        '
        Me.TextBox9Caption.Location = New System.Drawing.Point(12, 519)
        Me.TextBox9Caption.Name = "TextBox9Caption"
        Me.TextBox9Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox9Caption.Text = "Lock"
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(170, 516)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.ReadOnly = True
        Me.TextBox9.Size = New System.Drawing.Size(275, 20)
        Me.TextBox9.TabIndex = 17
        '
        'TextBox10Caption
        '
        Me.TextBox10Caption.Location = New System.Drawing.Point(12, 547)
        Me.TextBox10Caption.Name = "TextBox10Caption"
        Me.TextBox10Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox10Caption.Text = "License key"
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(170, 544)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.ReadOnly = True
        Me.TextBox10.Size = New System.Drawing.Size(275, 20)
        Me.TextBox10.TabIndex = 18
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Location = New System.Drawing.Point(12, 572)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(300, 20)
        Me.LinkLabel1.TabIndex = 19
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Questions and suggestions by e-mail"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(178, 606)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(80, 25)
        Me.Button1.TabIndex = 20
        Me.Button1.Text = "Scan"
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(268, 606)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(80, 25)
        Me.OK_Button.TabIndex = 21
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(358, 606)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(80, 25)
        Me.Cancel_Button.TabIndex = 22
        Me.Cancel_Button.Text = "Cancel"
        '
        'fTVoptions
        '
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(460, 646)
        Me.Controls.Add(Me.TextBox1Caption)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.TextBox2Caption)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.CheckBox1Caption)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.TextBox3Caption)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.NumericUpDown1Caption)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.CheckBox2Caption)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.ComboBox1Caption)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.CheckBox3Caption)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.TextBox4Caption)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.ComboBox2Caption)
        Me.Controls.Add(Me.ComboBox2)
        Me.Controls.Add(Me.ComboBox3Caption)
        Me.Controls.Add(Me.ComboBox3)
        Me.Controls.Add(Me.CheckBox4Caption)
        Me.Controls.Add(Me.CheckBox4)
        Me.Controls.Add(Me.CheckBox5Caption)
        Me.Controls.Add(Me.CheckBox5)
        Me.Controls.Add(Me.CheckBox6Caption)
        Me.Controls.Add(Me.CheckBox6)
        Me.Controls.Add(Me.CheckBox7Caption)
        Me.Controls.Add(Me.CheckBox7)
        Me.Controls.Add(Me.ComboBox4Caption)
        Me.Controls.Add(Me.ComboBox4)
        Me.Controls.Add(Me.CheckBox8Caption)
        Me.Controls.Add(Me.CheckBox8)
        Me.Controls.Add(Me.Label9Caption)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TextBox9Caption)
        Me.Controls.Add(Me.TextBox9)
        Me.Controls.Add(Me.TextBox10Caption)
        Me.Controls.Add(Me.TextBox10)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fTVoptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "TiltView Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox1Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox1Caption As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox3Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents NumericUpDown1Caption As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBox2Caption As System.Windows.Forms.Label
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox1Caption As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox3Caption As System.Windows.Forms.Label
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox4Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox2Caption As System.Windows.Forms.Label
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox3Caption As System.Windows.Forms.Label
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox4Caption As System.Windows.Forms.Label
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5Caption As System.Windows.Forms.Label
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox6Caption As System.Windows.Forms.Label
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox7Caption As System.Windows.Forms.Label
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox4Caption As System.Windows.Forms.Label
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox8Caption As System.Windows.Forms.Label
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
    Friend WithEvents Label9Caption As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TextBox9Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox10Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class

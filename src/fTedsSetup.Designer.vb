<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fTedsSetup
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
        Me.TextBox3Caption = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox4Caption = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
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
        'TextBox9Caption
        '
        Me.TextBox9Caption.Location = New System.Drawing.Point(12, 127)
        Me.TextBox9Caption.Name = "TextBox9Caption"
        Me.TextBox9Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox9Caption.Text = "Backup folder"
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(170, 124)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(275, 20)
        Me.TextBox9.TabIndex = 4
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 152)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(120, 25)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Backup TEDS"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(12, 185)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(120, 25)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Restore TEDS"
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(268, 224)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(80, 25)
        Me.OK_Button.TabIndex = 7
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(358, 224)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(80, 25)
        Me.Cancel_Button.TabIndex = 8
        Me.Cancel_Button.Text = "Cancel"
        '
        'fTedsSetup
        '
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(460, 264)
        Me.Controls.Add(Me.TextBox1Caption)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.TextBox2Caption)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox3Caption)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.TextBox4Caption)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.TextBox9Caption)
        Me.Controls.Add(Me.TextBox9)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fTedsSetup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Sensor Setup"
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
    Friend WithEvents TextBox9Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fLog1404Setup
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
        Me.TextBox8Caption = New System.Windows.Forms.Label()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.TextBox10Caption = New System.Windows.Forms.Label()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.ComboBox1Caption = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.CheckedListBox1Caption = New System.Windows.Forms.Label()
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox()
        Me.TextBox11Caption = New System.Windows.Forms.Label()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.TextBox12Caption = New System.Windows.Forms.Label()
        Me.TextBox12 = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TextBox5Caption
        '
        Me.TextBox5Caption.Location = New System.Drawing.Point(472, 15)
        Me.TextBox5Caption.Name = "TextBox5Caption"
        Me.TextBox5Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox5Caption.Text = "Location Aux1"
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(630, 12)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(735, 20)
        Me.TextBox5.TabIndex = 20
        '
        'TextBox6Caption
        '
        Me.TextBox6Caption.Location = New System.Drawing.Point(472, 43)
        Me.TextBox6Caption.Name = "TextBox6Caption"
        Me.TextBox6Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox6Caption.Text = "Location Aux2"
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(630, 40)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(735, 20)
        Me.TextBox6.TabIndex = 21
        '
        'TextBox7Caption
        '
        Me.TextBox7Caption.Location = New System.Drawing.Point(472, 71)
        Me.TextBox7Caption.Name = "TextBox7Caption"
        Me.TextBox7Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox7Caption.Text = "Location Aux3"
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(630, 68)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(735, 20)
        Me.TextBox7.TabIndex = 22
        '
        'TextBox8Caption
        '
        Me.TextBox8Caption.Location = New System.Drawing.Point(472, 99)
        Me.TextBox8Caption.Name = "TextBox8Caption"
        Me.TextBox8Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox8Caption.Text = "Location Aux4"
        '
        'TextBox8
        '
        Me.TextBox8.Location = New System.Drawing.Point(630, 96)
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Size = New System.Drawing.Size(735, 20)
        Me.TextBox8.TabIndex = 23
        '
        'TextBox10Caption
        '
        Me.TextBox10Caption.Location = New System.Drawing.Point(472, 127)
        Me.TextBox10Caption.Name = "TextBox10Caption"
        Me.TextBox10Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox10Caption.Text = "Log interval"
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(630, 124)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Size = New System.Drawing.Size(80, 20)
        Me.TextBox10.TabIndex = 24
        '
        'ComboBox1Caption
        '
        Me.ComboBox1Caption.Location = New System.Drawing.Point(472, 155)
        Me.ComboBox1Caption.Name = "ComboBox1Caption"
        Me.ComboBox1Caption.Size = New System.Drawing.Size(150, 20)
        Me.ComboBox1Caption.Text = "Log interval unit"
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.Location = New System.Drawing.Point(630, 152)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(80, 20)
        Me.ComboBox1.TabIndex = 25
        '
        'CheckedListBox1Caption
        '
        Me.CheckedListBox1Caption.Location = New System.Drawing.Point(472, 183)
        Me.CheckedListBox1Caption.Name = "CheckedListBox1Caption"
        Me.CheckedListBox1Caption.Size = New System.Drawing.Size(150, 20)
        Me.CheckedListBox1Caption.Text = "Logged channels"
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.CheckOnClick = True
        Me.CheckedListBox1.Location = New System.Drawing.Point(630, 180)
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Size = New System.Drawing.Size(735, 100)
        Me.CheckedListBox1.TabIndex = 26
        '
        'TextBox11Caption
        '
        Me.TextBox11Caption.Location = New System.Drawing.Point(472, 291)
        Me.TextBox11Caption.Name = "TextBox11Caption"
        Me.TextBox11Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox11Caption.Text = "Firmware / generation"
        '
        'TextBox11
        '
        Me.TextBox11.Location = New System.Drawing.Point(630, 288)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.ReadOnly = True
        Me.TextBox11.Size = New System.Drawing.Size(735, 20)
        Me.TextBox11.TabIndex = 27
        Me.TextBox11.TabStop = False
        '
        'TextBox12Caption
        '
        Me.TextBox12Caption.Location = New System.Drawing.Point(472, 319)
        Me.TextBox12Caption.Name = "TextBox12Caption"
        Me.TextBox12Caption.Size = New System.Drawing.Size(150, 20)
        Me.TextBox12Caption.Text = "Buffer length (h)"
        '
        'TextBox12
        '
        Me.TextBox12.Location = New System.Drawing.Point(630, 316)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.ReadOnly = True
        Me.TextBox12.Size = New System.Drawing.Size(80, 20)
        Me.TextBox12.TabIndex = 28
        Me.TextBox12.TabStop = False
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(472, 344)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(200, 25)
        Me.Button3.TabIndex = 29
        Me.Button3.Text = "Reset uptime (new battery)"
        '
        'fLog1404Setup
        '
        Me.ClientSize = New System.Drawing.Size(920, 383)
        Me.Controls.Add(Me.TextBox5Caption)
        Me.Controls.Add(Me.TextBox5)
        Me.Controls.Add(Me.TextBox6Caption)
        Me.Controls.Add(Me.TextBox6)
        Me.Controls.Add(Me.TextBox7Caption)
        Me.Controls.Add(Me.TextBox7)
        Me.Controls.Add(Me.TextBox8Caption)
        Me.Controls.Add(Me.TextBox8)
        Me.Controls.Add(Me.TextBox10Caption)
        Me.Controls.Add(Me.TextBox10)
        Me.Controls.Add(Me.ComboBox1Caption)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.CheckedListBox1Caption)
        Me.Controls.Add(Me.CheckedListBox1)
        Me.Controls.Add(Me.TextBox11Caption)
        Me.Controls.Add(Me.TextBox11)
        Me.Controls.Add(Me.TextBox12Caption)
        Me.Controls.Add(Me.TextBox12)
        Me.Controls.Add(Me.Button3)
        Me.Name = "fLog1404Setup"
        Me.Text = "Temperature/Humidity Logger 1404 Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox5Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox8Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox10Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox1Caption As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckedListBox1Caption As System.Windows.Forms.Label
    Friend WithEvents CheckedListBox1 As System.Windows.Forms.CheckedListBox
    Friend WithEvents TextBox11Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox12Caption As System.Windows.Forms.Label
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
End Class

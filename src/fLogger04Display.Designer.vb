<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fLogger04Display
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.Label1 = New System.Windows.Forms.Label
		Me.TextBox1 = New System.Windows.Forms.TextBox
		Me.TextBox2 = New System.Windows.Forms.TextBox
		Me.ComboBox1 = New System.Windows.Forms.ComboBox
		Me.Label4 = New System.Windows.Forms.Label
		Me.TextBox3 = New System.Windows.Forms.TextBox
		Me.Button1 = New System.Windows.Forms.Button
		Me.Button2 = New System.Windows.Forms.Button
		Me.PictureBox1 = New System.Windows.Forms.PictureBox
		Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
		Me.Label5 = New System.Windows.Forms.Label
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.ComboBox2 = New System.Windows.Forms.ComboBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.TextBox4 = New System.Windows.Forms.TextBox
		Me.TextBox5 = New System.Windows.Forms.TextBox
		Me.Label7 = New System.Windows.Forms.Label
		Me.Label8 = New System.Windows.Forms.Label
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.Color.WhiteSmoke
		Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.Location = New System.Drawing.Point(89, 22)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(150, 31)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "CHSTMI00"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.ToolTip1.SetToolTip(Me.Label1, "Location")
		'
		'TextBox1
		'
		Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TextBox1.Location = New System.Drawing.Point(9, 22)
		Me.TextBox1.MaxLength = 1
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.Size = New System.Drawing.Size(32, 31)
		Me.TextBox1.TabIndex = 3
		Me.TextBox1.Text = "1"
		Me.ToolTip1.SetToolTip(Me.TextBox1, "Test object number")
		'
		'TextBox2
		'
		Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TextBox2.Location = New System.Drawing.Point(49, 22)
		Me.TextBox2.MaxLength = 1
		Me.TextBox2.Name = "TextBox2"
		Me.TextBox2.Size = New System.Drawing.Size(32, 31)
		Me.TextBox2.TabIndex = 4
		Me.TextBox2.Text = "1"
		Me.ToolTip1.SetToolTip(Me.TextBox2, "Seat position")
		'
		'ComboBox1
		'
		Me.ComboBox1.Items.AddRange(New Object() {"5 min", "10 min", "30 min", "60 min", "2 h", "4 h", "6 h", "12 h", "24 h", "2 d", "4 d", "7 d"})
		Me.ComboBox1.Location = New System.Drawing.Point(259, 31)
		Me.ComboBox1.Name = "ComboBox1"
		Me.ComboBox1.Size = New System.Drawing.Size(89, 21)
		Me.ComboBox1.TabIndex = 5
		'
		'Label4
		'
		Me.Label4.Location = New System.Drawing.Point(256, 13)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(106, 18)
		Me.Label4.TabIndex = 6
		Me.Label4.Text = "Readout time span"
		'
		'TextBox3
		'
		Me.TextBox3.BackColor = System.Drawing.SystemColors.Window
		Me.TextBox3.Location = New System.Drawing.Point(482, 32)
		Me.TextBox3.Name = "TextBox3"
		Me.TextBox3.Size = New System.Drawing.Size(96, 20)
		Me.TextBox3.TabIndex = 7
		'
		'Button1
		'
		Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Button1.Location = New System.Drawing.Point(767, 34)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(96, 24)
		Me.Button1.TabIndex = 8
		Me.Button1.Text = "Save and Exit"
		'
		'Button2
		'
		Me.Button2.Location = New System.Drawing.Point(767, 10)
		Me.Button2.Name = "Button2"
		Me.Button2.Size = New System.Drawing.Size(96, 24)
		Me.Button2.TabIndex = 9
		Me.Button2.Text = "Abort"
		'
		'PictureBox1
		'
		Me.PictureBox1.BackColor = System.Drawing.Color.WhiteSmoke
		Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.PictureBox1.Location = New System.Drawing.Point(0, 96)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.Size = New System.Drawing.Size(872, 336)
		Me.PictureBox1.TabIndex = 10
		Me.PictureBox1.TabStop = False
		'
		'ProgressBar1
		'
		Me.ProgressBar1.Location = New System.Drawing.Point(8, 72)
		Me.ProgressBar1.Name = "ProgressBar1"
		Me.ProgressBar1.Size = New System.Drawing.Size(855, 16)
		Me.ProgressBar1.TabIndex = 11
		'
		'Label5
		'
		Me.Label5.Location = New System.Drawing.Point(479, 13)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(72, 16)
		Me.Label5.TabIndex = 12
		Me.Label5.Text = "Test name"
		'
		'ComboBox2
		'
		Me.ComboBox2.Items.AddRange(New Object() {"none", "ECER94", "ECER95", "EuroNCAP", "FMVSS208", "FMVSS214", "IIHS", "Trias47", "Trias63"})
		Me.ComboBox2.Location = New System.Drawing.Point(362, 32)
		Me.ComboBox2.Name = "ComboBox2"
		Me.ComboBox2.Size = New System.Drawing.Size(96, 21)
		Me.ComboBox2.TabIndex = 13
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(359, 13)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(48, 16)
		Me.Label2.TabIndex = 14
		Me.Label2.Text = "Limits"
		'
		'TextBox4
		'
		Me.TextBox4.BackColor = System.Drawing.SystemColors.ControlLightLight
		Me.TextBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TextBox4.Location = New System.Drawing.Point(604, 26)
		Me.TextBox4.Name = "TextBox4"
		Me.TextBox4.ReadOnly = True
		Me.TextBox4.Size = New System.Drawing.Size(54, 26)
		Me.TextBox4.TabIndex = 15
		'
		'TextBox5
		'
		Me.TextBox5.BackColor = System.Drawing.SystemColors.Control
		Me.TextBox5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TextBox5.Location = New System.Drawing.Point(682, 27)
		Me.TextBox5.Name = "TextBox5"
		Me.TextBox5.ReadOnly = True
		Me.TextBox5.Size = New System.Drawing.Size(54, 26)
		Me.TextBox5.TabIndex = 15
		'
		'Label7
		'
		Me.Label7.Location = New System.Drawing.Point(601, 7)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(72, 16)
		Me.Label7.TabIndex = 12
		Me.Label7.Text = "T internal °C"
		'
		'Label8
		'
		Me.Label8.Location = New System.Drawing.Point(679, 7)
		Me.Label8.Name = "Label8"
		Me.Label8.Size = New System.Drawing.Size(72, 21)
		Me.Label8.TabIndex = 12
		Me.Label8.Text = "T external °C"
		'
		'fLogger04Display
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(875, 431)
		Me.Controls.Add(Me.TextBox5)
		Me.Controls.Add(Me.TextBox4)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.ComboBox2)
		Me.Controls.Add(Me.Label8)
		Me.Controls.Add(Me.Label7)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.ProgressBar1)
		Me.Controls.Add(Me.PictureBox1)
		Me.Controls.Add(Me.Button2)
		Me.Controls.Add(Me.Button1)
		Me.Controls.Add(Me.TextBox3)
		Me.Controls.Add(Me.TextBox2)
		Me.Controls.Add(Me.TextBox1)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.ComboBox1)
		Me.Controls.Add(Me.Label1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "fLogger04Display"
		Me.ShowInTaskbar = False
		Me.Text = "Temperature & Humidity"
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
#End Region
End Class

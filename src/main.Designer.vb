Partial Class main
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents CheetahID As System.Windows.Forms.TextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents ProgramButton As System.Windows.Forms.Button
	Friend WithEvents ComPortTextBox As System.Windows.Forms.TextBox
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Public WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents Label9 As System.Windows.Forms.Label
	Friend WithEvents Label10 As System.Windows.Forms.Label
	Friend WithEvents StartAddrTextBox As System.Windows.Forms.TextBox
	Friend WithEvents EndAddrTextBox As System.Windows.Forms.TextBox
	Friend WithEvents fileSizeTextBox As System.Windows.Forms.TextBox
	Friend WithEvents Label8 As System.Windows.Forms.Label
	Friend WithEvents TypeComboBox As System.Windows.Forms.ComboBox
	Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
	Friend WithEvents Dongle_Code As System.Windows.Forms.TextBox
	Friend WithEvents Dongle_Button As System.Windows.Forms.Button
	Friend WithEvents Button2 As System.Windows.Forms.Button
	Friend WithEvents Label12 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Button1 As System.Windows.Forms.Button
	Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
	Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.Label1 = New System.Windows.Forms.Label
		Me.Button1 = New System.Windows.Forms.Button
		Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
		Me.TextBox1 = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.CheetahID = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.ProgramButton = New System.Windows.Forms.Button
		Me.ComPortTextBox = New System.Windows.Forms.TextBox
		Me.Label4 = New System.Windows.Forms.Label
		Me.Label5 = New System.Windows.Forms.Label
		Me.Label6 = New System.Windows.Forms.Label
		Me.Label7 = New System.Windows.Forms.Label
		Me.Label9 = New System.Windows.Forms.Label
		Me.Label10 = New System.Windows.Forms.Label
		Me.StartAddrTextBox = New System.Windows.Forms.TextBox
		Me.EndAddrTextBox = New System.Windows.Forms.TextBox
		Me.fileSizeTextBox = New System.Windows.Forms.TextBox
		Me.Label8 = New System.Windows.Forms.Label
		Me.TypeComboBox = New System.Windows.Forms.ComboBox
		Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
		Me.Dongle_Code = New System.Windows.Forms.TextBox
		Me.Dongle_Button = New System.Windows.Forms.Button
		Me.Button2 = New System.Windows.Forms.Button
		Me.Label12 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'Label1
		'
		Me.Label1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label1.BackColor = System.Drawing.SystemColors.ActiveCaption
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
		Me.Label1.Location = New System.Drawing.Point(24, 16)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(202, 20)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Step 1 - Communication"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Button1
		'
		Me.Button1.Location = New System.Drawing.Point(576, 51)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(75, 23)
		Me.Button1.TabIndex = 6
		Me.Button1.Text = "Browse..."
		Me.Button1.UseVisualStyleBackColor = True
		'
		'OpenFileDialog1
		'
		Me.OpenFileDialog1.Filter = "Binary files (*.bin)|*.bin"
		'
		'TextBox1
		'
		Me.TextBox1.Location = New System.Drawing.Point(317, 53)
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.Size = New System.Drawing.Size(254, 20)
		Me.TextBox1.TabIndex = 7
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.Location = New System.Drawing.Point(283, 79)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(31, 15)
		Me.Label2.TabIndex = 9
		Me.Label2.Text = "Size:"
		'
		'CheetahID
		'
		Me.CheetahID.Enabled = False
		Me.CheetahID.Location = New System.Drawing.Point(96, 79)
		Me.CheetahID.Name = "CheetahID"
		Me.CheetahID.Size = New System.Drawing.Size(129, 20)
		Me.CheetahID.TabIndex = 11
		Me.CheetahID.Text = "Not connected"
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label3.Location = New System.Drawing.Point(43, 81)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(47, 15)
		Me.Label3.TabIndex = 12
		Me.Label3.Text = "Device:"
		'
		'ProgramButton
		'
		Me.ProgramButton.BackColor = System.Drawing.SystemColors.Control
		Me.ProgramButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ProgramButton.Location = New System.Drawing.Point(96, 170)
		Me.ProgramButton.Name = "ProgramButton"
		Me.ProgramButton.Size = New System.Drawing.Size(129, 29)
		Me.ProgramButton.TabIndex = 14
		Me.ProgramButton.Text = "Program"
		Me.ProgramButton.UseVisualStyleBackColor = False
		'
		'ComPortTextBox
		'
		Me.ComPortTextBox.Enabled = False
		Me.ComPortTextBox.Location = New System.Drawing.Point(96, 105)
		Me.ComPortTextBox.Name = "ComPortTextBox"
		Me.ComPortTextBox.Size = New System.Drawing.Size(77, 20)
		Me.ComPortTextBox.TabIndex = 15
		Me.ComPortTextBox.Text = "No COM"
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label4.Location = New System.Drawing.Point(24, 107)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(64, 15)
		Me.Label4.TabIndex = 16
		Me.Label4.Text = "COM Port:"
		'
		'Label5
		'
		Me.Label5.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label5.BackColor = System.Drawing.SystemColors.ActiveCaption
		Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label5.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label5.ForeColor = System.Drawing.SystemColors.HighlightText
		Me.Label5.Location = New System.Drawing.Point(253, 16)
		Me.Label5.Name = "Label5"
		Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label5.Size = New System.Drawing.Size(403, 20)
		Me.Label5.TabIndex = 17
		Me.Label5.Text = "Step 2 - Bin File"
		Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Label6
		'
		Me.Label6.AutoSize = True
		Me.Label6.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label6.Location = New System.Drawing.Point(262, 53)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(50, 15)
		Me.Label6.TabIndex = 18
		Me.Label6.Text = "Bin File:"
		'
		'Label7
		'
		Me.Label7.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label7.BackColor = System.Drawing.SystemColors.GradientActiveCaption
		Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label7.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label7.ForeColor = System.Drawing.SystemColors.HighlightText
		Me.Label7.Location = New System.Drawing.Point(23, 138)
		Me.Label7.Name = "Label7"
		Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label7.Size = New System.Drawing.Size(627, 20)
		Me.Label7.TabIndex = 19
		Me.Label7.Text = "Step 3 - Start Programming"
		Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Label9
		'
		Me.Label9.AutoSize = True
		Me.Label9.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label9.Location = New System.Drawing.Point(467, 82)
		Me.Label9.Name = "Label9"
		Me.Label9.Size = New System.Drawing.Size(83, 15)
		Me.Label9.TabIndex = 21
		Me.Label9.Text = "Start Address:"
		'
		'Label10
		'
		Me.Label10.AutoSize = True
		Me.Label10.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label10.Location = New System.Drawing.Point(472, 107)
		Me.Label10.Name = "Label10"
		Me.Label10.Size = New System.Drawing.Size(79, 15)
		Me.Label10.TabIndex = 22
		Me.Label10.Text = "End Address:"
		'
		'StartAddrTextBox
		'
		Me.StartAddrTextBox.Enabled = False
		Me.StartAddrTextBox.Location = New System.Drawing.Point(548, 80)
		Me.StartAddrTextBox.Name = "StartAddrTextBox"
		Me.StartAddrTextBox.Size = New System.Drawing.Size(103, 20)
		Me.StartAddrTextBox.TabIndex = 23
		Me.StartAddrTextBox.Text = "0"
		'
		'EndAddrTextBox
		'
		Me.EndAddrTextBox.Enabled = False
		Me.EndAddrTextBox.Location = New System.Drawing.Point(549, 105)
		Me.EndAddrTextBox.Name = "EndAddrTextBox"
		Me.EndAddrTextBox.Size = New System.Drawing.Size(103, 20)
		Me.EndAddrTextBox.TabIndex = 24
		Me.EndAddrTextBox.Text = "0"
		'
		'fileSizeTextBox
		'
		Me.fileSizeTextBox.Enabled = False
		Me.fileSizeTextBox.Location = New System.Drawing.Point(317, 80)
		Me.fileSizeTextBox.Name = "fileSizeTextBox"
		Me.fileSizeTextBox.Size = New System.Drawing.Size(131, 20)
		Me.fileSizeTextBox.TabIndex = 25
		'
		'Label8
		'
		Me.Label8.AutoSize = True
		Me.Label8.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label8.Location = New System.Drawing.Point(53, 53)
		Me.Label8.Name = "Label8"
		Me.Label8.Size = New System.Drawing.Size(37, 15)
		Me.Label8.TabIndex = 26
		Me.Label8.Text = "Type:"
		'
		'TypeComboBox
		'
		Me.TypeComboBox.FormattingEnabled = True
		Me.TypeComboBox.Items.AddRange(New Object() {"UART - MTP Write", "UART - ISD Mode", "SPI - MTP Wirte"})
		Me.TypeComboBox.Location = New System.Drawing.Point(96, 51)
		Me.TypeComboBox.Name = "TypeComboBox"
		Me.TypeComboBox.Size = New System.Drawing.Size(129, 22)
		Me.TypeComboBox.TabIndex = 27
		'
		'RichTextBox1
		'
		Me.RichTextBox1.HideSelection = False
		Me.RichTextBox1.Location = New System.Drawing.Point(12, 207)
		Me.RichTextBox1.Name = "RichTextBox1"
		Me.RichTextBox1.Size = New System.Drawing.Size(643, 172)
		Me.RichTextBox1.TabIndex = 29
		Me.RichTextBox1.Text = ""
		'
		'Dongle_Code
		'
		Me.Dongle_Code.Location = New System.Drawing.Point(316, 106)
		Me.Dongle_Code.Name = "Dongle_Code"
		Me.Dongle_Code.PasswordChar = Global.Microsoft.VisualBasic.ChrW(35)
		Me.Dongle_Code.Size = New System.Drawing.Size(131, 20)
		Me.Dongle_Code.TabIndex = 30
		Me.Dongle_Code.Text = "1234567812345678"
		Me.Dongle_Code.Visible = False
		'
		'Dongle_Button
		'
		Me.Dongle_Button.Location = New System.Drawing.Point(252, 104)
		Me.Dongle_Button.Name = "Dongle_Button"
		Me.Dongle_Button.Size = New System.Drawing.Size(56, 23)
		Me.Dongle_Button.TabIndex = 31
		Me.Dongle_Button.Text = "Dongle"
		Me.Dongle_Button.UseVisualStyleBackColor = True
		Me.Dongle_Button.Visible = False
		'
		'Button2
		'
		Me.Button2.Location = New System.Drawing.Point(179, 104)
		Me.Button2.Name = "Button2"
		Me.Button2.Size = New System.Drawing.Size(47, 23)
		Me.Button2.TabIndex = 32
		Me.Button2.Text = "Check"
		Me.Button2.UseVisualStyleBackColor = True
		'
		'Label12
		'
		Me.Label12.AutoSize = True
		Me.Label12.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label12.Location = New System.Drawing.Point(35, 176)
		Me.Label12.Name = "Label12"
		Me.Label12.Size = New System.Drawing.Size(61, 16)
		Me.Label12.TabIndex = 34
		Me.Label12.Text = "Program:"
		'
		'main
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(668, 391)
		Me.Controls.Add(Me.Label12)
		Me.Controls.Add(Me.Button2)
		Me.Controls.Add(Me.Dongle_Button)
		Me.Controls.Add(Me.Dongle_Code)
		Me.Controls.Add(Me.RichTextBox1)
		Me.Controls.Add(Me.TypeComboBox)
		Me.Controls.Add(Me.Label8)
		Me.Controls.Add(Me.fileSizeTextBox)
		Me.Controls.Add(Me.EndAddrTextBox)
		Me.Controls.Add(Me.StartAddrTextBox)
		Me.Controls.Add(Me.Label10)
		Me.Controls.Add(Me.Label9)
		Me.Controls.Add(Me.Label7)
		Me.Controls.Add(Me.Label6)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.ComPortTextBox)
		Me.Controls.Add(Me.ProgramButton)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.CheetahID)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.TextBox1)
		Me.Controls.Add(Me.Button1)
		Me.Controls.Add(Me.Label1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(4, 23)
		Me.MaximizeBox = False
		Me.Name = "main"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "FENNETRO MCU MTP Programming"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
End Class

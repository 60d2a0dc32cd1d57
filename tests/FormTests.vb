<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Builds the real form as the program does, shows it (its Load runs) and drives it through its
' controls; what the Cheetah stand-in prints is read from standard output.
Public Class FormTests
	Implements IDisposable

	''' <summary>
	''' Replaced with a fresh form for each test, since xUnit builds a new instance of the class per
	''' test.
	''' </summary>
	Private form As main
	Private output As New StringWriter
	Private consoleOut As TextWriter = Console.Out

	Public Sub New()
		' Set before the form is built, so any adapter lookup during Load already sees one device,
		' whose ID is shown as 1234-567890.
		Environment.SetEnvironmentVariable("CHEETAH_DEVICES", "1234567890")
		' Console and environment are process-wide, so output is redirected for the whole test and
		' restored in Dispose; this is also why test parallelization is off.
		Console.SetOut(output)
		form = New main
		form.Show()
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Console.SetOut(consoleOut)
		form.Dispose()
	End Sub

	' A file of the given size, chosen as the Browse dialog's OK does it. A locked file is made
	' immutable, so that not even root may write it.
	Private Function ChooseFile(ByVal length As Integer, Optional ByVal locked As Boolean = False) As String
		Dim path As String = System.IO.Path.GetTempFileName()
		' Byte i holds i Mod 256, so every checksum and data byte asserted below follows from the
		' file length alone.
		Dim data(length - 1) As Byte
		For i As Integer = 0 To length - 1
			data(i) = CByte(i Mod 256)
		Next
		File.WriteAllBytes(path, data)
		If locked Then Process.Start("chattr", "+i " & path).WaitForExit()
		form.OpenFileDialog1.FileName = path
		' OnFileOk is protected on FileDialog, so reflection raises the form's FileOk handling
		' with the chosen FileName and no dialog on screen.
		GetType(FileDialog).GetMethod("OnFileOk", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form.OpenFileDialog1, New Object() {New ComponentModel.CancelEventArgs})
		Return path
	End Function

	Private Function IsRed(ByVal text As String) As Boolean
		' Selects the first match to read its colour, then puts the caret back at the end with
		' nothing selected.
		form.RichTextBox1.Select(form.RichTextBox1.Find(text), text.Length)
		IsRed = form.RichTextBox1.SelectionColor = Color.Red
		form.RichTextBox1.Select(form.RichTextBox1.TextLength, 0)
	End Function

	' Whether the stand-in MCU behind UART_PORT (stubs/uart/run.sh) printed the line, within 5 s.
	Private Function McuSaid(ByVal line As String) As Boolean
		' The MCU process writes its log on its own schedule, so the file is reread up to 50
		' times, 100 ms apart.
		For i As Integer = 1 To 50
			If File.ReadAllText(Environment.GetEnvironmentVariable("UART_MCU_LOG")).Contains(line) Then Return True
			Threading.Thread.Sleep(100)
		Next
		Return False
	End Function

	<Fact>
	Public Sub StartShowsPortsTypeAndVersion()
		' Depends on the machine's serial ports, so both outcomes are accepted.
		Dim ports() As String = SerialPort.GetPortNames()
		If ports.Length > 0 Then
			Assert.Contains("COM Port Available : " & ports(0), form.RichTextBox1.Text)
			Assert.Equal(ports(0), form.ComPortTextBox.Text)
		Else
			Assert.True(IsRed("No COM port available"))
		End If
		Assert.Equal("UART - MTP Write", form.TypeComboBox.Text)
		Assert.EndsWith(" V" & GetType(main).Assembly.GetName().Version.ToString(), form.Text)
	End Sub

	<Fact>
	Public Sub TypeSetsButtonAndFindsAdapters()
		form.TypeComboBox.SelectedIndex = 1
		Assert.Equal("UART - ISD", form.ProgramButton.Text)
		Assert.Equal(Color.LightCyan, form.ProgramButton.BackColor)
		Assert.Equal("UART", form.CheetahID.Text)

		' Index 2 selects the SPI type, which lists the adapters from CHEETAH_DEVICES.
		form.TypeComboBox.SelectedIndex = 2
		Assert.Contains("Found 1 device(s)" & vbCrLf & "    port = 0   (avail)  1234-567890", form.RichTextBox1.Text)
		Assert.Equal("1234-567890", form.CheetahID.Text)
		Assert.Equal("port = 0", form.ComPortTextBox.Text)
		Assert.True(form.Dongle_Button.Visible And form.Dongle_Code.Visible)

		' A port this process holds is listed without its in-use flag.
		Dim handle As Integer = TotalPhase.CheetahApi.ch_open(0)
		' ch_open(0) returns handle 1 and keeps a queue for it, so ch_find_devices_ext ORs
		' CH_PORT_NOT_FREE into port 0 during this scan; the handle is closed before asserting so
		' no later scan sees it held.
		form.detect_run()
		TotalPhase.CheetahApi.ch_close(handle)
		Assert.Contains("    port = 0   (in-use)  1234-567890", form.RichTextBox1.Text)

		' Unset, DeviceIds returns an empty array, so no device is found.
		Environment.SetEnvironmentVariable("CHEETAH_DEVICES", Nothing)
		form.detect_run()
		Assert.True(IsRed("No devices found."))
	End Sub

	<Fact>
	Public Sub CheckListsPorts()
		' Emptied first, so the assertions show that Check fills the box again.
		form.ComPortTextBox.Text = ""
		form.Button2.PerformClick()
		For Each port As String In SerialPort.GetPortNames()
			Assert.Contains("COM Port Available : " & port, form.RichTextBox1.Text)
		Next
		If SerialPort.GetPortNames().Length > 0 Then
			Assert.Equal(SerialPort.GetPortNames()(0), form.ComPortTextBox.Text)
		Else
			Assert.Equal("No COM", form.ComPortTextBox.Text)
		End If
	End Sub

	<Fact>
	Public Sub FileSizeClassesAndOverLimit()
		' Each size maps to the next 8 kB class, and the end address is that class size minus one:
		' 8193 bytes gives 16kB and 16384 - 1 = 0x3FFF.
		Dim sizes() As Integer = {8192, 8193, 24576, 32768}
		Dim classes() As String = {"8kB", "16kB", "24kB", "32kB"}
		Dim ends() As String = {"0x1FFF", "0x3FFF", "0x5FFF", "0x7FFF"}
		For i As Integer = 0 To 3
			Dim path As String = ChooseFile(sizes(i))
			Assert.Equal(path, form.TextBox1.Text)
			Assert.Contains(path & " is selected.", form.RichTextBox1.Text)
			Assert.Equal(classes(i), form.fileSizeTextBox.Text)
			Assert.Equal(ends(i), form.EndAddrTextBox.Text)
		Next

		' One byte over 32768.
		ChooseFile(32769)
		Assert.Equal("Error!", form.fileSizeTextBox.Text)
		Assert.True(IsRed("Error!! File size larger than 32k byte"))
		form.ProgramButton.PerformClick()
		Assert.True(IsRed("Please choose a valid bin file"))
	End Sub

	<Fact>
	Public Sub UartMtpWriteIsProgrammed()
		form.ComPortTextBox.Text = Environment.GetEnvironmentVariable("UART_PORT")
		' A file gone since it was chosen fails after the port has opened; the next run still
		' programs, and a read-only image is read.
		File.Delete(ChooseFile(100))
		Assert.Throws(Of FileNotFoundException)(Sub() form.ProgramButton.PerformClick())
		Dim path As String = ChooseFile(5000, True)
		form.ProgramButton.PerformClick()
		' The immutable flag is cleared before any assert, so a failing assert cannot leave it
		' set.
		Process.Start("chattr", "-i " & path).WaitForExit()
		Assert.Contains("Program Done", form.RichTextBox1.Text)
		' Mcu takes the length as header bytes 2 and 3 minus 10240 and answers 92 only when header
		' byte 6 plus the image bytes sum to 0 modulo 256.
		Assert.True(McuSaid("MTP write: image 5000 bytes, start address 0, answer 92"))
	End Sub

	<Fact>
	Public Sub UartIsdModeDownloads()
		form.TypeComboBox.SelectedIndex = 1
		form.ComPortTextBox.Text = Environment.GetEnvironmentVariable("UART_PORT")
		ChooseFile(3000)
		form.ProgramButton.PerformClick()
		Assert.Contains("Download Completed !", form.RichTextBox1.Text)
		' A frame without the MTP layout gets no answer from Mcu.
		Assert.True(McuSaid("ISD mode: image 3000 bytes, no answer"))
	End Sub

	' Bytes i Mod 256: 5000 of them sum to 92 modulo 256, 32768 of them to 0.
	<Fact>
	Public Sub SpiWritesImageAndEepromHeader()
		form.TypeComboBox.SelectedIndex = 2
		ChooseFile(5000)
		form.ProgramButton.PerformClick()
		Dim sent As String = output.ToString()
		Assert.Contains("Write completed !", form.RichTextBox1.Text)
		' Split gives one more piece than there are matches, hence the minus one.
		Assert.Equal(2048 + 1 + 4, sent.Split(New String() {"SPI ss=1: 0D "}, StringSplitOptions.None).Length - 1)
		Assert.Contains("SPI ss=1: 0D 00 00 03 02 01 00", sent)
		' Address 0x123 is dword 291, byte offset 1164, and 1164 Mod 256 = 0x8C, so bytes 8C 8D 8E
		' 8F are sent in reverse order.
		Assert.Contains("SPI ss=1: 0D 01 23 8F 8E 8D 8C", sent)
		' 5000 bytes fill only 1250 dwords, so the last dword of the 8 kB class is sent as zeros.
		Assert.Contains("SPI ss=1: 0D 07 FF 00 00 00 00", sent)
		Assert.Contains("SPI ss=1: 0D 00 02 00 00 00 00", sent)
		Assert.Contains("SPI ss=1: 0D 00 03 00 00 08 00", sent)
		' 92 + 164 = 256, so this checksum makes the image sum 0 modulo 256.
		Assert.Contains("SPI ss=1: 0D 00 04 00 00 00 A4", sent)
		Assert.Contains("SPI ss=1: 0D 00 05 A5 A5 5A 5A", sent)
		Assert.Contains("size in DWord : 2048" & vbCrLf & "checksum : 164", form.RichTextBox1.Text)
	End Sub

	<Fact>
	Public Sub SpiWritesFull32kImageAndRefusesWithoutAdapter()
		form.TypeComboBox.SelectedIndex = 2
		ChooseFile(32768)
		form.ProgramButton.PerformClick()
		Assert.Contains("size in DWord : 8192" & vbCrLf & "checksum : 0" & vbCrLf & "Write completed !", form.RichTextBox1.Text)
		' Dword 0x1FFF is byte offset 32764, whose bytes FC to FF are sent reversed.
		Assert.Contains("SPI ss=1: 0D 1F FF FF FE FD FC", output.ToString())

		Environment.SetEnvironmentVariable("CHEETAH_DEVICES", Nothing)
		form.ProgramButton.PerformClick()
		Assert.True(IsRed("Unable to open Cheetah on port 0"))
	End Sub

	<Fact>
	Public Sub DongleSendsCodeOnMask2()
		form.TypeComboBox.SelectedIndex = 2
		form.Dongle_Code.Text = "A1B2C3D4E5F60718"
		form.Dongle_Button.PerformClick()
		Assert.Contains("SPI ss=2: A1 B2 C3 D4 E5 F6 07 18", output.ToString())
		Assert.Contains("Send donggle code to device...", form.RichTextBox1.Text)
	End Sub

	<Fact>
	Public Sub EepromReadWriteErase()
		' eeprom_run works on main.DefInstance, not on this test's form.
		Dim log As RichTextBox = main.DefInstance.RichTextBox1
		eeprom.eeprom_run(0)
		For slot As Integer = 2 To 5
			' Every byte clocked in reads &HFF.
			Assert.Contains("EEPROM slot " & slot & " : FF FF FF FF", log.Text)
		Next
		eeprom.eeprom_run(1)
		Assert.Contains("SPI ss=1: 0D 00 05 A5 A5 5A 5A", output.ToString())
		eeprom.eeprom_run(2)
		For slot As Integer = 2 To 5
			' Slots 2 to 5 are single digits, so "0" & slot spells the low address byte.
			Assert.Contains("SPI ss=1: 0D 00 0" & slot & " 00 00 00 00", output.ToString())
		Next

		Environment.SetEnvironmentVariable("CHEETAH_DEVICES", Nothing)
		eeprom.eeprom_run(0)
		' ch_open fails with -1, which is printed as the error code.
		Assert.Contains("Unable to open Cheetah on port 0" & vbCrLf & "Error code = -1", log.Text)
	End Sub
End Class

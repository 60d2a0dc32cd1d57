' Programs a device's MTP memory with a binary image, either over SPI through a Cheetah adapter or
' over a serial port. Choosing a file in the open dialog sets gFileSize from the file length, and
' both programming paths refuse to run while it is 0. On the SPI path, sendFileBySPI opens and
' powers the adapter, then writeToMTPSpi streams the image as dword frames through SPIWrite and
' SPIRead. It then stores start address, size, checksum and a fixed marker in EEPROM dwords 2 to 5
' through writeToEEPROMSpi. On the UART path, WriteByUart builds one buffer framed by ASCII start
' and end tags and writes it in 1000-byte blocks. The TypeComboBox index selects the path: 0 and 1
' are the UART modes, and any other index is SPI.
Imports TotalPhase
Imports System.IO
Imports System.IO.Ports


Friend Class main
	''' <summary>
	''' Command opcodes sent as the first byte of every SPI frame. Each READ_CFG_n is paired with a
	''' WRITE_CFG_n for the same register.
	''' </summary>
	Public Const MTPSPI_COMMAND_READ_DWORD As Byte = &HB
	Public Const MTPSPI_COMMAND_WRITE_DWORD As Byte = &HD
	Public Const MTPSPI_COMMAND_READ_CFG_1 As Byte = 5
	Public Const MTPSPI_COMMAND_WRITE_CFG_1 As Byte = 1
	Public Const MTPSPI_COMMAND_READ_CFG_2 As Byte = 6
	Public Const MTPSPI_COMMAND_WRITE_CFG_2 As Byte = 2
	Public Const MTPSPI_COMMAND_READ_CFG_3 As Byte = 7
	Public Const MTPSPI_COMMAND_WRITE_CFG_3 As Byte = 3
	''' <summary>
	''' Bit masks for the CFG_1 status byte, which comes back in byte 1 of a READ_CFG_1 reply. The
	''' write paths poll MTP_BWRITE_DONE (32) to learn that a dword write has finished.
	''' </summary>
	Public Const MTP_WRITE_FAIL As Byte = 128
	Public Const MTP_BUSY As Byte = 64
	Public Const MTP_BWRITE_DONE As Byte = 32
	Public Const MTP_BREAD_DONE As Byte = 16
	Public Const MTP_BWRITE_START As Byte = 8
	Public Const MTP_BREAD_START As Byte = 4
	Public Const MTP_EEPROM_ACCESS As Byte = 2
	Public Const MTP_ENABLE As Byte = 1
	Public Const MTP_READ_WAIT As Byte = &HF0
	''' <summary>
	''' MTP_PROGRAM_DONE shares the value 8 with MTP_BWRITE_START. readFromEEPROMSpi waits for it
	''' together with MTP_ENABLE.
	''' </summary>
	Public Const MTP_PROGRAM_DONE As Byte = 8
	Public Const MTP_READ_ENABLE As Byte = 4
	Public Const MTP_WRITE_ENABLE As Byte = 2
	Public Const MTP_ACCESS_AUTH As Byte = &H1
	''' <summary>
	''' Image length in bytes. It is 0 until a file is chosen, or after a file over 32768 bytes is
	''' chosen. Otherwise OpenFileDialog1_FileOk sets it to 8192, 16384, 24576 or 32768.
	''' </summary>
	Public gFileSize As Integer = 0
	''' <summary>
	''' Shared by WriteByUart, which opens it, and ProgramButton_Click, which closes it in its
	''' Finally block.
	''' </summary>
	Dim mySerialPort As New SerialPort


	Public Sub New()
		MyBase.New()
		' Registers this object as the default instance in two cases: when DefInstance is creating
		' it, shown by the flag, or when this form's type declares the entry point. Any reflection
		' failure is swallowed, and the form is then simply not registered.
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	Private Shared m_vb6FormDefInstance As main
	Private Shared m_InitializingDefInstance As Boolean
	''' <summary>
	''' Lazily creates a new form when none is stored or the stored one is disposed. It raises
	''' m_InitializingDefInstance around the constructor so the constructor stores itself.
	''' </summary>
	Public Shared Property DefInstance() As main
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New main
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As main)
			m_vb6FormDefInstance = Value
		End Set
	End Property

	''' <summary>
	''' Lists the Cheetah adapters in the log. ch_find_devices_ext fills up to 16 port numbers and
	''' unique IDs and returns how many devices it found. Only the first device's ID and port go
	''' into CheetahID and ComPortTextBox.
	''' </summary>
	Public Sub detect_run()
		Const NUM_PORTS As Integer = 16

		Dim have_ports As Long
		Dim port_num_array(NUM_PORTS - 1) As UInt16
		Dim unique_id_array(NUM_PORTS - 1) As UInt32

		'-----------------------------------------------------------------
		' Find all the attached devices
		'-----------------------------------------------------------------
		Console.WriteLine("Detecting Cheetah adapters...")


		have_ports = (TotalPhase.CheetahApi.ch_find_devices_ext(NUM_PORTS, _
														port_num_array, _
														NUM_PORTS, _
														unique_id_array))

		'-----------------------------------------------------------------
		' Enumerate over all devices found and print important info
		'-----------------------------------------------------------------
		If (have_ports > 0) Then
			Dim i As Long
			Dim port As Integer
			Dim status As String

			RichTextBox1.AppendText("Found " & have_ports & " device(s)" & vbCrLf)

			' Prints the unique ID as four digits, a dash and six digits. For example, 1234567890
			' gives 1234 and 567890, shown as "1234-567890".
			CheetahID.Text = Format(((unique_id_array(0)) \ 1000000), "0000") & "-" _
			& Format(((unique_id_array(0)) Mod 1000000), "000000")
			ComPortTextBox.Text = "port = " & port_num_array(0)

			For i = 0 To have_ports - 1
				port = port_num_array(i)

				status = "   (avail)  "
				' A port in use comes back with the CH_PORT_NOT_FREE flag bit set in its number.
				' The bit is masked off so the printed port is the plain number.
				If (port And TotalPhase.CheetahApi.CH_PORT_NOT_FREE) Then
					status = "   (in-use)  "
					port = port And Not TotalPhase.CheetahApi.CH_PORT_NOT_FREE
				End If

				RichTextBox1.AppendText("    port = " & port & _
				status & Format(((unique_id_array(i)) \ 1000000), "0000") & "-" _
				& Format(((unique_id_array(i)) Mod 1000000), "000000") & vbCrLf)
			Next i
		Else
			' SelectionColor applies to text appended afterwards, so the error is red and the
			' colour is reset to black for later log lines.
			RichTextBox1.SelectionColor = Color.Red

			RichTextBox1.AppendText("No devices found." & vbCrLf)

			RichTextBox1.SelectionColor = Color.Black

		End If
	End Sub

	''' <summary>
	''' Enables MTP access and reads CFG_1 and CFG_3. It then reads EEPROM dwords 2 to 5, the slots
	''' writeToMTPSpi fills with address, size, checksum and marker, into writeBuf. Finally it
	''' issues dwsize READ_DWORD frames for dword indexes 0 to dwsize-1. Each reply lands in readBuf
	''' and is overwritten by the next one. The function never assigns its name, so VB returns 0.
	''' </summary>
	Private Function readFromMTPSpi(ByRef handle As Integer, ByVal addr As Integer, ByVal dwsize As UInt64) As Integer
		Dim writeBuf(8) As Byte
		Dim readBuf(8) As Byte
		Dim Count As Integer = 0

		writeBuf(0) = MTPSPI_COMMAND_WRITE_CFG_2
		writeBuf(1) = 85
		SPIWrite(handle, writeBuf, 2, readBuf)
		writeBuf(0) = MTPSPI_COMMAND_READ_CFG_2
		writeBuf(1) = 0
		SPIRead(handle, writeBuf, 2, readBuf)

		writeBuf(0) = MTPSPI_COMMAND_WRITE_CFG_1
		writeBuf(1) = MTP_ENABLE
		SPIWrite(handle, writeBuf, 2, readBuf)
		writeBuf(0) = MTPSPI_COMMAND_READ_CFG_1
		writeBuf(1) = 0
		SPIRead(handle, writeBuf, 2, readBuf)

		writeBuf(0) = MTPSPI_COMMAND_READ_CFG_3
		writeBuf(1) = 0
		SPIRead(handle, writeBuf, 2, readBuf)


		' readFromEEPROMSpi puts the dword into writeBuf(0..3). The loop below rewrites bytes 0 to
		' 7 before its first transfer.
		readFromEEPROMSpi(handle, writeBuf, 2)
		readFromEEPROMSpi(handle, writeBuf, 3)

		readFromEEPROMSpi(handle, writeBuf, 4)


		readFromEEPROMSpi(handle, writeBuf, 5)

		While Count < dwsize
			writeBuf(0) = MTPSPI_COMMAND_READ_DWORD
			' The 16-bit dword index goes high byte first in bytes 1 and 2. For example, Count 300
			' sends 0x01 then 0x2C.
			writeBuf(1) = ((Count >> 8) And &HFF)
			writeBuf(2) = Count And &HFF
			writeBuf(3) = 0
			writeBuf(4) = 0
			writeBuf(5) = 0
			writeBuf(6) = 0
			writeBuf(7) = 0
			SPIRead(handle, writeBuf, 8, readBuf)
			Count = Count + 1
		End While

	End Function

	''' <summary>
	''' dwsize counts dwords and n is the image length in bytes. For example, dwsize 2048 gives n =
	''' 8192. data must hold at least n bytes and at least 4, because dword 0 is rewritten from
	''' data(0..3) after the loop.
	''' </summary>
	Private Function writeToMTPSpi(ByRef handle As Integer, ByVal data() As Byte, ByVal dwsize As UInt64, ByVal addr As Integer) As Integer
		Dim writeBuf(7) As Byte
		Dim readBuf(7) As Byte
		Dim writeBuf1(4) As Byte
		Dim Count As Integer = 0
		Dim datalen As Integer = 0
		Dim dwordAddr As Integer
		Dim sum As Long = 0
		Dim n As Integer = Convert.ToInt32(dwsize * 4)
		dwordAddr = addr
		writeBuf(0) = MTPSPI_COMMAND_WRITE_CFG_2
		writeBuf(1) = 81
		' Sets CFG_2, enables MTP, then sets CFG_2 again before any dword is sent. This sequence
		' runs once per call, not once per dword.
		SPIWrite(handle, writeBuf, 2, readBuf)
		writeBuf(0) = MTPSPI_COMMAND_WRITE_CFG_1
		writeBuf(1) = MTP_ENABLE
		SPIWrite(handle, writeBuf, 2, readBuf)
		writeBuf(0) = MTPSPI_COMMAND_WRITE_CFG_2
		writeBuf(1) = 83
		SPIWrite(handle, writeBuf, 2, readBuf)

		sum = 0
		datalen = 0
		' Each pass sends one dword at dword address dwordAddr, high byte first, starting from
		' addr. Image bytes go into frame slots 6, 5, 4, 3 in that order, so data(k) is sent last
		' in its frame. A final partial dword is padded with zeros. Every byte sent is added to
		' sum for the checksum.
		While (datalen < n)

			writeBuf(0) = MTPSPI_COMMAND_WRITE_DWORD
			writeBuf(1) = ((dwordAddr >> 8) And &HFF)
			writeBuf(2) = (dwordAddr And &HFF)

			' For example, bytes 11 22 33 44 (hex) at dword 0x0010 produce the frame 0D 00 10 44
			' 33 22 11.
			writeBuf(6) = data(datalen)
			sum = sum + writeBuf(6)
			datalen = datalen + 1
			If datalen >= n Then
				writeBuf(5) = 0
				writeBuf(4) = 0
				writeBuf(3) = 0
			Else
				writeBuf(5) = data(datalen)
				sum = sum + writeBuf(5)
				datalen = datalen + 1
				If datalen >= n Then
					writeBuf(4) = 0
					writeBuf(3) = 0
				Else
					writeBuf(4) = data(datalen)
					sum = sum + writeBuf(4)
					datalen = datalen + 1
					If datalen >= n Then
						writeBuf(3) = 0
					Else
						writeBuf(3) = data(datalen)
						sum = sum + writeBuf(3)
						datalen = datalen + 1
					End If
				End If
			End If
			RichTextBox1.AppendText(".")
			' Seven bytes are shifted: opcode, two address bytes and four data bytes. writeBuf(7)
			' is never sent.
			SPIWrite(handle, writeBuf, 7, readBuf)
			dwordAddr = dwordAddr + 1

			' Waits with no timeout until the target reports MTP_BWRITE_DONE, so each dword must
			' finish before the next frame goes out.
			Do
				writeBuf(0) = MTPSPI_COMMAND_READ_CFG_1
				writeBuf(1) = 0
				SPIRead(handle, writeBuf, 2, readBuf)
			Loop While (readBuf(1) And MTP_BWRITE_DONE) = 0


		End While

		' After the whole image, dword 0 is written again from the first four image bytes. This
		' uses address 0 whatever addr was.
		writeBuf(0) = MTPSPI_COMMAND_WRITE_DWORD
		writeBuf(1) = 0
		writeBuf(2) = 0
		writeBuf(6) = data(0)
		writeBuf(5) = data(1)
		writeBuf(4) = data(2)
		writeBuf(3) = data(3)
		SPIWrite(handle, writeBuf, 7, readBuf)

		Do
			writeBuf(0) = MTPSPI_COMMAND_READ_CFG_1
			writeBuf(1) = 0
			SPIRead(handle, writeBuf, 2, readBuf)
		Loop While (readBuf(1) And MTP_BWRITE_DONE) = 0

		RichTextBox1.AppendText(" Done" & vbCrLf)
		RichTextBox1.AppendText("Writing EEPROM " & vbCrLf)

		RichTextBox1.AppendText("start address : " & addr & vbCrLf)
		' EEPROM dword 2 holds the start address with the low byte in data(0). writeToEEPROMSpi
		' places data(0) in the last frame slot.
		writeBuf1(0) = addr And &HFF
		writeBuf1(1) = (addr >> 8) And &HFF
		writeBuf1(2) = 0
		writeBuf1(3) = 0
		writeToEEPROMSpi(handle, writeBuf1, 2)
		RichTextBox1.AppendText("size in DWord : " & dwsize & vbCrLf)
		' EEPROM dword 3 holds the low 16 bits of the dword count. For example, 2048 (0x0800)
		' stores 0x00 then 0x08.
		writeBuf1(0) = dwsize And &HFF
		writeBuf1(1) = (dwsize >> 8) And &HFF
		writeBuf1(2) = 0
		writeBuf1(3) = 0
		writeToEEPROMSpi(handle, writeBuf1, 3)
		RichTextBox1.AppendText("checksum : " & ((((sum And &HFF) Xor &HFF) + 1) And &HFF) & vbCrLf)
		' This is the two's complement of the byte sum's low byte, so (sum + checksum) And &HFF =
		' 0. For example, a low byte of 0x34 gives 0xCB + 1 = 0xCC. When the low byte is 0 the
		' value before masking is 256, so the log line and the stored byte are both masked to 0.
		writeBuf1(0) = (((sum And &HFF) Xor &HFF) + 1) And &HFF
		writeBuf1(1) = 0
		writeBuf1(2) = 0
		writeBuf1(3) = 0
		writeToEEPROMSpi(handle, writeBuf1, 4)

		' EEPROM dword 5 gets a fixed four-byte marker. It is the last of the four EEPROM records,
		' written after address, size and checksum.
		writeBuf1(0) = 90
		writeBuf1(1) = 90
		writeBuf1(2) = 165
		writeBuf1(3) = 165
		writeToEEPROMSpi(handle, writeBuf1, 5)
		' A final CFG_2 write closes the sequence once all EEPROM records are stored.
		writeBuf(0) = MTPSPI_COMMAND_WRITE_CFG_2
		writeBuf(1) = 91
		SPIWrite(handle, writeBuf, 2, readBuf)

		RichTextBox1.SelectionColor = Color.Blue
		RichTextBox1.AppendText("Write completed ! " & vbCrLf)
		RichTextBox1.SelectionColor = Color.Black

		writeToMTPSpi = 0 ' default is good result

	End Function

	''' <summary>
	''' Reads one EEPROM dword. It sets CFG_2, turns on EEPROM access, and sends READ_DWORD with the
	''' dword index in byte 2 only. addr must be 0 to 255, because a larger value overflows the Byte
	''' conversion and throws. The reply's bytes 6, 5, 4 and 3 go into data(0..3), the same order
	''' writeToEEPROMSpi uses. data needs at least four elements.
	''' </summary>
	Friend Function readFromEEPROMSpi(ByRef handle As Integer, ByVal data() As Byte, ByVal addr As Integer) As Integer
		Dim writeBuf(9) As Byte
		Dim readBuf(9) As Byte

		writeBuf(0) = MTPSPI_COMMAND_WRITE_CFG_2
		writeBuf(1) = 85
		SPIWrite(handle, writeBuf, 2, readBuf)

		writeBuf(0) = MTPSPI_COMMAND_WRITE_CFG_1
		writeBuf(1) = MTP_EEPROM_ACCESS Or MTP_ENABLE
		SPIWrite(handle, writeBuf, 2, readBuf)

		writeBuf(0) = MTPSPI_COMMAND_READ_DWORD
		writeBuf(1) = 0
		writeBuf(2) = addr
		writeBuf(3) = 0
		writeBuf(4) = 0
		writeBuf(5) = 0
		writeBuf(6) = 0
		writeBuf(7) = 0

		' Nine bytes are shifted so the reply can return the four data bytes in slots 3 to 6.
		SPIWrite(handle, writeBuf, 9, readBuf)
		data(0) = readBuf(6)
		data(1) = readBuf(5)
		data(2) = readBuf(4)
		data(3) = readBuf(3)

		' Polls CFG_1 until both MTP_PROGRAM_DONE and MTP_ENABLE are set, with no timeout.
		' writeBuf(1) still holds 0 from the frame above.
		Do
			writeBuf(0) = MTPSPI_COMMAND_READ_CFG_1
			SPIWrite(handle, writeBuf, 2, readBuf)
		Loop Until (readBuf(1) And (MTP_PROGRAM_DONE Or MTP_ENABLE)) = (MTP_PROGRAM_DONE Or MTP_ENABLE)

		' Rewriting CFG_1 with MTP_ENABLE alone turns EEPROM access back off for the next caller.
		writeBuf(0) = MTPSPI_COMMAND_WRITE_CFG_1
		writeBuf(1) = MTP_ENABLE
		SPIWrite(handle, writeBuf, 2, readBuf)

		readFromEEPROMSpi = 0 ' default is good result

	End Function

	''' <summary>
	''' Writes one EEPROM dword at index addr, which must be 0 to 255 for the Byte conversion.
	''' data(0) is sent last in the frame and data(3) first. This is the mirror of
	''' readFromEEPROMSpi, so a value written here reads back in the same data order.
	''' </summary>
	Friend Function writeToEEPROMSpi(ByRef handle As Integer, ByVal data() As Byte, ByVal addr As Integer) As Integer
		Dim writeBuf(7) As Byte
		Dim readBuf(7) As Byte

		writeBuf(0) = MTPSPI_COMMAND_WRITE_CFG_1
		writeBuf(1) = MTP_EEPROM_ACCESS Or MTP_ENABLE
		SPIWrite(handle, writeBuf, 2, readBuf)

		writeBuf(0) = MTPSPI_COMMAND_WRITE_DWORD
		writeBuf(1) = 0
		writeBuf(2) = addr
		writeBuf(3) = data(3)
		writeBuf(4) = data(2)
		writeBuf(5) = data(1)
		writeBuf(6) = data(0)

		SPIWrite(handle, writeBuf, 7, readBuf)

		' Waits for MTP_BWRITE_DONE with no timeout. writeBuf(1) is still 0 from the frame above.
		Do
			writeBuf(0) = MTPSPI_COMMAND_READ_CFG_1
			SPIWrite(handle, writeBuf, 2, readBuf)
		Loop Until (readBuf(1) And MTP_BWRITE_DONE) = MTP_BWRITE_DONE

		' Writing MTP_ENABLE alone clears the MTP_EEPROM_ACCESS bit set at the
		' start.
		writeBuf(0) = MTPSPI_COMMAND_WRITE_CFG_1
		writeBuf(1) = MTP_ENABLE
		SPIWrite(handle, writeBuf, 2, readBuf)

		writeToEEPROMSpi = 0 ' default is good result
	End Function

	''' <summary>
	''' Runs the SPI programming path. It returns -1 when no valid file is chosen, -2 when the
	''' adapter cannot be opened, and otherwise the result of writeToMTPSpi. The caller's bitrate is
	''' replaced by 1000 before use, then by the rate the adapter reports. addr becomes the start
	''' address recorded in EEPROM.
	''' </summary>
	Public Function sendFileBySPI(ByRef filename As String, ByRef bitrate As Long, ByRef addr As Short) As Integer
		Dim handle As Integer = 0
		Dim data() As Byte
		Dim result As Short = 0
		If gFileSize = 0 Then
			RichTextBox1.SelectionColor = Color.Red

			RichTextBox1.AppendText("Please choose a valid bin file" & vbCrLf)

			RichTextBox1.SelectionColor = Color.Black

			sendFileBySPI = -1
			Exit Function
		End If


		bitrate = 1000
		Dim cheetahPort As Integer = 0
		Dim CPOL As Byte = 0

		RichTextBox1.AppendText("Read binary file:" & filename & vbCrLf)

		' Reads the whole file, assuming it fits in an Integer length. FileOk already rejected
		' files over 32768 bytes through gFileSize.
		Using binReader As BinaryReader = New BinaryReader(File.Open(filename, FileMode.Open, FileAccess.Read))
			Dim length As Integer = CType(binReader.BaseStream.Length, Integer)
			data = binReader.ReadBytes(length)

		End Using
		' Pads the image with zeros to gFileSize bytes, which is the length writeToMTPSpi consumes
		' when dwsize = gFileSize / 4. For gFileSize 8192 that is 2048 dword writes. Bytes past
		' that length are dropped.
		ReDim Preserve data(gFileSize - 1)

		handle = TotalPhase.CheetahApi.ch_open(cheetahPort)
		' ch_open returns a negative error code on failure. Any value that is not positive is
		' treated as failure and printed.
		If handle <= 0 Then
			RichTextBox1.SelectionColor = Color.Red
			RichTextBox1.AppendText("Unable to open Cheetah on port " & cheetahPort & vbCrLf)
			RichTextBox1.AppendText("Error code = " & handle & vbCrLf)
			RichTextBox1.SelectionColor = Color.Black
			sendFileBySPI = -2
			Exit Function
		End If

		RichTextBox1.AppendText("Opened Cheetah device on port " & cheetahPort & vbCrLf)
		RichTextBox1.AppendText("SpiConfig " & bitrate & vbCrLf)

		' With CPOL 0, both polarity (0 / 2) and phase (0 And 1) are 0, which is SPI mode 0.
		TotalPhase.CheetahApi.ch_spi_configure(handle, CType(CPOL / &H2, TotalPhase.CheetahSpiPolarity), CType((CPOL And &H1), TotalPhase.CheetahSpiPhase), 0, 0)
		RichTextBox1.AppendText("SPI configuration set to mode " & CPOL & ", MSB shift, SS[2:0] active low" & vbCrLf)

		' The target is powered, and 100 ms pass before the bitrate is set and any frame is sent.
		TotalPhase.CheetahApi.ch_target_power(handle, 1)
		TotalPhase.CheetahApi.ch_sleep_ms(100)
		' ch_spi_bitrate returns the rate actually applied, which is written back through the
		' ByRef bitrate.
		bitrate = TotalPhase.CheetahApi.ch_spi_bitrate(handle, CType(bitrate, Integer))
		Console.WriteLine("Bitrate set to " & bitrate & " kHz")

		' Passes the padded length in dwords. For example, gFileSize 16384 gives 4096.
		result = writeToMTPSpi(handle, data, gFileSize \ 4, addr)

		' Target power is dropped and the handle closed before the result is checked, so both
		' happen on success and on failure.
		TotalPhase.CheetahApi.ch_target_power(handle, 0)

		' Close the device
		'----------------------------------------------------
		TotalPhase.CheetahApi.ch_close(handle)

		If result <> 0 Then

			RichTextBox1.SelectionColor = Color.Red

			RichTextBox1.AppendText("SPI Communication Error!" & vbCrLf)
			RichTextBox1.SelectionColor = Color.Black
			sendFileBySPI = -1
			Exit Function
		Else
			sendFileBySPI = result
		End If

	End Function

	''' <summary>
	''' Logs every byte of the chosen file as a decimal number on its own line.
	''' </summary>
	Private Sub read_binary()

		RichTextBox1.AppendText("Read binary file:" & OpenFileDialog1.FileName & vbCrLf)
		Using binReader As BinaryReader = New BinaryReader(File.Open(OpenFileDialog1.FileName, FileMode.Open, FileAccess.Read))
			Dim pos As Integer = 0
			Dim length As Integer = CType(binReader.BaseStream.Length, Integer)

			While pos < length
				Dim value As Byte = binReader.ReadByte()
				RichTextBox1.AppendText(value & vbCrLf)
				pos = pos + 1

			End While

		End Using
	End Sub

	Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal e As System.EventArgs)

		detect_run()

	End Sub


	''' <summary>
	''' The value held in cheetahPort goes to sendFileBySPI's addr parameter and becomes the
	''' recorded start address. The 16000 bitrate is replaced inside that function.
	''' </summary>
	Private Sub Command2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim name As String = Me.OpenFileDialog1.FileName
		Dim bitrate As Long = 16000
		Dim cheetahPort As Short = 1000
		Dim result As Integer = sendFileBySPI(name, bitrate, cheetahPort)
		Me.OpenFileDialog1.FileName = name
	End Sub

	Private Sub Command3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim val As Integer = 1
		JE_MCU_MTP_Programming.eeprom.eeprom_run(val)

	End Sub

	Private Sub Command4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim val As Integer = 0
		JE_MCU_MTP_Programming.eeprom.eeprom_run(val)
	End Sub

	Private Sub Command5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

		Dim val As Integer = 2
		JE_MCU_MTP_Programming.eeprom.eeprom_run(val)
	End Sub

	''' <summary>
	''' Lists the serial ports in the log and preselects the first one. Choosing the first
	''' TypeComboBox entry fires its change handler when the index actually changes. The assembly
	''' version is appended to the title.
	''' </summary>
	Private Sub main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim comPortFound As Boolean = False
		Dim portNames(5) As String
		ProgramButton.BackColor = Color.LightGreen

		For Each port As String In My.Computer.Ports.SerialPortNames
			RichTextBox1.AppendText("COM Port Available : " & port & vbCrLf)
			comPortFound = True
		Next port


		If Not comPortFound Then
			RichTextBox1.SelectionColor = Color.Red
			RichTextBox1.AppendText("No COM port available" & vbCrLf)
			RichTextBox1.SelectionColor = Color.Black
		Else
			portNames = SerialPort.GetPortNames()
			ComPortTextBox.Text = portNames(0)

		End If

		If TypeComboBox.Items.Count > 0 Then
			TypeComboBox.SelectedIndex = 0
		End If

		Dim versionString As String = My.Application.Info.Version.ToString()
		Me.Text = Me.Text + String.Format(" V{0}", versionString)

	End Sub

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click


		' ShowDialog raises FileOk before it returns OK, so the size check and gFileSize are
		' already set by the time this branch runs.
		If (OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then

			Dim sr As StreamReader = New StreamReader(OpenFileDialog1.FileName)

			sr.Close()
		End If
	End Sub

	''' <summary>
	''' Rounds the file length up to the next multiple of 8 KiB, up to 32 KiB, and shows the
	''' matching end address. For example, a 10000-byte file gives 16kB, 0x3FFF and gFileSize 16384.
	''' Anything over 32768 sets gFileSize to 0, which blocks programming.
	''' </summary>
	Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
		TextBox1.Text = OpenFileDialog1.FileName
		RichTextBox1.AppendText(TextBox1.Text & " is selected." & vbCrLf)
		Using binReader As BinaryReader = New BinaryReader(File.Open(OpenFileDialog1.FileName, FileMode.Open, FileAccess.Read))
			Dim length As Integer = CType(binReader.BaseStream.Length, Integer)

			If length <= 8192 Then
				fileSizeTextBox.Text = "8kB"
				EndAddrTextBox.Text = "0x1FFF"
				gFileSize = 8192
			ElseIf length <= 16384 Then
				fileSizeTextBox.Text = "16kB"
				EndAddrTextBox.Text = "0x3FFF"
				gFileSize = 16384
			ElseIf length <= 24576 Then
				fileSizeTextBox.Text = "24kB"
				EndAddrTextBox.Text = "0x5FFF"
				gFileSize = 24576
			ElseIf length <= 32768 Then
				fileSizeTextBox.Text = "32kB"
				EndAddrTextBox.Text = "0x7FFF"
				gFileSize = 32768
			Else
				RichTextBox1.SelectionColor = Color.Red
				fileSizeTextBox.Text = "Error!"
				RichTextBox1.AppendText("Error!! File size larger than 32k byte " & vbCrLf)
				RichTextBox1.SelectionColor = Color.Black
				gFileSize = 0
			End If

		End Using
	End Sub

	''' <summary>
	''' Keeps the log scrolled to its end by moving the caret there.
	''' </summary>
	Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If RichTextBox1.Visible Then
			RichTextBox1.SelectionStart = RichTextBox1.TextLength
			RichTextBox1.ScrollToCaret()
		End If
	End Sub

	Sub SPIRead(ByRef handle As Integer, ByRef command As Byte(), ByVal commandSize As Byte, ByRef receiveArray As Byte())

		Dim batchLen As Integer
		Dim transferLen As Integer

		' --- Perform simultaneous write and read ---
		TotalPhase.CheetahApi.ch_spi_queue_clear(handle)

		TotalPhase.CheetahApi.ch_spi_queue_oe(handle, 1)
		TotalPhase.CheetahApi.ch_spi_queue_ss(handle, 1)
		TotalPhase.CheetahApi.ch_spi_queue_array(handle, commandSize, command)
		TotalPhase.CheetahApi.ch_spi_queue_ss(handle, 0)
		TotalPhase.CheetahApi.ch_spi_queue_delay_ns(handle, 5000000)
		batchLen = TotalPhase.CheetahApi.ch_spi_batch_length(handle)
		transferLen = TotalPhase.CheetahApi.ch_spi_batch_shift(handle, commandSize, receiveArray)

	End Sub

	''' <summary>
	''' Ignores the handle argument and opens its own adapter on port 0. It uses select mask 2
	''' instead of 1, powers the target for the single transfer, then powers down and closes. It
	''' returns -2 if the open fails. Otherwise the name is never assigned, so VB returns 0.
	''' </summary>
	Public Function DongleWrite(ByRef handle As Integer, ByRef command As Byte(), ByVal commandSize As Byte, ByRef receiveArray As Byte()) As Integer

		Dim batchLen As Integer
		Dim transferLen As Integer
		Dim spiSS As Byte = 2
		Dim cheetahPort As Integer = 0
		Dim spi_handle As Integer
		spi_handle = TotalPhase.CheetahApi.ch_open(cheetahPort)
		If spi_handle <= 0 Then
			RichTextBox1.SelectionColor = Color.Red

			RichTextBox1.AppendText("Unable to open Cheetah on port " & cheetahPort & vbCrLf)

			RichTextBox1.SelectionColor = Color.Black
			DongleWrite = -2
			Exit Function
		End If

		' Mode 0 is configured here directly, because this handle is separate from the one
		' sendFileBySPI configured.
		TotalPhase.CheetahApi.ch_spi_configure(spi_handle, 0, 0, 0, 0)

		TotalPhase.CheetahApi.ch_target_power(spi_handle, 1)
		TotalPhase.CheetahApi.ch_sleep_ms(100)

		' --- Perform simultaneous write and read ---
		TotalPhase.CheetahApi.ch_spi_queue_clear(spi_handle)

		TotalPhase.CheetahApi.ch_spi_queue_oe(spi_handle, 1)
		TotalPhase.CheetahApi.ch_spi_queue_ss(spi_handle, spiSS)
		TotalPhase.CheetahApi.ch_spi_queue_array(spi_handle, commandSize, command)
		TotalPhase.CheetahApi.ch_spi_queue_ss(spi_handle, 0)
		TotalPhase.CheetahApi.ch_spi_queue_delay_ns(spi_handle, 5000000)
		batchLen = TotalPhase.CheetahApi.ch_spi_batch_length(spi_handle)
		transferLen = TotalPhase.CheetahApi.ch_spi_batch_shift(spi_handle, commandSize, receiveArray)

		TotalPhase.CheetahApi.ch_target_power(spi_handle, 0)

		' Close the device
		'----------------------------------------------------
		TotalPhase.CheetahApi.ch_close(spi_handle)
	End Function

	Sub SPIWrite(ByRef handle As Integer, ByRef command As Byte(), ByVal commandSize As Byte, ByRef receiveArray As Byte())
		Dim transferLen As Integer
		Dim batchLen As Integer

		' --- Perform simultaneous write and read ---
		TotalPhase.CheetahApi.ch_spi_queue_clear(handle)

		TotalPhase.CheetahApi.ch_spi_queue_oe(handle, 1)
		TotalPhase.CheetahApi.ch_spi_queue_ss(handle, 1)
		TotalPhase.CheetahApi.ch_spi_queue_array(handle, commandSize, command)
		TotalPhase.CheetahApi.ch_spi_queue_ss(handle, 0)
		TotalPhase.CheetahApi.ch_spi_queue_delay_ns(handle, 5000000)
		batchLen = TotalPhase.CheetahApi.ch_spi_batch_length(handle)
		transferLen = TotalPhase.CheetahApi.ch_spi_batch_shift(handle, commandSize, receiveArray)

	End Sub


	''' <summary>
	''' Does nothing unless a valid file set gFileSize. UART modes run WriteByUart only when
	''' ComPortTextBox names a port that is present. Any other selection runs sendFileBySPI with
	''' start address 0.
	''' </summary>
	Private Sub ProgramButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgramButton.Click
		Dim result As Integer = 0


		If gFileSize = 0 Then
			RichTextBox1.SelectionColor = Color.Red

			RichTextBox1.AppendText("Please choose a valid bin file" & vbCrLf)

			RichTextBox1.SelectionColor = Color.Black

			Exit Sub
		End If

		Try
			If TypeComboBox.SelectedIndex = 0 Then

				ProgramButton.Enabled = False 'prevent accidential click
				' Matching the box against the live port list keeps WriteByUart from being handed
				' a name that no longer exists.
				If SerialPort.GetPortNames().Length > 0 Then
					For Each port As String In My.Computer.Ports.SerialPortNames
						If port = ComPortTextBox.Text Then

							WriteByUart(0)

						End If
					Next port
				Else

					ComPortTextBox.Text = "No COM"

				End If


			ElseIf TypeComboBox.SelectedIndex = 1 Then
				ProgramButton.Enabled = False 'prevent accidential click

				If SerialPort.GetPortNames().Length > 0 Then
					For Each port As String In My.Computer.Ports.SerialPortNames
						If port = ComPortTextBox.Text Then

							WriteByUart(1)
						End If

					Next port
				Else
					ComPortTextBox.Text = "No COM"
				End If

			Else
				Dongle_Code.Visible = True
				ProgramButton.Enabled = False
				Dim name As String = Me.OpenFileDialog1.FileName
				Dim bitrate As Long = 1000
				Dim cheetahPort As Short = 0
				result = sendFileBySPI(name, bitrate, cheetahPort)
				Me.OpenFileDialog1.FileName = name
			End If
		Finally
			' An exception from WriteByUart would leave the port open and the button disabled, so
			' both are put back here on every outcome.
			mySerialPort.Close()
			ProgramButton.Enabled = True
		End Try
	End Sub

	''' <summary>
	''' Switches the button text and colour and shows the controls for the chosen mode. The UART
	''' modes re-enable ComPortTextBox only if the SPI mode disabled it, and refill it with the
	''' first port then. The SPI mode runs detect_run so the adapter ID appears.
	''' </summary>
	Private Sub TypeComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TypeComboBox.SelectedIndexChanged
		If TypeComboBox.SelectedIndex = 0 Then

			RichTextBox1.AppendText("UART - MTP Write selected." & vbCrLf)
			ProgramButton.Text = "UART - MTP Write"
			ProgramButton.BackColor = Color.LightGreen
			Dongle_Code.Visible = False
			Dongle_Button.Visible = False
			CheetahID.Text = "UART"
			If ComPortTextBox.Enabled = False Then
				ComPortTextBox.Enabled = True
				If SerialPort.GetPortNames().Length > 0 Then
					ComPortTextBox.Text = SerialPort.GetPortNames()(0)
				End If
			End If

		ElseIf TypeComboBox.SelectedIndex = 1 Then
			RichTextBox1.AppendText("UART ISD Mode selected." & vbCrLf)
			ProgramButton.Text = "UART - ISD"
			ProgramButton.BackColor = Color.LightCyan
			Dongle_Code.Visible = False
			Dongle_Button.Visible = False
			CheetahID.Text = "UART"
			If ComPortTextBox.Enabled = False Then
				ComPortTextBox.Enabled = True
				If SerialPort.GetPortNames().Length > 0 Then
					ComPortTextBox.Text = SerialPort.GetPortNames()(0)
				End If
			End If
		Else
			RichTextBox1.AppendText("SPI - MTP Write selected." & vbCrLf)
			ProgramButton.Text = "SPI - MTP Write"
			ProgramButton.BackColor = Color.LightYellow
			detect_run()
			Dongle_Code.Visible = True
			Dongle_Button.Visible = True
			ComPortTextBox.Enabled = False
		End If

	End Sub

	''' <summary>
	''' Opens the port from ComPortTextBox at 4800 baud, 8N1, with no handshake. Access denied is
	''' reported and skips sending. Other exceptions from Open propagate to ProgramButton_Click,
	''' whose Finally closes the port. Mode 0 appends a loader and header and waits for a reply
	''' byte. Mode 1 sends the raw file between the tags.
	''' </summary>
	Public Sub WriteByUart(ByVal type As Byte)
		Dim result As Integer = 1

		With mySerialPort
			'' Get the COM port from the textbox and assign it to the serial port
			.PortName = ComPortTextBox.Text
			'' Set the data rate to 4800
			.BaudRate = 4800
			'' Set the number of data bits to 8
			.DataBits = 8
			'' Set parity to none
			.Parity = Parity.None
			'' Set the stop bit to one
			.StopBits = StopBits.One
			'' Set no handshake
			.Handshake = Handshake.None
			'' Attempt to open the serial port

			Try
				mySerialPort.Open()
			Catch ex As System.UnauthorizedAccessException
				RichTextBox1.SelectionColor = Color.Red

				RichTextBox1.AppendText(ComPortTextBox.Text & " access denied !" & vbCrLf)

				RichTextBox1.SelectionColor = Color.Black
				MessageBox.Show(ex.Message)
				result = 0
			End Try

		End With


		Dim lengthOffset As Integer
		' Both tags are ten ASCII characters copied into 11-byte arrays. Each tag is therefore
		' followed by one zero byte, and the image starts at offset 11.
		Dim UARTSTART(10) As Byte
		Dim UARTEND(10) As Byte
		Dim totalLength As Integer
		Dim header(7) As Byte
		Dim LoaderArray As Byte()
		Dim FileDataArray As Byte()


		Dim datalength As Integer
		Dim blockSend As Integer
		Dim textLength As Integer
		Dim k As Integer

		Dim fileSizeIndex As Integer
		Dim sum As Integer
		Dim returnCode As Byte

		If result = 1 Then

			System.Text.Encoding.ASCII.GetBytes("UARTSTART_").CopyTo(UARTSTART, 0)
			System.Text.Encoding.ASCII.GetBytes("UARTEND___").CopyTo(UARTEND, 0)


			Using loaderStream As MemoryStream = New MemoryStream(My.Resources.loader)
				Using readBinReader As BinaryReader = New BinaryReader(loaderStream)
					sum = 0
					fileSizeIndex = 0
					lengthOffset = UARTSTART.Length

					Using binReader As BinaryReader = New BinaryReader(File.Open(OpenFileDialog1.FileName, FileMode.Open, FileAccess.Read))

						datalength = CType(binReader.BaseStream.Length, Integer)
						RichTextBox1.AppendText("File Length = " & datalength & vbCrLf)
						' Dword count using the same 8 KiB steps as FileOk. For example, 8192
						' bytes give 2048.
						If datalength <= 8192 Then
							fileSizeIndex = 2048
						ElseIf datalength <= 16384 Then
							fileSizeIndex = 4096
						ElseIf datalength <= 24576 Then
							fileSizeIndex = 6144
						Else
							fileSizeIndex = 8192
						End If

						' Read loader first
						LoaderArray = readBinReader.ReadBytes(readBinReader.BaseStream.Length)
						FileDataArray = binReader.ReadBytes(binReader.BaseStream.Length)

						For k = 0 To CType(binReader.BaseStream.Length - 1, Integer)
							sum = sum + FileDataArray(k)
						Next
						' Adding 1 to Not sum yields -sum, so only its low byte matters. For
						' example, a byte sum of 0x134 stores 0xCC, and 0x34 + 0xCC = 0x100.
						sum = (Not sum) + 1

						If type = 0 Then
							' The loader is given a 2040-byte slot, so the resource must be at
							' most 2040 bytes for CopyTo to fit.
							Array.Resize(UARTSTART, UARTSTART.Length + 2040)
							LoaderArray.CopyTo(UARTSTART, lengthOffset)
							' The header gives bytes 0 and 1 the start address, low byte first,
							' from StartAddrTextBox. Bytes 2 and 3 hold the file length plus
							' 10240, low byte first. Byte 5 is the high byte of the dword count,
							' and byte 6 is the checksum byte. Bytes 4 and 7 stay 0.
							header(0) = CByte(CInt(StartAddrTextBox.Text) And &HFF)
							header(1) = CByte(CInt(StartAddrTextBox.Text) >> 8)
							header(2) = CByte((binReader.BaseStream.Length + 10240) And &HFF)
							header(3) = CByte((binReader.BaseStream.Length + 10240) >> 8)
							header(5) = CByte(fileSizeIndex >> 8)
							header(6) = CByte(sum And &HFF)
							header(7) = 0
							lengthOffset = UARTSTART.Length
							Array.Resize(UARTSTART, UARTSTART.Length + header.Length)
							header.CopyTo(UARTSTART, lengthOffset)
							lengthOffset = UARTSTART.Length
							' Space is reserved for the full padded image. The file is copied in
							' and the rest stays zero, up to 8, 16, 24 or 32 KiB.
							Array.Resize(UARTSTART, UARTSTART.Length + fileSizeIndex * 4)
							FileDataArray.CopyTo(UARTSTART, lengthOffset)
						Else
							' Mode 1 sends the file bytes as they are, with no loader, header or
							' padding.
							lengthOffset = UARTSTART.Length
							Array.Resize(UARTSTART, UARTSTART.Length + FileDataArray.Length)
							FileDataArray.CopyTo(UARTSTART, lengthOffset)
						End If

						lengthOffset = UARTSTART.Length
						Array.Resize(UARTSTART, UARTSTART.Length + UARTEND.Length)
						UARTEND.CopyTo(UARTSTART, lengthOffset)
					End Using
				End Using
			End Using

			totalLength = UARTSTART.Length
			' CInt rounds to nearest. For example, a mode 0 buffer for an 8 KiB file is 11 + 2040
			' + 8 + 8192 + 11 = 10262 bytes, and 10.262 - 0.5 rounds to 10. That sends ten
			' 1000-byte blocks here and a final write of 262 bytes below.
			blockSend = CInt(totalLength / 1000 - 0.5)
			With mySerialPort
				RichTextBox1.AppendText("Start Programming ...     ")
				For blockIndex As Integer = 0 To blockSend - 1
					.Write(UARTSTART, blockIndex * 1000, 1000)
					textLength = RichTextBox1.TextLength
					' Removes the last three characters, the previous percentage or trailing
					' spaces, so the progress figure is updated in place.
					RichTextBox1.Text = RichTextBox1.Text.Remove(textLength - 3, 3)
					RichTextBox1.AppendText(Math.Round(blockIndex * 100 / blockSend, 0) & "%")
				Next
				textLength = RichTextBox1.TextLength
				RichTextBox1.Text = RichTextBox1.Text.Remove(textLength - 3, 3)
				RichTextBox1.AppendText(vbCrLf)
				.Write(UARTSTART, blockSend * 1000, totalLength - blockSend * 1000)

				If TypeComboBox.SelectedIndex = 0 Then
					Try
						' Only mode 0 waits for a one-byte reply, for up to 1 s. On a timeout
						' returnCode stays 0 and falls through to the generic failure message.
						mySerialPort.ReadTimeout = 1000
						returnCode = CByte(mySerialPort.ReadByte())
					Catch ex As TimeoutException
						RichTextBox1.SelectionColor = Color.Red
						RichTextBox1.AppendText("** Serial port read timed out **" & vbCrLf)
						RichTextBox1.SelectionColor = Color.Black
					Finally
					End Try

					If returnCode = 92 Then
						RichTextBox1.SelectionColor = Color.Blue
						RichTextBox1.AppendText("Program Done " & vbCrLf)
						RichTextBox1.SelectionColor = Color.Black
					ElseIf returnCode = 91 Then
						RichTextBox1.SelectionColor = Color.Red
						RichTextBox1.AppendText("** Checksum Error ** " & vbCrLf)
						RichTextBox1.AppendText("Programming Fail ! " & vbCrLf)
						RichTextBox1.SelectionColor = Color.Black
					Else
						RichTextBox1.SelectionColor = Color.Red
						RichTextBox1.AppendText("Programming Fail ! " & vbCrLf)
						RichTextBox1.SelectionColor = Color.Black
					End If
				ElseIf TypeComboBox.SelectedIndex = 1 Then
					RichTextBox1.SelectionColor = Color.Blue
					RichTextBox1.AppendText("Download Completed !" & vbCrLf)
					RichTextBox1.SelectionColor = Color.Black
				End If
				.Close()
			End With

		End If

	End Sub

	''' <summary>
	''' Opens and configures the adapter exactly as sendFileBySPI does, but keeps the caller's
	''' bitrate. It then runs readFromMTPSpi over 0x800 (2048) dwords, powers down, closes, and
	''' returns -2 on open failure or the read result.
	''' </summary>
	Public Function readFileBySPI(ByRef filename As String, ByRef bitrate As Long, ByRef addr As Short) As Integer
		Dim result As Short = 0
		Dim handle As Integer = 0

		Dim cheetahPort As Integer = 0
		Dim CPOL As Byte = 0

		handle = TotalPhase.CheetahApi.ch_open(cheetahPort)
		If handle <= 0 Then
			RichTextBox1.SelectionColor = Color.Red
			RichTextBox1.AppendText("Unable to open Cheetah on port " & cheetahPort & vbCrLf)
			RichTextBox1.AppendText("Error code = " & handle & vbCrLf)
			RichTextBox1.SelectionColor = Color.Black
			readFileBySPI = -2
			Exit Function
		End If

		RichTextBox1.AppendText("Opened Cheetah device on port " & cheetahPort & vbCrLf)
		RichTextBox1.AppendText("SpiConfig " & bitrate & vbCrLf)

		TotalPhase.CheetahApi.ch_spi_configure(handle, CType(CPOL / &H2, TotalPhase.CheetahSpiPolarity), CType((CPOL And &H1), TotalPhase.CheetahSpiPhase), 0, 0)
		RichTextBox1.AppendText("SPI configuration set to mode " & CPOL & ", MSB shift, SS[2:0] active low" & vbCrLf)

		TotalPhase.CheetahApi.ch_target_power(handle, 1)
		TotalPhase.CheetahApi.ch_sleep_ms(100)
		bitrate = TotalPhase.CheetahApi.ch_spi_bitrate(handle, CType(bitrate, Integer))
		Console.WriteLine("Bitrate set to " & bitrate & " kHz")


		result = readFromMTPSpi(handle, 0, &H800)


		TotalPhase.CheetahApi.ch_target_power(handle, 0)


		' Close the device
		'----------------------------------------------------
		TotalPhase.CheetahApi.ch_close(handle)

		readFileBySPI = result

	End Function

	Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim name As String = Me.OpenFileDialog1.FileName
		Dim bitrate As Long = 2000
		Dim cheetahPort As Short = 0
		Dim result As Integer = readFileBySPI(name, bitrate, cheetahPort)
		Me.OpenFileDialog1.FileName = name
	End Sub

	Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

	End Sub

	Private Sub Dongle_Code_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Dongle_Code.TextChanged

	End Sub

	Private Sub Label10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label10.Click
	End Sub


	Private Sub Label11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


	End Sub

	Private Sub Label9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label9.Click

	End Sub

	Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

	End Sub

	''' <summary>
	''' Parses the first 16 characters of Dongle_Code as eight hex bytes. For example, "0A1B..."
	''' gives 0x0A, 0x1B and so on. Shorter text makes Substring throw. The bytes are sent through
	''' DongleWrite, which opens its own adapter.
	''' </summary>
	Private Sub Dongle_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Dongle_Button.Click
		Dim writeBuf(8) As Byte
		Dim readBuf(8) As Byte
		Dim i As Integer = 0

		For i = 0 To 7
			writeBuf(i) = Convert.ToByte(Dongle_Code.Text.Substring(i * 2, 2), 16)
		Next

		If DongleWrite(CInt(Me.Handle), writeBuf, 8, readBuf) <> 0 Then Exit Sub
		Dongle_Code.Visible = True
		RichTextBox1.AppendText("Send donggle code to device..." & vbCrLf)
	End Sub

	Private Sub ComPortTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComPortTextBox.TextChanged

	End Sub

	Private Sub Label11_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)

	End Sub

	Private Sub CheetahID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheetahID.TextChanged

	End Sub

	Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click

	End Sub

	Private Sub Dongle_Button_ClientSizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Dongle_Button.ClientSizeChanged

	End Sub

	Private Sub Label8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label8.Click

	End Sub

	Private Sub Label11_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs)

	End Sub

	Private Sub Type_display(ByVal sender As System.Object, ByVal e As System.EventArgs)


	End Sub

	''' <summary>
	''' Lists the serial ports again for Button2, like main_Load. It also writes "No COM" into the
	''' box when none exist.
	''' </summary>
	Private Sub Check_Port(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

		Dim comPortFound As Boolean = False
		Dim portNames(5) As String


		For Each port As String In My.Computer.Ports.SerialPortNames
			RichTextBox1.AppendText("COM Port Available : " & port & vbCrLf)
			comPortFound = True
		Next port


		If Not comPortFound Then
			RichTextBox1.SelectionColor = Color.Red
			RichTextBox1.AppendText("No COM port available" & vbCrLf)
			RichTextBox1.SelectionColor = Color.Black
			ComPortTextBox.Text = "No COM"
		Else
			portNames = SerialPort.GetPortNames()
			ComPortTextBox.Text = portNames(0)

		End If
	End Sub

	Private Sub Label6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label6.Click

	End Sub

	Private Sub Label12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label12.Click

	End Sub

	Private Sub EndAddrTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EndAddrTextBox.TextChanged

	End Sub

	Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click

	End Sub
End Class

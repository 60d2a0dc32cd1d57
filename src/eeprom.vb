Module eeprom
	''' <summary>
	''' Works on the target's EEPROM header that writeToMTPSpi leaves (slot 2 start address, 3 size
	''' in dwords, 4 checksum, 5 the word 90, 90, 165, 165), through the Cheetah on port 0: val 0
	''' reads slots 2 to 5 into the log, 1 writes the constant word into slot 5, 2 writes zeros
	''' into slots 2 to 5.
	''' </summary>
	Public Sub eeprom_run(ByRef val As Integer)
		Dim form As main = main.DefInstance
		Dim data(3) As Byte
		Dim handle As Integer
		Dim slot As Integer
		Dim cheetahPort As Integer = 0

		handle = TotalPhase.CheetahApi.ch_open(cheetahPort)
		If handle <= 0 Then
			form.RichTextBox1.SelectionColor = Color.Red
			form.RichTextBox1.AppendText("Unable to open Cheetah on port " & cheetahPort & vbCrLf)
			form.RichTextBox1.AppendText("Error code = " & handle & vbCrLf)
			form.RichTextBox1.SelectionColor = Color.Black
			Exit Sub
		End If

		TotalPhase.CheetahApi.ch_spi_configure(handle, TotalPhase.CheetahSpiPolarity.RisingFalling, TotalPhase.CheetahSpiPhase.SampleSetup, 0, 0)
		TotalPhase.CheetahApi.ch_target_power(handle, 1)
		TotalPhase.CheetahApi.ch_sleep_ms(100)
		TotalPhase.CheetahApi.ch_spi_bitrate(handle, 1000)

		If val = 0 Then
			For slot = 2 To 5
				form.readFromEEPROMSpi(handle, data, slot)
				form.RichTextBox1.AppendText("EEPROM slot " & slot & " : " & String.Format("{0:X2} {1:X2} {2:X2} {3:X2}", data(0), data(1), data(2), data(3)) & vbCrLf)
			Next
		ElseIf val = 1 Then
			data(0) = 90
			data(1) = 90
			data(2) = 165
			data(3) = 165
			form.writeToEEPROMSpi(handle, data, 5)
		ElseIf val = 2 Then
			For slot = 2 To 5
				form.writeToEEPROMSpi(handle, data, slot)
			Next
		End If

		TotalPhase.CheetahApi.ch_target_power(handle, 0)
		TotalPhase.CheetahApi.ch_close(handle)
	End Sub
End Module

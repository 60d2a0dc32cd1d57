' Stand-in for the MCU's serial boot loader, a device that is not on these machines. It reads the
' far end of the pseudo-terminal pair that run.sh makes and, frame after frame, collects the bytes
' from the start marker "UARTSTART_" to the end marker "UARTEND___" (each followed by a zero byte).
' A frame laid out as MTP write (2040-byte loader area, 8-byte header, image area of header byte 5
' times 1024 bytes) gets its checksum checked and the answer 92 when it is good, 91 when not; any
' other frame is ISD mode and gets no answer. It prints one line a frame on standard output.

Module Mcu
	Private Const LOADER_SIZE As Integer = 2040
	Private startMarker() As Byte = System.Text.Encoding.ASCII.GetBytes("UARTSTART_" & vbNullChar)
	Private endMarker() As Byte = System.Text.Encoding.ASCII.GetBytes("UARTEND___" & vbNullChar)

	Sub Main(ByVal args() As String)
		Dim port As New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
		Dim reply As New FileStream(args(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
		Dim received As New List(Of Byte)
		Dim buffer(4095) As Byte
		Dim count As Integer
		Dim first As Integer
		Dim last As Integer

		Do
			count = port.Read(buffer, 0, buffer.Length)
			If count <= 0 Then Exit Do
			For i As Integer = 0 To count - 1
				received.Add(buffer(i))
			Next
			Do
				first = Find(received, startMarker, 0)
				If first < 0 Then Exit Do
				last = Find(received, endMarker, first + startMarker.Length)
				If last < 0 Then Exit Do
				Answer(received.GetRange(first + startMarker.Length, last - first - startMarker.Length).ToArray(), reply)
				received.RemoveRange(0, last + endMarker.Length)
			Loop
		Loop
	End Sub

	Private Function Find(ByVal data As List(Of Byte), ByVal marker() As Byte, ByVal from As Integer) As Integer
		For i As Integer = from To data.Count - marker.Length
			Dim k As Integer = 0
			While k < marker.Length AndAlso data(i + k) = marker(k)
				k = k + 1
			End While
			If k = marker.Length Then Return i
		Next
		Return -1
	End Function

	Private Sub Answer(ByVal frame() As Byte, ByVal reply As FileStream)
		Dim header As Integer = LOADER_SIZE
		If frame.Length < header + 8 OrElse frame.Length <> header + 8 + frame(header + 5) * 1024 Then
			Console.WriteLine("ISD mode: image " & frame.Length & " bytes, no answer")
			Exit Sub
		End If

		Dim length As Integer = frame(header + 2) + frame(header + 3) * 256 - 10240
		Dim sum As Integer = frame(header + 6)
		Dim code As Byte = 91
		If length >= 0 AndAlso length <= frame(header + 5) * 1024 Then
			For i As Integer = 0 To length - 1
				sum = sum + frame(header + 8 + i)
			Next
			If (sum And &HFF) = 0 Then code = 92
		End If
		Console.WriteLine("MTP write: image " & length & " bytes, start address " & (frame(header) + frame(header + 1) * 256) & ", answer " & code)
		reply.WriteByte(code)
		reply.Flush()
	End Sub
End Module

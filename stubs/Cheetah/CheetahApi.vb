' Stand-in for the .NET binding of Total Phase's Cheetah USB-to-SPI adapter, a device that is not
' on these machines. It holds only the members the programmer calls.
' Adapters come from the environment variable CHEETAH_DEVICES, read at each call: unique IDs
' separated by commas, the n-th on port n; none when it is unset or empty. Each SPI batch is
' printed on standard output (slave-select mask and the bytes sent, in hex), and every byte clocked
' in reads &HFF (MISO idle high). A handle that is not open gives a negative code.

Public Enum CheetahSpiPolarity
	RisingFalling = 0
	FallingRising = 1
End Enum

Public Enum CheetahSpiPhase
	SampleSetup = 0
	SetupSample = 1
End Enum

Public Class CheetahApi
	Public Const CH_PORT_NOT_FREE As UShort = &H8000US
	Private Const NOT_OPEN As Integer = -1

	' The bytes queued and the slave-select mask of each open handle; handle n is port n - 1.
	Private Shared queues As New Dictionary(Of Integer, List(Of Byte))
	Private Shared masks As New Dictionary(Of Integer, Byte)

	Private Shared Function DeviceIds() As String()
		Dim text As String = Environment.GetEnvironmentVariable("CHEETAH_DEVICES")
		If String.IsNullOrEmpty(text) Then Return New String() {}
		Return text.Split(","c)
	End Function

	Public Shared Function ch_find_devices_ext(ByVal num_devices As Integer, ByVal devices() As UShort, ByVal num_ids As Integer, ByVal unique_ids() As UInteger) As Integer
		Dim ids() As String = DeviceIds()
		For i As Integer = 0 To ids.Length - 1
			If i < num_devices Then
				devices(i) = CUShort(i)
				If queues.ContainsKey(i + 1) Then devices(i) = devices(i) Or CH_PORT_NOT_FREE
			End If
			If i < num_ids Then unique_ids(i) = CUInt(ids(i).Trim())
		Next
		Return ids.Length
	End Function

	Public Shared Function ch_open(ByVal port As Integer) As Integer
		If port < 0 OrElse port >= DeviceIds().Length OrElse queues.ContainsKey(port + 1) Then Return NOT_OPEN
		queues(port + 1) = New List(Of Byte)
		masks(port + 1) = 0
		Return port + 1
	End Function

	Public Shared Function ch_close(ByVal handle As Integer) As Integer
		If Not queues.Remove(handle) Then Return NOT_OPEN
		Return 0
	End Function

	Public Shared Function ch_spi_configure(ByVal handle As Integer, ByVal polarity As CheetahSpiPolarity, ByVal phase As CheetahSpiPhase, ByVal bitorder As Integer, ByVal ss_polarity As Byte) As Integer
		If Not queues.ContainsKey(handle) Then Return NOT_OPEN
		Return 0
	End Function

	Public Shared Function ch_target_power(ByVal handle As Integer, ByVal power As Byte) As Integer
		If Not queues.ContainsKey(handle) Then Return NOT_OPEN
		Return power
	End Function

	Public Shared Function ch_sleep_ms(ByVal milliseconds As Integer) As Integer
		System.Threading.Thread.Sleep(milliseconds)
		Return milliseconds
	End Function

	Public Shared Function ch_spi_bitrate(ByVal handle As Integer, ByVal bitrate_khz As Integer) As Integer
		If Not queues.ContainsKey(handle) Then Return NOT_OPEN
		Return bitrate_khz
	End Function

	Public Shared Function ch_spi_queue_clear(ByVal handle As Integer) As Integer
		If Not queues.ContainsKey(handle) Then Return NOT_OPEN
		queues(handle).Clear()
		masks(handle) = 0
		Return 0
	End Function

	Public Shared Function ch_spi_queue_oe(ByVal handle As Integer, ByVal oe As Byte) As Integer
		If Not queues.ContainsKey(handle) Then Return NOT_OPEN
		Return 0
	End Function

	Public Shared Function ch_spi_queue_ss(ByVal handle As Integer, ByVal active As Byte) As Integer
		If Not queues.ContainsKey(handle) Then Return NOT_OPEN
		If active <> 0 Then masks(handle) = active
		Return 0
	End Function

	Public Shared Function ch_spi_queue_array(ByVal handle As Integer, ByVal num_bytes As Integer, ByVal data_out() As Byte) As Integer
		If Not queues.ContainsKey(handle) Then Return NOT_OPEN
		For i As Integer = 0 To num_bytes - 1
			queues(handle).Add(data_out(i))
		Next
		Return num_bytes
	End Function

	Public Shared Function ch_spi_queue_delay_ns(ByVal handle As Integer, ByVal nanoseconds As Integer) As Integer
		If Not queues.ContainsKey(handle) Then Return NOT_OPEN
		Return nanoseconds
	End Function

	Public Shared Function ch_spi_batch_length(ByVal handle As Integer) As Integer
		If Not queues.ContainsKey(handle) Then Return NOT_OPEN
		Return queues(handle).Count
	End Function

	Public Shared Function ch_spi_batch_shift(ByVal handle As Integer, ByVal num_bytes As Integer, ByVal data_in() As Byte) As Integer
		If Not queues.ContainsKey(handle) Then Return NOT_OPEN
		Dim sent As List(Of Byte) = queues(handle)
		Dim n As Integer = Math.Min(num_bytes, sent.Count)
		Console.WriteLine("SPI ss=" & Hex(masks(handle)) & ": " & String.Join(" ", sent.ConvertAll(Function(b) b.ToString("X2"))))
		For i As Integer = 0 To n - 1
			data_in(i) = &HFF
		Next
		Return n
	End Function
End Class

' Asks the Windows CE kernel for the device's hardware ID through KernelIoControl and turns the
' returned buffer into a hex string. The IOCTL code is built from the shared fields, and header
' offsets in the reply locate the bytes that get formatted.
Imports System.Runtime.InteropServices
Imports System.Text

Class DeviceManager
    Private Declare Function KernelIoControl Lib "coredll.dll" _
        (ByVal IoControlCode As Integer, _
        ByVal InputBuffer As IntPtr, _
        ByVal InputBufferSize As Integer, _
        ByVal OutputBuffer() As Byte, _
        ByVal OutputBufferSize As Integer, _
        ByRef BytesReturned As Integer) As Boolean
    Private Shared FILE_DEVICE_HAL As Integer = &H101
    Private Shared FILE_ANY_ACCESS As Integer = 0
    Private Shared METHOD_BUFFERED As Integer = 0
    ''' <summary>
    ''' Packed like the Windows CTL_CODE macro: &amp;H101 &lt;&lt; 16 is &amp;H1010000 and 21
    ''' &lt;&lt; 2 is &amp;H54, giving &amp;H1010054.
    ''' </summary>
    Private Shared IOCTL_HAL_GET_DEVICEID As Integer = _
        ((FILE_DEVICE_HAL << 16) Or (FILE_ANY_ACCESS << 14) Or (21 << 2) Or METHOD_BUFFERED)
    Public Shared Function GetDeviceID() As String
        ' Upper bound 255 gives 256 bytes, the size passed to the call.
        Dim outbuff(255) As Byte
        Dim outsize As Integer = outbuff.Length
        Dim bytesreturned As Integer = 0
        If KernelIoControl(IOCTL_HAL_GET_DEVICEID, IntPtr.Zero, 0, outbuff, outsize, bytesreturned) = False Then
            ' Callers get Nothing, not an exception, when the kernel call fails.
            Return Nothing

        End If
        ' Header integers at byte offsets 4, 12 and 16 give the start of the formatted field, the
        ' start of the raw bytes and their count.
        Dim devIDoffset As Integer = BitConverter.ToInt32(outbuff, 4)
        Dim preSize As Integer = BitConverter.ToInt32(outbuff, 12)
        Dim rawSize As Integer = BitConverter.ToInt32(outbuff, 16)
        Dim sb As New StringBuilder
        sb.Append(String.Format("{0:X8}-{1:X4}-{2:X4}-{3:X4}-", _
            BitConverter.ToInt32(outbuff, devIDoffset), _
            BitConverter.ToInt16(outbuff, devIDoffset + 4), _
            BitConverter.ToInt16(outbuff, devIDoffset + 6), _
            BitConverter.ToInt16(outbuff, devIDoffset + 8)))
        ' Each raw byte becomes two hex digits; with rawSize 0 nothing follows the trailing dash.
        For i As Integer = preSize To preSize + rawSize - 1
            sb.Append(String.Format("{0:X2}", outbuff(i)))
        Next
        Return sb.ToString()

    End Function

End Class

' Stand-in for the outside Rs232 serial-port class, which can't be had here. It hands on to
' System.IO.Ports.SerialPort and has only the members that frmMain calls. Port n is "COM" & n;
' where the environment variable COM_PORT_DIR names a folder, port n is the file COMn in it
' (for instance a link to a pseudo-terminal).
Public Class Rs232
    Public Enum DataParity
        Parity_None = IO.Ports.Parity.None
    End Enum

    Public Enum DataStopBit
        StopBit_1 = IO.Ports.StopBits.One
    End Enum

    Private Const ReadTimeoutMs = 500
    Private port As IO.Ports.SerialPort
    Private received As Byte() = New Byte() {}

    Private Shared Function PortName(ByVal port As Integer) As String
        Dim folder As String = Environment.GetEnvironmentVariable("COM_PORT_DIR")
        If String.IsNullOrEmpty(folder) Then Return "COM" & port
        Return IO.Path.Combine(folder, "COM" & port)
    End Function

    ''' <summary>True when the port is there and can be opened now.</summary>
    Public Shared Function IsPortAvailable(ByVal port As Integer) As Boolean
        Try
            Using probe As New IO.Ports.SerialPort(PortName(port))
                probe.Open()
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Sub Open(ByVal port As Integer, ByVal baudRate As Integer, ByVal dataBits As Integer, ByVal parity As DataParity, ByVal stopBit As DataStopBit, ByVal bufferSize As Integer)
        Me.port = New IO.Ports.SerialPort(PortName(port), baudRate, CType(parity, IO.Ports.Parity), dataBits, CType(stopBit, IO.Ports.StopBits))
        Me.port.ReadTimeout = ReadTimeoutMs
        Me.port.Open()
    End Sub

    Public Sub Write(ByVal data As Byte())
        port.Write(data, 0, data.Length)
    End Sub

    ''' <summary>Waits up to the read timeout for count bytes; InputStream then holds those read.</summary>
    Public Function Read(ByVal count As Integer) As Integer
        Dim buffer(count - 1) As Byte
        Dim total As Integer
        Try
            While total < count
                total += port.Read(buffer, total, count - total)
            End While
        Catch ex As TimeoutException
        End Try
        ReDim Preserve buffer(total - 1)
        received = buffer
        Return total
    End Function

    Public ReadOnly Property InputStream() As Byte()
        Get
            Return received
        End Get
    End Property

    Public Sub ClearInputBuffer()
        port.DiscardInBuffer()
    End Sub

    ''' <summary>Closes the port; a port that was never opened is left as it is.</summary>
    Public Sub Close()
        If port IsNot Nothing Then port.Close()
        port = Nothing
    End Sub
End Class

''' <summary>
''' Stand-in for System.IO.Ports.SerialPort, compiled in only off Windows: Mono's SerialPort cannot
''' open a pseudo-terminal and never raises DataReceived. PortName is a device path; stty sets the
''' line, and a background thread reads it and raises DataReceived for each byte, as a real port
''' does when a reply comes in over the line at a normal baud rate.
''' </summary>
Public Class SerialPort
    Public Event DataReceived As IO.Ports.SerialDataReceivedEventHandler

    Public Property PortName As String
    Public Property BaudRate As Integer = 9600
    Public Property Parity As IO.Ports.Parity = IO.Ports.Parity.None
    Public Property DataBits As Integer = 8
    Public Property StopBits As IO.Ports.StopBits = IO.Ports.StopBits.One
    Public Property DtrEnable As Boolean
    Public Property ReadTimeout As Integer
    Public Property WriteTimeout As Integer

    Private Input, Output As IO.FileStream
    Private ReadOnly Received As New Queue(Of Byte)

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return Output IsNot Nothing
        End Get
    End Property

    Public Sub Open()
        Dim Line As String = "raw -echo min 0 time 1 " & BaudRate & " cs" & DataBits &
            If(StopBits = IO.Ports.StopBits.Two, " cstopb", " -cstopb") &
            If(Parity = IO.Ports.Parity.None, " -parenb", If(Parity = IO.Ports.Parity.Odd, " parenb parodd", " parenb -parodd"))
        Dim Port As New IO.FileStream(PortName, IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
        Dim Stty As Process = Process.Start(New ProcessStartInfo("stty", "-F " & PortName & " " & Line) With {
            .UseShellExecute = False, .RedirectStandardError = True})
        Dim Message As String = Stty.StandardError.ReadToEnd()
        Stty.WaitForExit()
        If Stty.ExitCode <> 0 Then
            Port.Dispose()
            Throw New IO.IOException(Message)
        End If
        Output = Port
        Input = New IO.FileStream(PortName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1)
        Dim Reader As New Threading.Thread(AddressOf Read_Port) With {.IsBackground = True}
        Reader.Start(Input)
    End Sub

    Public Sub Close()
        Input.Dispose()
        Output.Dispose()
        Input = Nothing
        Output = Nothing
    End Sub

    Public Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
        Output.Write(buffer, offset, count)
        Output.Flush()
    End Sub

    Public ReadOnly Property BytesToRead As Integer
        Get
            SyncLock Received
                Return Received.Count
            End SyncLock
        End Get
    End Property

    Public Function ReadByte() As Integer
        SyncLock Received
            Return Received.Dequeue()
        End SyncLock
    End Function

    ' "min 0 time 1" makes each read return after 0.1 s without data, so the thread sees Close.
    Private Sub Read_Port(ByVal Port As Object)
        Dim Buffer(255) As Byte
        Dim Count As Integer
        Try
            Do While Port Is Input
                Count = CType(Port, IO.FileStream).Read(Buffer, 0, Buffer.Length)
                For i = 0 To Count - 1
                    SyncLock Received
                        Received.Enqueue(Buffer(i))
                    End SyncLock
                    RaiseEvent DataReceived(Me, Nothing)
                Next
            Loop
        Catch ex As ObjectDisposedException
        End Try
    End Sub
End Class

Imports System.IO.Ports
Imports System.Net.Sockets

''' <summary>
''' Shared Modbus master state: the last reply in RecvData, the active link in Comm_Type, and the
''' error flags read by the screens after each call.
''' </summary>
Module Communication

#Region ": Public Variables"
    Public Comm_Type As String
    Public Port_Open As Boolean
    Public Data_Updated As Boolean

    Private ETH_Comm_Count As Int32        'Transaction ID counter for Ethernet. Some Slave devices check this field.
    Public SlaveID As Integer
    Public Time_Out As Double
    Public exceptionError, crcError, timeoutError As Byte

#Region "Comm Port As Public Variables"
    Public WithEvents Serial_Port As New SerialPort
    Public ETH_Port As New TcpClient

    Public Output(256), RecvData(256) As Byte

    Private CRCHigh, CRCLow As Byte
    Private Recv_Count, Reply_Length As Integer     'Bytes of the serial reply received so far, and its length when whole

#End Region


#End Region

#Region ":Public Subs and Functions"

    '------------------------------------------------------------------
    'Description: Opens a Serial Port
    '  Arguments: PortName:    Name of the port. (i.e.: COM1)
    '             BaudRate:    Selected Baud Rate. (i.e.:9200)
    '             Parity:      Parity of the connection. (i.e.: Even)
    '             TimeOut:     TimeOut of the Serial connection. (i.e.: 2000)
    '      Usage: If(Open_Serial("COM1", 9600, "None", 2000)) Then
    '   Version: 1.0
    '   Created: 02/03/09
    '----------------------------------------------
    '**************Modified************************
    '----------------------------------------------
    '   Version:
    ' Modifired:
    '   Reason:
    '------------------------------------------------------------------
    Public Function Open_Serial(ByVal PortName As String, ByVal BaudRate As Integer, ByVal parity As String, ByVal TimeOut As Integer) As Boolean
        ' Any failure, such as a missing or busy port, shows the message and returns False.
        On Error GoTo err

        If Serial_Port.IsOpen Then
            Call Serial_Port.Close()
        End If

        Serial_Port.PortName = PortName
        Serial_Port.BaudRate = BaudRate
        Serial_Port.DtrEnable = True
        ' Any other parity string leaves the previous Parity setting unchanged.
        Select Case parity
            Case "None"
                Serial_Port.Parity = IO.Ports.Parity.None
            Case "Even"
                Serial_Port.Parity = IO.Ports.Parity.Even
            Case "Odd"
                Serial_Port.Parity = IO.Ports.Parity.Odd
        End Select
        Serial_Port.DataBits = 8
        Serial_Port.StopBits = StopBits.One
        ' Time_Out is also the reply wait used by Output_Serial.
        Time_Out = TimeOut
        Serial_Port.ReadTimeout = TimeOut
        Serial_Port.WriteTimeout = TimeOut

        Call Serial_Port.Open()
        Call Delay_Miliseconds(200)

        If (Serial_Port.IsOpen) Then
            Comm_Type = "SERIAL"
            Return True
        End If

        Return False
err:
        MsgBox(Err.Description & vbCr & "Please verify your entries and try again.", MsgBoxStyle.Critical)
        Return False
    End Function

    '------------------------------------------------------------------
    'Description: Opens an Ethernet Port
    '  Arguments: ETH_IP_Addr:   IP Address of the connection. (i.e.: 192.168.1.25)
    '             PortNumber:  Port Number of the connection. (i.e. 502)
    '             TimeOut:     TimeOut of the Ethernet connection. (i.e. 2000)
    '      Usage: If (Open_ETH("192.168.1.25", 502, 2000)) Then
    '   Version: 1.0
    '   Created: 02/03/09
    '----------------------------------------------
    '**************Modified************************
    '----------------------------------------------
    '   Version:
    ' Modifired:
    '   Reason:
    '------------------------------------------------------------------
    Public Function Open_ETH(ByVal ETH_IP_Addr As String, ByVal PortNumber As Integer, ByVal TimeOut As Integer) As Boolean
        Call ETH_Port.Close()

        Try
            ' The constructor connects right away. The timeouts set afterwards govern only send
            ' and receive, not the connect.
            ETH_Port = New TcpClient(ETH_IP_Addr, PortNumber)
            Time_Out = TimeOut
            ETH_Port.ReceiveTimeout = TimeOut
            ETH_Port.SendTimeout = TimeOut
        Catch
            ' Leaves an unconnected client in ETH_Port, so Connected is False and the function
            ' returns False.
            ETH_Port = New TcpClient
        End Try

        Call Delay_Miliseconds(200)

        If (ETH_Port.Connected) Then
            Comm_Type = "ETH"
            Return True
        Else
            Return False
        End If
    End Function


    '------------------------------------------------------------------
    'Description: Reads data from defined Slave ID. Specified by Function Code.
    '  Arguments: Function:     The function code sent by the Master (in hex).
    '             SlaveID:      The dvice ID of the Slave.
    '             StartAddr:    The start address of what to read from.
    '             ByVal Data():        The Array of data that will be read from the Slave.
    '             Qty:          The number of addresses read from the Slave device.
    '      Usage: Read(&H4, 10, 0, Read_addrData, 3)
    '   Version: 1.0 Serial and Ethernet
    '   Created: 02/03/09
    '----------------------------------------------
    '**************Modified************************
    '----------------------------------------------
    '   Version:
    ' Modifired:
    '   Reason:
    '------------------------------------------------------------------
    Public Function Read(ByVal Funct As Byte, ByVal SlaveID As Integer, ByVal StartAddr As UInt16, ByRef Data() As UInt16, ByVal ReadQty As UInt16) As Boolean
        Dim NumOfBytes As Integer

        Dim Query(8) As Byte            'Query to be sent to Slave

        ' All three flags are reset on every call, so they describe only the latest request.
        exceptionError = 0              'Same variables are used as for writing. If any communication error, exceptionError is set to 255.
        crcError = 0
        timeoutError = 0

        ' Convert.ToByte throws OverflowException for an ID outside 0 to 255.
        Query(0) = Convert.ToByte(SlaveID)                  'The device ID of the Slave
        Query(1) = Funct                                    'The function code of the message

        Query(3) = Convert.ToByte(StartAddr And &HFF)       'The Lo byte of the address starting
        StartAddr >>= 8
        Query(2) = Convert.ToByte(StartAddr And &HFF)       'The Hi byte of the address starting

        Query(4) = 0                                        'The Quantity of Coils Hi byte
        ' The high byte is always 0, so ReadQty must be 0 to 255 or Convert.ToByte throws
        ' OverflowException.
        Query(5) = Convert.ToByte(ReadQty)                  'The Quantity of Coils Lo byte

        Call Calc_CRC(Query, 5)                             'Calculate CRC value of message
        Query(6) = CRCLow
        Query(7) = CRCHigh

        ' If no port was opened, Comm_Type matches neither branch, nothing is sent, and False is
        ' returned.
        If (Comm_Type = "SERIAL") Then
            If Output_Serial(Query, 8, ReadQty * 2 + 5) Then
                ' The reply is ID, function, byte count, then the data. For ReadQty = 3 the data
                ' sits at indices 3 to 8, so the last data index is 3 * 2 + 2 = 8 and the CRC is
                ' at 9 and 10.
                NumOfBytes = ReadQty * 2 + 2                'Index of the last data byte of the response
                Call Calc_CRC(RecvData, NumOfBytes)

                If ((CRCLow <> RecvData(NumOfBytes + 1)) Or (CRCHigh <> RecvData(NumOfBytes + 2))) Then
                    crcError = 1
                Else
                    Dim i As Integer 'This is my shot at a temp variable
                    For i = 0 To ReadQty - 1
                        ' Each register arrives high byte first. For example, RecvData(3) = &H01
                        ' and RecvData(4) = &H2C give 300.
                        Data(i) = RecvData(i * 2 + 3)       'Changed to start reading at the third element, since the first 2 are the device ID and func
                        Data(i) <<= 8
                        Data(i) += RecvData(i * 2 + 4)
                    Next
                    ' The device sets the top bit of the function code to signal an exception, and
                    ' byte 2 then holds the exception code.
                    If RecvData(1) < &H80 Then
                        Return True
                    Else
                        exceptionError = RecvData(2)
                    End If
                End If
            Else
                Return False
            End If
        ElseIf (Comm_Type = "ETH") Then
            ' No CRC check on this path. Output_Ethernet strips the 6-byte header, so RecvData has
            ' the same layout as a serial reply without the CRC, and the same indices apply.
            If Not Output_Ethernet(Query, 8) Then Return False
            Dim i As Integer 'This is my shot at a temp variable
            For i = 0 To ReadQty - 1
                Data(i) = RecvData(i * 2 + 3)
                Data(i) <<= 8
                Data(i) += RecvData(i * 2 + 4)
            Next
            If RecvData(1) < &H80 Then
                Return True
            Else
                exceptionError = RecvData(2)
            End If
        End If
        Return False
    End Function

    '------------------------------------------------------------------
    'Description: Writes Data to defined Slave address or addresses. Specified by Function Code. Single Value
    '  Arguments: Function:     The function code sent by the Master (in hex).
    '             SlaveID:      The device iD of the Slave.
    '             StartAddr:    The start address of what to write from.
    '             ByVal Data()():      The value that will be written to the Slave.
    '             Qty:          The number of addresses that will be written to the Slave device. Qty can only be 1 for this function
    '      Usage: WriteOne(&H5, 10, 21, TagDataArray(), 1)
    '   Version: 1.0 Serial and Ethernet
    '   Created: 02/03/09
    '----------------------------------------------
    '**************Modified************************
    '----------------------------------------------
    '   Version:
    ' Modifired:
    '   Reason:
    '------------------------------------------------------------------
    Public Function WriteOne(ByVal Funct As Byte, ByVal SlaveID As Integer, ByVal Address As UInt16, ByVal Data As UInt16) As Boolean
        Dim Query(8) As Byte            'Query to be sent to Slave

        exceptionError = 0              'Same variables are used as for writing. If any communication error, exceptionError is set to 255.
        crcError = 0
        timeoutError = 0

        Query(0) = Convert.ToByte(SlaveID)      'The device ID of the Slave
        Query(1) = Funct                        'The function code of the message

        Query(3) = Convert.ToByte(Address And &HFF)         'The Lo byte of the address starting
        Address >>= &H8
        Query(2) = Convert.ToByte(Address And &HFF)         'The Hi byte of the address starting

        ' The value is sent high byte at 4, low byte at 5.
        Query(5) = Convert.ToByte(Data And &HFF)            'Changed Query(6) to (5)
        Data >>= 8
        Query(4) = Convert.ToByte(Data And &HFF)            'Changed Query(5) to (4)

        Call Calc_CRC(Query, 5)                             'Calculate CRC value of message
        Query(6) = CRCLow
        Query(7) = CRCHigh

        If Comm_Type = "SERIAL" Then
            If Output_Serial(Query, 8, 8) Then
                ' A good reply echoes the 8-byte request, so the CRC over bytes 0 to 5 is compared
                ' with bytes 6 and 7.
                Call Calc_CRC(RecvData, 5)

                If ((CRCLow <> RecvData(6)) Or (CRCHigh <> RecvData(7))) Then
                    crcError = 1
                Else
                    If RecvData(1) < &H80 Then
                        Return True
                    Else
                        exceptionError = RecvData(2)
                    End If
                End If
            Else
                Return False
            End If
        ElseIf Comm_Type = "ETH" Then
            If Not Output_Ethernet(Query, 8) Then Return False
            If RecvData(1) < &H80 Then
                Return True
            Else
                exceptionError = RecvData(2)
            End If
        End If

        Return False
    End Function

    '------------------------------------------------------------------
    'Description:  Write Data to defined Slave address or addresses. Specified by Function Code. Multiple Values
    '  Arguments: Function:     The function code sent by the Master (in hex).
    '             SlaveID:      The tagged iD of the Slave.
    '             StartAddr:    The start address of what to write from.
    '             ByVal Data():        The value that will be written to the Slave.
    '             Qty:          The number of addresses that will be written to the Slave device.
    '      Usage: WriteMultiple(&H10, 10, 21, Data(), 3)
    '   Version: 1.0 Serial and Ethernet
    '   Created: 02/03/09
    '----------------------------------------------
    '**************Modified************************
    '----------------------------------------------
    '   Version:
    ' Modifired:
    '   Reason:
    '------------------------------------------------------------------
    Public Function WriteMultiple(ByVal Funct As Byte, ByVal SlaveID As Integer, ByVal StartAddr As UInt16, ByRef Data() As UInt16, ByVal Qty As UInt16) As Boolean
        'Save this is a note Commands can't be sent for more than 8 outlets/switches/relays at once.
        Dim i As UInt16
        Dim Query(128) As Byte
        Dim DataIndex, RegisterValue As UInt16

        exceptionError = 0
        crcError = 0
        timeoutError = 0

        Query(0) = Convert.ToByte(SlaveID)      'The device ID of the Slave
        Query(1) = Funct                        'The function code of the message

        Query(3) = Convert.ToByte(StartAddr And &HFF)       'Address that will start to be written to 
        StartAddr >>= 8
        Query(2) = Convert.ToByte(StartAddr And &HFF)

        Query(4) = 0                            'The Quantity of Coils Hi byte
        Query(5) = Convert.ToByte(Qty)          'The Quantity of Coils Lo byte

        Query(6) = Convert.ToByte(Qty * 2) 'Added this to account for 2 data bytes, instead of just one output.


        ' i steps 1, 3, 5 and ends at Qty * 2 + 1. For Qty = 3, i - 1 = 6, the data ends at index
        ' 12, the CRC goes at 13 and 14, and 15 bytes are sent. Qty * 2 must fit in a byte.
        For i = 1 To Qty * 2 Step 2              'Current Value = i
            ' DataIndex starts at 0 by default and indexes Data, one element per pass.
            RegisterValue = Data(DataIndex)
            ' Each value goes high byte at 6 + i, low byte at 7 + i, right after the byte count at
            ' index 6.
            Query(7 + i) = Convert.ToByte(RegisterValue And &HFF)
            RegisterValue >>= 8
            Query(6 + i) = Convert.ToByte(RegisterValue And &HFF)
            DataIndex += 1
        Next
        Call Calc_CRC(Query, 6 + (i - 1))            'The CRC is calculated from the element to the last byte of data
        Query(6 + (i - 1) + 1) = CRCLow
        Query(6 + (i - 1) + 2) = CRCHigh

        If Comm_Type = "SERIAL" Then
            If Output_Serial(Query, 9 + (i - 1), 8) Then           'This could be MESSED UP, but just A dded the empty space to the Query so that it is ok.
                ' For this function the device replies with the 8-byte echo of address and
                ' quantity, so the same check as WriteOne applies.
                Call Calc_CRC(RecvData, 5)

                If ((CRCLow <> RecvData(6)) Or (CRCHigh <> RecvData(7))) Then
                    crcError = 1
                Else
                    If RecvData(1) < &H80 Then
                        Return True
                    Else
                        exceptionError = RecvData(2)
                    End If
                End If
            Else
                Return False
            End If
        ElseIf Comm_Type = "ETH" Then
            ' The length includes the 2 CRC bytes, which Output_Ethernet drops.
            If Not Output_Ethernet(Query, 9 + (i - 1)) Then Return False 'Same as above
            If RecvData(1) < &H80 Then
                Return True
            Else
                exceptionError = RecvData(2)
            End If
        End If
        Return False
    End Function

#End Region

#Region ":Comm Port Subs and Functions"

    ''' <summary>
    ''' SerialPort raises this event on a worker thread. RecvData and Data_Updated are shared with
    ''' Output_Serial, so only one request may be outstanding at a time.
    ''' </summary>
    Public Sub Serial_Port_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles Serial_Port.DataReceived
        'Serial port Input/Output operate asynchronously. When "code" sees a response in the Serial Port receive buffer it is
        'invoked here. -Hope this helps with the "code" coding.
        'A reply can arrive in pieces, one event each. Recv_Count carries on from the last piece.
        If Recv_Count = 0 Then Array.Clear(RecvData, 0, 256) 'Clear the RecvData Array

        'Reads the incoming data from the buffer
        ' Bytes beyond the size of RecvData are still read and dropped, so the receive buffer is
        ' always drained.
        Do While (Serial_Port.BytesToRead > 0)
            Dim b As Byte = Convert.ToByte(Serial_Port.ReadByte())
            If Recv_Count < RecvData.Length Then
                RecvData(Recv_Count) = b
            End If
            Recv_Count += 1
        Loop

        ' Output_Serial waits on this flag until the reply is whole: the length it expects, or the
        ' 5 bytes of an exception reply.
        If Recv_Count >= Reply_Length Or (Recv_Count >= 5 And RecvData(1) >= &H80) Then
            Data_Updated = True     'Flags the main thread
        End If
    End Sub

    Public Function Output_Serial(ByRef data() As Byte, ByVal qty As Integer, ByVal reply_qty As Integer) As Boolean
        Dim T As Stopwatch
        If (Serial_Port.IsOpen) Then
            Data_Updated = False
            Recv_Count = 0
            Reply_Length = reply_qty
            Serial_Port.Write(data, 0, qty)                     'Writes the data to the Serial Port.
            ' Time_Out is in milliseconds. For example, 2000 gives a 2-second deadline.
            T = Stopwatch.StartNew()       'Creates a loop to control the amount of time f (the T variable) the commands are forced to be looped through.

            Do While (Not Data_Updated) And (T.ElapsedMilliseconds < Time_Out)    'Do while Data_Updated is false and T is under the time-out.
                ' Keeps the form responsive and lets the wait loop see Data_Updated change.
                Application.DoEvents()
            Loop

            If Not Data_Updated Then
                timeoutError = 1
            End If

            ' When the port is closed this line is skipped and the function returns False.
            Output_Serial = Data_Updated                            'You have to return a value from a function, and since this is
        End If                                                      'a boolean Function, the value has to be true or false.
    End Function

    Public Function Output_Ethernet(ByRef data() As Byte, ByVal qty As Integer) As Boolean
        ' qty + 4 bytes: a 6-byte header, then the message without its last 2 CRC bytes. For qty =
        ' 8, 6 + 6 = 12 bytes are sent. Bytes 2 and 3 stay 0 from allocation.
        Dim Query(qty + 3) As Byte

        Dim NetStrm As NetworkStream                    'Used from the Network Namespace
        Dim RecieveBuffer(1024) As Byte

        'Check if the ETH_Port is connected. GetStream throws on a client that is not.
        If ETH_Port.Connected Then
            NetStrm = ETH_Port.GetStream()

            If NetStrm.CanRead And NetStrm.CanWrite Then
                Dim Temp_Int32 As Int32
                Temp_Int32 = ETH_Comm_Count                             'Set temp variable to current count

                ' The transaction ID goes high byte first into bytes 0 and 1 and is taken from
                ' ETH_Comm_Count.
                Query(1) = Convert.ToByte(Temp_Int32 And &HFF)          'Low Byte of Transaction ID
                Temp_Int32 >>= &H8
                Query(0) = Convert.ToByte(Temp_Int32 And &HFF)          'High Byte of Transaction ID

                ' The high length byte Query(4) stays 0, so qty - 2 must fit in one byte.
                Query(5) = Convert.ToByte(qty - 2)                      'Given that all Commands have different Query Lengths (in bytes), it's best
                'to always send the lenght of the Query minus 2 bytes. The last 2 CRC bytes are not sent to the
                'Slave device under MODBUS TCP protocol. Yes, qty minus 2 takes care of the difference between 
                'the qty in bytes sent by the MasterCommand and the actual message to be sent to a Slave device 

                For Temp_Int32 = 6 To qty + 3                           'The loop makes the data in the Output sub an array to send over Ethernet
                    Query(Temp_Int32) = data(Temp_Int32 - 6)
                Next

                Try
                    NetStrm.Write(Query, 0, qty + 4)                    'Send Query over Network Stream
                Catch Ex As IO.IOException
                    Return False                                        'The slave dropped the link
                End Try

                Dim BytesRead As Integer
                Try
                    BytesRead = NetStrm.Read(RecieveBuffer, 0, 1024)    'Get Response
                Catch Ex As IO.IOException
                    timeoutError = 1                                    'No reply within ReceiveTimeout
                    Return False
                End Try

                Dim LastIndex As Integer
                ' RecieveBuffer(5) is the length low byte, so + 5 gives the last frame index. For
                ' length 9, bytes 6 to 14 become RecvData(0 to 8). The limit is also capped by the
                ' bytes actually read and by the size of RecvData.
                LastIndex = Math.Min(Math.Min(RecieveBuffer(5) + 5, BytesRead - 1), RecvData.Length + 5)

                For Temp_Int32 = 6 To LastIndex                         'Put relevant parts of the buffer into the main Output buffer

                    RecvData(Temp_Int32 - 6) = RecieveBuffer(Temp_Int32)
                Next
                Output_Ethernet = BytesRead > 0                         'A link that the slave closed reads 0 bytes

            Else
                MsgBox("Error with Ethernet port. Re-open Port")
                ETH_Port.Close()

            End If
        End If
    End Function

    Public Sub Calc_CRC(ByRef Output() As Byte, ByVal Count As Integer)
        'Generator polynomial for MODBUS crc
        Dim CRC, Poly As Long
        Dim n, i As Integer
        Dim flag As Boolean
        Dim b As Byte

        ' Start value &HFFFF and reflected polynomial &HA001 make this the standard Modbus CRC-16,
        ' shifted right one bit at a time.
        CRC = &HFFFF
        Poly = &HA001

        ' Count is the index of the last byte covered, not a length, so Calc_CRC(Query, 5) runs
        ' over the six bytes 0 to 5.
        For n = 0 To Count

            b = Output(n)
            CRC = CRC Xor b

            For i = 1 To 8
                flag = Convert.ToBoolean(CRC And &H1)
                CRC = CRC \ 2 'This is an integer divison

                If (flag = True) Then
                    CRC = CRC Xor Poly
                End If
            Next
        Next

        ' Modbus RTU sends the low-order byte of the CRC first, so callers store CRCLow first.
        CRCLow = Convert.ToByte(CRC Mod &H100)
        CRCHigh = Convert.ToByte(CRC \ &H100)

    End Sub

    ''' <summary>
    ''' A busy wait that keeps pumping window messages until the time is up.
    ''' </summary>
    Public Sub Delay_Miliseconds(ByVal Miliseconds As Integer)
        Dim Elapsed As Stopwatch
        Elapsed = Stopwatch.StartNew()
        Do While (Elapsed.ElapsedMilliseconds < Miliseconds)
            Application.DoEvents()
        Loop
    End Sub

#End Region

End Module

Imports Xunit

''' <summary>
''' Drives MainForm as a user would, against stubs/modbus_slave.py (slave 1, registers preset to
''' 1000 + address holding and 2000 + address input). The module's state is shared, so the tests of
''' this one class run one at a time.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' The serial helper types this device path into the port-name box. The TCP port is kept as
    ''' text because it is typed into a text box too.
    ''' </summary>
    Private Const SerialPath As String = "/tmp/guiexample-tty"
    Private Const TcpPort As String = "5020"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a fresh form, which is shown
    ''' here and closed in Dispose.
    ''' </summary>
    Private ReadOnly Form As New GuiExample.MainForm

    Public Sub New()
        ' PerformClick raises Click only when the button can be selected, and that requires the
        ' form to be shown.
        Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
    End Sub

    ''' <summary>
    ''' The default time-out of 2000 ms stays in txtTimeOut and is reused by later Ethernet opens.
    ''' </summary>
    Private Function Open_Serial_Link(Optional ByVal TimeOut As String = "2000") As String
        Form.txtPortName.Text = SerialPath
        Form.txtTimeOut.Text = TimeOut
        Form.btnOpenSerial.PerformClick()
        Return Form.txtOutcome.Text
    End Function

    Private Function Open_Ethernet_Link(ByVal PortNumber As String) As String
        Form.txtIPAddress.Text = "127.0.0.1"
        Form.txtPortNumber.Text = PortNumber
        Form.btnOpenEthernet.PerformClick()
        Return Form.txtOutcome.Text
    End Function

    ''' <summary>
    ''' Every input box is overwritten so that nothing from an earlier request carries over. Only
    ''' the write tests leave Qty empty, because the write buttons never read it.
    ''' </summary>
    Private Function Request(ByVal Button As Windows.Forms.Button, ByVal SlaveID As String, ByVal Funct As String,
                             ByVal StartAddr As String, Optional ByVal Qty As String = "", Optional ByVal Values As String = "") As String
        Form.txtSlaveID.Text = SlaveID
        Form.txtFunction.Text = Funct
        Form.txtStartAddress.Text = StartAddr
        Form.txtQuantity.Text = Qty
        Form.txtValues.Text = Values
        Button.PerformClick()
        Return Form.txtOutcome.Text
    End Function

    <Fact>
    Public Sub Serial_Reads_Holding_Registers()
        Assert.Contains("is open", Open_Serial_Link())
        ' The holding registers are preset to 1000 + address, so addresses 0 to 2 read 1000, 1001
        ' and 1002, each line ending with vbCrLf.
        Assert.Equal("Address 0: 1000" & vbCrLf & "Address 1: 1001" & vbCrLf & "Address 2: 1002" & vbCrLf,
                     Request(Form.btnRead, "1", "3", "0", "3"))
    End Sub

    <Fact>
    Public Sub Ethernet_Reads_Input_Registers()
        Assert.Contains("is open", Open_Ethernet_Link(TcpPort))
        ' Function 4 reads input registers, preset to 2000 + address, so addresses 4 and 5 give
        ' 2004 and 2005.
        Assert.Equal("Address 4: 2004" & vbCrLf & "Address 5: 2005" & vbCrLf, Request(Form.btnRead, "1", "4", "4", "2"))
    End Sub

    <Fact>
    Public Sub Serial_Writes_One_Register_Then_Reads_It_Back()
        Open_Serial_Link()
        Assert.Equal("Done.", Request(Form.btnWriteOne, "1", "6", "10", Values:="4660"))
        Assert.Equal("Address 10: 4660" & vbCrLf, Request(Form.btnRead, "1", "3", "10", "1"))
    End Sub

    <Fact>
    Public Sub Writes_Several_Registers_Then_Reads_Them_Back_On_Both_Links()
        Open_Serial_Link()
        ' "10" is hexadecimal for function 16. The value 65535 is the largest a register holds.
        Assert.Equal("Done.", Request(Form.btnWriteMultiple, "1", "10", "20", Values:="7,300,65535"))
        ' Reading back over the other link expects both links to reach the same slave registers.
        Open_Ethernet_Link(TcpPort)
        Assert.Equal("Address 20: 7" & vbCrLf & "Address 21: 300" & vbCrLf & "Address 22: 65535" & vbCrLf,
                     Request(Form.btnRead, "1", "3", "20", "3"))
        Assert.Equal("Done.", Request(Form.btnWriteMultiple, "1", "10", "30", Values:="1,2"))
        Open_Serial_Link()
        Assert.Equal("Address 30: 1" & vbCrLf & "Address 31: 2" & vbCrLf, Request(Form.btnRead, "1", "3", "30", "2"))
    End Sub

    <Fact>
    Public Sub Illegal_Address_Shows_The_Slaves_Exception_Code_On_Both_Links()
        Open_Serial_Link()
        ' Address 200 lies outside the slave's registers, so the reply carries exception code 2.
        Assert.Contains("exception code 2", Request(Form.btnRead, "1", "3", "200", "2"))
        Open_Ethernet_Link(TcpPort)
        Assert.Contains("exception code 2", Request(Form.btnWriteOne, "1", "6", "200", Values:="1"))
    End Sub

    <Fact>
    Public Sub Slave_That_Does_Not_Answer_Times_Out_On_Both_Links()
        ' Slave 7 never answers. The 300 ms time-out is left in txtTimeOut, so the Ethernet open
        ' below uses it as well.
        Open_Serial_Link("300")
        Assert.Contains("Time-out", Request(Form.btnRead, "7", "3", "0", "1"))
        Open_Ethernet_Link(TcpPort)
        Assert.Contains("Time-out", Request(Form.btnRead, "7", "3", "0", "1"))
    End Sub

    <Fact>
    Public Sub Request_Before_Any_Link_Is_Open_Sends_Nothing()
        ' Clearing the module's link type makes the form behave as though no link has been opened.
        Comm_Type = Nothing         'As at start-up
        Assert.Contains("no link is open", Request(Form.btnRead, "1", "3", "0", "1"))
    End Sub

    <Fact>
    Public Sub Ethernet_With_Nothing_Listening_Does_Not_Open_And_Sends_Nothing()
        Open_Ethernet_Link(TcpPort)
        ' Nothing listens on 5021. The failed open is expected to leave no link at all, even
        ' though 5020 was open just before.
        Assert.Contains("did not open", Open_Ethernet_Link("5021"))
        Assert.Contains("no link is open", Request(Form.btnRead, "1", "3", "0", "1"))
    End Sub

End Class

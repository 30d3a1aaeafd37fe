''' <summary>
''' The main window: opens a serial or Ethernet link and reads and writes a slave's registers
''' through the Communication module.
''' </summary>
Public Class MainForm

    ''' <summary>
    ''' The CInt conversions run before Open_Serial is called, so a non-numeric baud rate or
    ''' time-out raises an exception here and the outcome box is left unchanged.
    ''' </summary>
    Private Sub btnOpenSerial_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpenSerial.Click
        If Open_Serial(txtPortName.Text, CInt(txtBaudRate.Text), cboParity.Text, CInt(txtTimeOut.Text)) Then
            txtOutcome.Text = "Serial port " & txtPortName.Text & " is open."
        Else
            txtOutcome.Text = "Serial port " & txtPortName.Text & " did not open."
        End If
    End Sub

    Private Sub btnOpenEthernet_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpenEthernet.Click
        If Open_ETH(txtIPAddress.Text, CInt(txtPortNumber.Text), CInt(txtTimeOut.Text)) Then
            txtOutcome.Text = "Ethernet link to " & txtIPAddress.Text & ":" & txtPortNumber.Text & " is open."
        Else
            txtOutcome.Text = "Ethernet link to " & txtIPAddress.Text & ":" & txtPortNumber.Text & " did not open."
        End If
    End Sub

    Private Sub btnRead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRead.Click
        Dim StartAddr As UInt16 = CUShort(txtStartAddress.Text)
        Dim ReadQty As UInt16 = CUShort(txtQuantity.Text)
        ' VB sizes an array by its upper bound, so a quantity of 3 gives Data(2) with indices 0 to
        ' 2. A quantity of 0 widens to Integer -1, which gives an empty array and a loop that
        ' never runs.
        Dim Data(ReadQty - 1) As UInt16
        Dim Result As String = ""

        ' The function code is parsed as hexadecimal, so "3" is 3 and "10" is 16. Read fills the
        ' elements of Data in place.
        Dim Done As Boolean = Read(Convert.ToByte(txtFunction.Text, 16), CInt(txtSlaveID.Text), StartAddr, Data, ReadQty)
        ' The lines are built even when Read fails, and Show_Outcome then discards them. StartAddr
        ' + i is an Integer, so a start of 4 and a quantity of 2 give "Address 4" and "Address 5".
        For i = 0 To ReadQty - 1
            Result &= "Address " & (StartAddr + i) & ": " & Data(i) & vbCrLf
        Next
        Show_Outcome(Done, Result)
    End Sub

    Private Sub btnWriteOne_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWriteOne.Click
        ' Only txtValues is read for the value, and the quantity box plays no part in a single
        ' write.
        Show_Outcome(WriteOne(Convert.ToByte(txtFunction.Text, 16), CInt(txtSlaveID.Text), CUShort(txtStartAddress.Text), CUShort(txtValues.Text)), "Done.")
    End Sub

    Private Sub btnWriteMultiple_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWriteMultiple.Click
        ' The values box is split on commas, so "7,300,65535" becomes three registers, and
        ' Data.Length is passed as their count.
        Dim Data() As UInt16 = Array.ConvertAll(txtValues.Text.Split(","c), Function(Value) CUShort(Value))
        Show_Outcome(WriteMultiple(Convert.ToByte(txtFunction.Text, 16), CInt(txtSlaveID.Text), CUShort(txtStartAddress.Text), Data, Data.Length), "Done.")
    End Sub

    ' A request that fails leaves its reason in the module's flags; none set means nothing was sent.
    Private Sub Show_Outcome(ByVal Done As Boolean, ByVal Result As String)
        ' The flags are tested in a fixed order (exception, then CRC, then time-out), and the
        ' first one that is nonzero decides the message.
        If Done Then
            txtOutcome.Text = Result
        ElseIf exceptionError <> 0 Then
            txtOutcome.Text = "The slave answered with exception code " & exceptionError & "."
        ElseIf crcError <> 0 Then
            txtOutcome.Text = "CRC error in the reply."
        ElseIf timeoutError <> 0 Then
            txtOutcome.Text = "Time-out: the slave did not answer."
        Else
            txtOutcome.Text = "Nothing sent: no link is open."
        End If
    End Sub

End Class

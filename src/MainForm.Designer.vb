<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPortName = New System.Windows.Forms.Label
        Me.txtPortName = New System.Windows.Forms.TextBox
        Me.lblBaudRate = New System.Windows.Forms.Label
        Me.txtBaudRate = New System.Windows.Forms.TextBox
        Me.lblParity = New System.Windows.Forms.Label
        Me.cboParity = New System.Windows.Forms.ComboBox
        Me.btnOpenSerial = New System.Windows.Forms.Button
        Me.lblIPAddress = New System.Windows.Forms.Label
        Me.txtIPAddress = New System.Windows.Forms.TextBox
        Me.lblPortNumber = New System.Windows.Forms.Label
        Me.txtPortNumber = New System.Windows.Forms.TextBox
        Me.lblTimeOut = New System.Windows.Forms.Label
        Me.txtTimeOut = New System.Windows.Forms.TextBox
        Me.btnOpenEthernet = New System.Windows.Forms.Button
        Me.lblSlaveID = New System.Windows.Forms.Label
        Me.txtSlaveID = New System.Windows.Forms.TextBox
        Me.lblFunction = New System.Windows.Forms.Label
        Me.txtFunction = New System.Windows.Forms.TextBox
        Me.lblStartAddress = New System.Windows.Forms.Label
        Me.txtStartAddress = New System.Windows.Forms.TextBox
        Me.lblQuantity = New System.Windows.Forms.Label
        Me.txtQuantity = New System.Windows.Forms.TextBox
        Me.lblValues = New System.Windows.Forms.Label
        Me.txtValues = New System.Windows.Forms.TextBox
        Me.btnRead = New System.Windows.Forms.Button
        Me.btnWriteOne = New System.Windows.Forms.Button
        Me.btnWriteMultiple = New System.Windows.Forms.Button
        Me.txtOutcome = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        Me.lblPortName.Location = New System.Drawing.Point(12, 15)
        Me.lblPortName.Name = "lblPortName"
        Me.lblPortName.TabIndex = 0
        Me.lblPortName.AutoSize = True
        Me.lblPortName.Text = "Port name"
        Me.txtPortName.Location = New System.Drawing.Point(110, 12)
        Me.txtPortName.Name = "txtPortName"
        Me.txtPortName.Size = New System.Drawing.Size(150, 20)
        Me.txtPortName.TabIndex = 1
        Me.lblBaudRate.Location = New System.Drawing.Point(12, 42)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.TabIndex = 2
        Me.lblBaudRate.AutoSize = True
        Me.lblBaudRate.Text = "Baud rate"
        Me.txtBaudRate.Location = New System.Drawing.Point(110, 39)
        Me.txtBaudRate.Name = "txtBaudRate"
        Me.txtBaudRate.Size = New System.Drawing.Size(150, 20)
        Me.txtBaudRate.TabIndex = 3
        Me.txtBaudRate.Text = "9600"
        Me.lblParity.Location = New System.Drawing.Point(12, 69)
        Me.lblParity.Name = "lblParity"
        Me.lblParity.TabIndex = 4
        Me.lblParity.AutoSize = True
        Me.lblParity.Text = "Parity"
        Me.cboParity.Location = New System.Drawing.Point(110, 66)
        Me.cboParity.Name = "cboParity"
        Me.cboParity.Size = New System.Drawing.Size(150, 20)
        Me.cboParity.TabIndex = 5
        Me.cboParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboParity.Items.AddRange(New Object() {"None", "Even", "Odd"})
        Me.cboParity.SelectedIndex = 0
        Me.btnOpenSerial.Location = New System.Drawing.Point(110, 93)
        Me.btnOpenSerial.Name = "btnOpenSerial"
        Me.btnOpenSerial.Size = New System.Drawing.Size(150, 23)
        Me.btnOpenSerial.TabIndex = 6
        Me.btnOpenSerial.Text = "Open Serial"
        Me.lblIPAddress.Location = New System.Drawing.Point(290, 15)
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.lblIPAddress.TabIndex = 7
        Me.lblIPAddress.AutoSize = True
        Me.lblIPAddress.Text = "IP address"
        Me.txtIPAddress.Location = New System.Drawing.Point(390, 12)
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(150, 20)
        Me.txtIPAddress.TabIndex = 8
        Me.lblPortNumber.Location = New System.Drawing.Point(290, 42)
        Me.lblPortNumber.Name = "lblPortNumber"
        Me.lblPortNumber.TabIndex = 9
        Me.lblPortNumber.AutoSize = True
        Me.lblPortNumber.Text = "Port number"
        Me.txtPortNumber.Location = New System.Drawing.Point(390, 39)
        Me.txtPortNumber.Name = "txtPortNumber"
        Me.txtPortNumber.Size = New System.Drawing.Size(150, 20)
        Me.txtPortNumber.TabIndex = 10
        Me.txtPortNumber.Text = "502"
        Me.lblTimeOut.Location = New System.Drawing.Point(290, 69)
        Me.lblTimeOut.Name = "lblTimeOut"
        Me.lblTimeOut.TabIndex = 11
        Me.lblTimeOut.AutoSize = True
        Me.lblTimeOut.Text = "Time-out (ms)"
        Me.txtTimeOut.Location = New System.Drawing.Point(390, 66)
        Me.txtTimeOut.Name = "txtTimeOut"
        Me.txtTimeOut.Size = New System.Drawing.Size(150, 20)
        Me.txtTimeOut.TabIndex = 12
        Me.txtTimeOut.Text = "2000"
        Me.btnOpenEthernet.Location = New System.Drawing.Point(390, 93)
        Me.btnOpenEthernet.Name = "btnOpenEthernet"
        Me.btnOpenEthernet.Size = New System.Drawing.Size(150, 23)
        Me.btnOpenEthernet.TabIndex = 13
        Me.btnOpenEthernet.Text = "Open Ethernet"
        Me.lblSlaveID.Location = New System.Drawing.Point(12, 150)
        Me.lblSlaveID.Name = "lblSlaveID"
        Me.lblSlaveID.TabIndex = 14
        Me.lblSlaveID.AutoSize = True
        Me.lblSlaveID.Text = "Slave ID"
        Me.txtSlaveID.Location = New System.Drawing.Point(110, 147)
        Me.txtSlaveID.Name = "txtSlaveID"
        Me.txtSlaveID.Size = New System.Drawing.Size(150, 20)
        Me.txtSlaveID.TabIndex = 15
        Me.lblFunction.Location = New System.Drawing.Point(12, 177)
        Me.lblFunction.Name = "lblFunction"
        Me.lblFunction.TabIndex = 16
        Me.lblFunction.AutoSize = True
        Me.lblFunction.Text = "Function (hex)"
        Me.txtFunction.Location = New System.Drawing.Point(110, 174)
        Me.txtFunction.Name = "txtFunction"
        Me.txtFunction.Size = New System.Drawing.Size(150, 20)
        Me.txtFunction.TabIndex = 17
        Me.lblStartAddress.Location = New System.Drawing.Point(12, 204)
        Me.lblStartAddress.Name = "lblStartAddress"
        Me.lblStartAddress.TabIndex = 18
        Me.lblStartAddress.AutoSize = True
        Me.lblStartAddress.Text = "Start address"
        Me.txtStartAddress.Location = New System.Drawing.Point(110, 201)
        Me.txtStartAddress.Name = "txtStartAddress"
        Me.txtStartAddress.Size = New System.Drawing.Size(150, 20)
        Me.txtStartAddress.TabIndex = 19
        Me.lblQuantity.Location = New System.Drawing.Point(12, 231)
        Me.lblQuantity.Name = "lblQuantity"
        Me.lblQuantity.TabIndex = 20
        Me.lblQuantity.AutoSize = True
        Me.lblQuantity.Text = "Quantity"
        Me.txtQuantity.Location = New System.Drawing.Point(110, 228)
        Me.txtQuantity.Name = "txtQuantity"
        Me.txtQuantity.Size = New System.Drawing.Size(150, 20)
        Me.txtQuantity.TabIndex = 21
        Me.lblValues.Location = New System.Drawing.Point(12, 258)
        Me.lblValues.Name = "lblValues"
        Me.lblValues.TabIndex = 22
        Me.lblValues.AutoSize = True
        Me.lblValues.Text = "Values"
        Me.txtValues.Location = New System.Drawing.Point(110, 255)
        Me.txtValues.Name = "txtValues"
        Me.txtValues.Size = New System.Drawing.Size(430, 20)
        Me.txtValues.TabIndex = 23
        Me.btnRead.Location = New System.Drawing.Point(390, 147)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(150, 23)
        Me.btnRead.TabIndex = 24
        Me.btnRead.Text = "Read"
        Me.btnWriteOne.Location = New System.Drawing.Point(390, 174)
        Me.btnWriteOne.Name = "btnWriteOne"
        Me.btnWriteOne.Size = New System.Drawing.Size(150, 23)
        Me.btnWriteOne.TabIndex = 25
        Me.btnWriteOne.Text = "Write One"
        Me.btnWriteMultiple.Location = New System.Drawing.Point(390, 201)
        Me.btnWriteMultiple.Name = "btnWriteMultiple"
        Me.btnWriteMultiple.Size = New System.Drawing.Size(150, 23)
        Me.btnWriteMultiple.TabIndex = 26
        Me.btnWriteMultiple.Text = "Write Multiple"
        Me.txtOutcome.Location = New System.Drawing.Point(12, 288)
        Me.txtOutcome.Name = "txtOutcome"
        Me.txtOutcome.Size = New System.Drawing.Size(528, 160)
        Me.txtOutcome.TabIndex = 27
        Me.txtOutcome.Multiline = True
        Me.txtOutcome.ReadOnly = True
        Me.txtOutcome.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(552, 459)
        Me.Controls.Add(Me.lblPortName)
        Me.Controls.Add(Me.txtPortName)
        Me.Controls.Add(Me.lblBaudRate)
        Me.Controls.Add(Me.txtBaudRate)
        Me.Controls.Add(Me.lblParity)
        Me.Controls.Add(Me.cboParity)
        Me.Controls.Add(Me.btnOpenSerial)
        Me.Controls.Add(Me.lblIPAddress)
        Me.Controls.Add(Me.txtIPAddress)
        Me.Controls.Add(Me.lblPortNumber)
        Me.Controls.Add(Me.txtPortNumber)
        Me.Controls.Add(Me.lblTimeOut)
        Me.Controls.Add(Me.txtTimeOut)
        Me.Controls.Add(Me.btnOpenEthernet)
        Me.Controls.Add(Me.lblSlaveID)
        Me.Controls.Add(Me.txtSlaveID)
        Me.Controls.Add(Me.lblFunction)
        Me.Controls.Add(Me.txtFunction)
        Me.Controls.Add(Me.lblStartAddress)
        Me.Controls.Add(Me.txtStartAddress)
        Me.Controls.Add(Me.lblQuantity)
        Me.Controls.Add(Me.txtQuantity)
        Me.Controls.Add(Me.lblValues)
        Me.Controls.Add(Me.txtValues)
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.btnWriteOne)
        Me.Controls.Add(Me.btnWriteMultiple)
        Me.Controls.Add(Me.txtOutcome)
        Me.Name = "MainForm"
        Me.Text = "GuiExample"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblPortName As System.Windows.Forms.Label
    Friend WithEvents txtPortName As System.Windows.Forms.TextBox
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents txtBaudRate As System.Windows.Forms.TextBox
    Friend WithEvents lblParity As System.Windows.Forms.Label
    Friend WithEvents cboParity As System.Windows.Forms.ComboBox
    Friend WithEvents btnOpenSerial As System.Windows.Forms.Button
    Friend WithEvents lblIPAddress As System.Windows.Forms.Label
    Friend WithEvents txtIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblPortNumber As System.Windows.Forms.Label
    Friend WithEvents txtPortNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblTimeOut As System.Windows.Forms.Label
    Friend WithEvents txtTimeOut As System.Windows.Forms.TextBox
    Friend WithEvents btnOpenEthernet As System.Windows.Forms.Button
    Friend WithEvents lblSlaveID As System.Windows.Forms.Label
    Friend WithEvents txtSlaveID As System.Windows.Forms.TextBox
    Friend WithEvents lblFunction As System.Windows.Forms.Label
    Friend WithEvents txtFunction As System.Windows.Forms.TextBox
    Friend WithEvents lblStartAddress As System.Windows.Forms.Label
    Friend WithEvents txtStartAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblQuantity As System.Windows.Forms.Label
    Friend WithEvents txtQuantity As System.Windows.Forms.TextBox
    Friend WithEvents lblValues As System.Windows.Forms.Label
    Friend WithEvents txtValues As System.Windows.Forms.TextBox
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents btnWriteOne As System.Windows.Forms.Button
    Friend WithEvents btnWriteMultiple As System.Windows.Forms.Button
    Friend WithEvents txtOutcome As System.Windows.Forms.TextBox
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSerialPortConfig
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
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rbtnSerial = New System.Windows.Forms.RadioButton
        Me.numComPort = New System.Windows.Forms.NumericUpDown
        Me.lblBaudRate = New System.Windows.Forms.Label
        Me.cmbBaudRate = New System.Windows.Forms.ComboBox
        Me.lblDataBit = New System.Windows.Forms.Label
        Me.cmbDataBit = New System.Windows.Forms.ComboBox
        Me.lblParity = New System.Windows.Forms.Label
        Me.cmbParity = New System.Windows.Forms.ComboBox
        Me.lblStopBit = New System.Windows.Forms.Label
        Me.cmbStopBit = New System.Windows.Forms.ComboBox
        Me.rbtnNetwork = New System.Windows.Forms.RadioButton
        Me.lblIPAddress = New System.Windows.Forms.Label
        Me.txtIPAddress = New System.Windows.Forms.TextBox
        Me.lblTcpPort = New System.Windows.Forms.Label
        Me.numTcpPort = New System.Windows.Forms.NumericUpDown
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        CType(Me.numComPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTcpPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rbtnSerial
        '
        Me.rbtnSerial.Location = New System.Drawing.Point(10, 10)
        Me.rbtnSerial.Name = "rbtnSerial"
        Me.rbtnSerial.Size = New System.Drawing.Size(150, 22)
        Me.rbtnSerial.TabIndex = 0
        Me.rbtnSerial.Text = "COM port"
        '
        'numComPort
        '
        Me.numComPort.Location = New System.Drawing.Point(165, 10)
        Me.numComPort.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.numComPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numComPort.Name = "numComPort"
        Me.numComPort.Size = New System.Drawing.Size(155, 22)
        Me.numComPort.TabIndex = 1
        Me.numComPort.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblBaudRate
        '
        Me.lblBaudRate.Location = New System.Drawing.Point(10, 35)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.Size = New System.Drawing.Size(150, 22)
        Me.lblBaudRate.TabIndex = 2
        Me.lblBaudRate.Text = "Baud rate"
        '
        'cmbBaudRate
        '
        Me.cmbBaudRate.Items.AddRange(New Object() {"1200", "2400", "4800", "9600", "19200", "38400", "57600", "115200"})
        Me.cmbBaudRate.Location = New System.Drawing.Point(165, 35)
        Me.cmbBaudRate.Name = "cmbBaudRate"
        Me.cmbBaudRate.Size = New System.Drawing.Size(155, 22)
        Me.cmbBaudRate.TabIndex = 3
        '
        'lblDataBit
        '
        Me.lblDataBit.Location = New System.Drawing.Point(10, 60)
        Me.lblDataBit.Name = "lblDataBit"
        Me.lblDataBit.Size = New System.Drawing.Size(150, 22)
        Me.lblDataBit.TabIndex = 4
        Me.lblDataBit.Text = "Data bits"
        '
        'cmbDataBit
        '
        Me.cmbDataBit.Items.AddRange(New Object() {"7", "8"})
        Me.cmbDataBit.Location = New System.Drawing.Point(165, 60)
        Me.cmbDataBit.Name = "cmbDataBit"
        Me.cmbDataBit.Size = New System.Drawing.Size(155, 22)
        Me.cmbDataBit.TabIndex = 5
        '
        'lblParity
        '
        Me.lblParity.Location = New System.Drawing.Point(10, 85)
        Me.lblParity.Name = "lblParity"
        Me.lblParity.Size = New System.Drawing.Size(150, 22)
        Me.lblParity.TabIndex = 6
        Me.lblParity.Text = "Parity"
        '
        'cmbParity
        '
        Me.cmbParity.Location = New System.Drawing.Point(165, 85)
        Me.cmbParity.Name = "cmbParity"
        Me.cmbParity.Size = New System.Drawing.Size(155, 22)
        Me.cmbParity.TabIndex = 7
        '
        'lblStopBit
        '
        Me.lblStopBit.Location = New System.Drawing.Point(10, 110)
        Me.lblStopBit.Name = "lblStopBit"
        Me.lblStopBit.Size = New System.Drawing.Size(150, 22)
        Me.lblStopBit.TabIndex = 8
        Me.lblStopBit.Text = "Stop bits"
        '
        'cmbStopBit
        '
        Me.cmbStopBit.Location = New System.Drawing.Point(165, 110)
        Me.cmbStopBit.Name = "cmbStopBit"
        Me.cmbStopBit.Size = New System.Drawing.Size(155, 22)
        Me.cmbStopBit.TabIndex = 9
        '
        'rbtnNetwork
        '
        Me.rbtnNetwork.Location = New System.Drawing.Point(10, 135)
        Me.rbtnNetwork.Name = "rbtnNetwork"
        Me.rbtnNetwork.Size = New System.Drawing.Size(150, 22)
        Me.rbtnNetwork.TabIndex = 10
        Me.rbtnNetwork.Text = "Network"
        '
        'lblIPAddress
        '
        Me.lblIPAddress.Location = New System.Drawing.Point(10, 160)
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.lblIPAddress.Size = New System.Drawing.Size(150, 22)
        Me.lblIPAddress.TabIndex = 11
        Me.lblIPAddress.Text = "Server IP address"
        '
        'txtIPAddress
        '
        Me.txtIPAddress.Location = New System.Drawing.Point(165, 160)
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(155, 22)
        Me.txtIPAddress.TabIndex = 12
        '
        'lblTcpPort
        '
        Me.lblTcpPort.Location = New System.Drawing.Point(10, 185)
        Me.lblTcpPort.Name = "lblTcpPort"
        Me.lblTcpPort.Size = New System.Drawing.Size(150, 22)
        Me.lblTcpPort.TabIndex = 13
        Me.lblTcpPort.Text = "TCP port"
        '
        'numTcpPort
        '
        Me.numTcpPort.Location = New System.Drawing.Point(165, 185)
        Me.numTcpPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numTcpPort.Name = "numTcpPort"
        Me.numTcpPort.Size = New System.Drawing.Size(155, 22)
        Me.numTcpPort.TabIndex = 14
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(150, 215)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(80, 26)
        Me.btnOk.TabIndex = 15
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(240, 215)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 26)
        Me.btnCancel.TabIndex = 16
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'FSerialPortConfig
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(330, 250)
        Me.Controls.Add(Me.rbtnSerial)
        Me.Controls.Add(Me.numComPort)
        Me.Controls.Add(Me.lblBaudRate)
        Me.Controls.Add(Me.cmbBaudRate)
        Me.Controls.Add(Me.lblDataBit)
        Me.Controls.Add(Me.cmbDataBit)
        Me.Controls.Add(Me.lblParity)
        Me.Controls.Add(Me.cmbParity)
        Me.Controls.Add(Me.lblStopBit)
        Me.Controls.Add(Me.cmbStopBit)
        Me.Controls.Add(Me.rbtnNetwork)
        Me.Controls.Add(Me.lblIPAddress)
        Me.Controls.Add(Me.txtIPAddress)
        Me.Controls.Add(Me.lblTcpPort)
        Me.Controls.Add(Me.numTcpPort)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FSerialPortConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Communication"
        CType(Me.numComPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTcpPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbtnSerial As System.Windows.Forms.RadioButton
    Friend WithEvents numComPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents cmbBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents lblDataBit As System.Windows.Forms.Label
    Friend WithEvents cmbDataBit As System.Windows.Forms.ComboBox
    Friend WithEvents lblParity As System.Windows.Forms.Label
    Friend WithEvents cmbParity As System.Windows.Forms.ComboBox
    Friend WithEvents lblStopBit As System.Windows.Forms.Label
    Friend WithEvents cmbStopBit As System.Windows.Forms.ComboBox
    Friend WithEvents rbtnNetwork As System.Windows.Forms.RadioButton
    Friend WithEvents lblIPAddress As System.Windows.Forms.Label
    Friend WithEvents txtIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblTcpPort As System.Windows.Forms.Label
    Friend WithEvents numTcpPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class

''' <summary>
''' Communication settings dialog (SerialPort.Config): the Rs232 settings read from config_file
''' beside the executable, either a COM port or a network server (IP address and TCP port, Port
''' 0), with baud rate, data bits, parity and stop bits. OK saves them to config_file, or with
''' use_stream only keeps their XML for SerializedXml. Nothing can be changed unless
''' edit_enabled.
''' </summary>
Public Class FSerialPortConfig
    Inherits System.Windows.Forms.Form

    Friend WithEvents rbtnSerial As New RadioButton
    Friend WithEvents rbtnNetwork As New RadioButton
    Friend numComPort As New NumericUpDown
    Friend cmbBaudRate As New ComboBox
    Friend cmbDataBit As New ComboBox
    Friend cmbParity As New ComboBox
    Friend cmbStopBit As New ComboBox
    Friend txtIPAddress As New TextBox
    Friend numTcpPort As New NumericUpDown
    Friend WithEvents btnOk As New Button
    Friend btnCancel As New Button

    Private mRs As Rs232
    Private mConfigFile As String
    Private mUseStream As Boolean
    Private mXml As String

    Public Sub New(ByVal dict As Dallaza.Dictionary.Dictionary, ByVal edit_enabled As Boolean, ByVal config_file As String, ByVal use_stream As Boolean)
        MyBase.New()
        mConfigFile = config_file
        mUseStream = use_stream
        mRs = Rs232.DeSerializePort(config_file)
        mXml = mRs.SerializePortToXml()

        Text = dict.GetText("TXT_PORTCFG_FNAME", "Communication")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(330, 250)
        AcceptButton = btnOk
        CancelButton = btnCancel

        rbtnSerial.Text = dict.GetText("TXT_PORTCFG_SERIAL", "COM port")
        rbtnNetwork.Text = dict.GetText("TXT_PORTCFG_NETWORK", "Network")
        AddRow(0, rbtnSerial, numComPort)
        AddRow(1, New Label With {.Text = dict.GetText("TXT_PORTCFG_BAUDRATE", "Baud rate")}, cmbBaudRate)
        AddRow(2, New Label With {.Text = dict.GetText("TXT_PORTCFG_DATABIT", "Data bits")}, cmbDataBit)
        AddRow(3, New Label With {.Text = dict.GetText("TXT_PORTCFG_PARITY", "Parity")}, cmbParity)
        AddRow(4, New Label With {.Text = dict.GetText("TXT_PORTCFG_STOPBIT", "Stop bits")}, cmbStopBit)
        AddRow(5, rbtnNetwork, Nothing)
        AddRow(6, New Label With {.Text = dict.GetText("TXT_PORTCFG_IPADDRESS", "Server IP address")}, txtIPAddress)
        AddRow(7, New Label With {.Text = dict.GetText("TXT_PORTCFG_TCPPORT", "TCP port")}, numTcpPort)

        numComPort.Minimum = 1
        numComPort.Maximum = 255
        numTcpPort.Minimum = 0
        numTcpPort.Maximum = 65535
        For Each b As Integer In {1200, 2400, 4800, 9600, 19200, 38400, 57600, 115200}
            cmbBaudRate.Items.Add(b.ToString())
        Next
        cmbDataBit.Items.AddRange(New Object() {"7", "8"})
        For Each p As Rs232.DataParity In [Enum].GetValues(GetType(Rs232.DataParity))
            cmbParity.Items.Add(p)
        Next
        For Each s As Rs232.DataStopBit In [Enum].GetValues(GetType(Rs232.DataStopBit))
            cmbStopBit.Items.Add(s)
        Next

        rbtnNetwork.Checked = mRs.Port <= 0
        rbtnSerial.Checked = mRs.Port > 0
        numComPort.Value = Math.Max(1, Math.Min(255, mRs.Port))
        cmbBaudRate.Text = mRs.BaudRate.ToString()
        cmbDataBit.Text = mRs.DataBit.ToString()
        cmbParity.SelectedItem = mRs.Parity
        cmbStopBit.SelectedItem = mRs.StopBit
        txtIPAddress.Text = mRs.IPAddress
        numTcpPort.Value = Math.Max(0, Math.Min(65535, mRs.TCPPort))

        btnOk.Text = dict.GetText("TXT_OK", "OK")
        btnOk.SetBounds(150, 215, 80, 26)
        btnCancel.Text = dict.GetText("TXT_CANCEL", "Cancel")
        btnCancel.SetBounds(240, 215, 80, 26)
        btnCancel.DialogResult = DialogResult.Cancel
        Controls.Add(btnOk)
        Controls.Add(btnCancel)

        For Each c As Control In Controls
            If c IsNot btnCancel Then c.Enabled = edit_enabled
        Next
    End Sub

    Private Sub AddRow(ByVal row As Integer, ByVal caption As Control, ByVal field As Control)
        caption.SetBounds(10, 10 + row * 25, 150, 22)
        Controls.Add(caption)
        If field IsNot Nothing Then
            field.SetBounds(165, 10 + row * 25, 155, 22)
            Controls.Add(field)
        End If
    End Sub

    ''' <summary>The XML of the settings: as read, or as confirmed with OK.</summary>
    Public Function SerializedXml() As String
        Return mXml
    End Function

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        mRs.Port = If(rbtnNetwork.Checked, 0, CInt(numComPort.Value))
        mRs.BaudRate = CInt(Val(cmbBaudRate.Text))
        mRs.DataBit = CInt(Val(cmbDataBit.Text))
        If cmbParity.SelectedItem IsNot Nothing Then mRs.Parity = CType(cmbParity.SelectedItem, Rs232.DataParity)
        If cmbStopBit.SelectedItem IsNot Nothing Then mRs.StopBit = CType(cmbStopBit.SelectedItem, Rs232.DataStopBit)
        mRs.IPAddress = txtIPAddress.Text
        mRs.TCPPort = CInt(numTcpPort.Value)
        mXml = mRs.SerializePortToXml()
        If Not mUseStream Then mRs.SerializePort(mConfigFile)
        DialogResult = DialogResult.OK
    End Sub
End Class

''' <summary>
''' Communication settings dialog (SerialPort.Config): the Rs232 settings read from config_file
''' beside the executable, either a COM port or a network server (IP address and TCP port, Port
''' 0), with baud rate, data bits, parity and stop bits. OK saves them to config_file, or with
''' use_stream only keeps their XML for SerializedXml. Nothing can be changed unless
''' edit_enabled.
''' </summary>
Public Class FSerialPortConfig

#Region "Local vars"
    ''' <summary>
    ''' This dictionary is given by the caller, not looked up globally, and it supplies every
    ''' caption in FSerialPortConfig_Load.
    ''' </summary>
    Private mDictionary As Dallaza.Dictionary.Dictionary
    Private mEditEnabled As Boolean
    ''' <summary>
    ''' The constructor fills this from config_file. btnOk_Click writes the edited values back into
    ''' this same object before serializing it.
    ''' </summary>
    Private mRs As Rs232
    Private mConfigFile As String
    Private mUseStream As Boolean
    ''' <summary>
    ''' Holds the XML captured in the constructor. After Cancel it still holds those settings;
    ''' btnOk_Click replaces it, so SerializedXml always returns a value.
    ''' </summary>
    Private mXml As String
#End Region

#Region "Constants"
    Private Const DTXT_PORTCFG_FNAME As String = "Communication"
    Private Const DTXT_PORTCFG_SERIAL As String = "COM port"
    Private Const DTXT_PORTCFG_NETWORK As String = "Network"
    Private Const DTXT_PORTCFG_BAUDRATE As String = "Baud rate"
    Private Const DTXT_PORTCFG_DATABIT As String = "Data bits"
    Private Const DTXT_PORTCFG_PARITY As String = "Parity"
    Private Const DTXT_PORTCFG_STOPBIT As String = "Stop bits"
    Private Const DTXT_PORTCFG_IPADDRESS As String = "Server IP address"
    Private Const DTXT_PORTCFG_TCPPORT As String = "TCP port"
    Private Const DTXT_OK As String = "OK"
    Private Const DTXT_CANCEL As String = "Cancel"
#End Region

#Region "New"
    Public Sub New(ByVal dict As Dallaza.Dictionary.Dictionary, ByVal edit_enabled As Boolean, ByVal config_file As String, ByVal use_stream As Boolean)
        MyBase.New()
        InitializeComponent()
        mDictionary = dict
        mEditEnabled = edit_enabled
        mConfigFile = config_file
        mUseStream = use_stream
        mRs = Rs232.DeSerializePort(config_file)
        mXml = mRs.SerializePortToXml()
    End Sub
#End Region

    Private Sub FSerialPortConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = mDictionary.GetText("TXT_PORTCFG_FNAME", DTXT_PORTCFG_FNAME)
        Me.rbtnSerial.Text = mDictionary.GetText("TXT_PORTCFG_SERIAL", DTXT_PORTCFG_SERIAL)
        Me.rbtnNetwork.Text = mDictionary.GetText("TXT_PORTCFG_NETWORK", DTXT_PORTCFG_NETWORK)
        Me.lblBaudRate.Text = mDictionary.GetText("TXT_PORTCFG_BAUDRATE", DTXT_PORTCFG_BAUDRATE)
        Me.lblDataBit.Text = mDictionary.GetText("TXT_PORTCFG_DATABIT", DTXT_PORTCFG_DATABIT)
        Me.lblParity.Text = mDictionary.GetText("TXT_PORTCFG_PARITY", DTXT_PORTCFG_PARITY)
        Me.lblStopBit.Text = mDictionary.GetText("TXT_PORTCFG_STOPBIT", DTXT_PORTCFG_STOPBIT)
        Me.lblIPAddress.Text = mDictionary.GetText("TXT_PORTCFG_IPADDRESS", DTXT_PORTCFG_IPADDRESS)
        Me.lblTcpPort.Text = mDictionary.GetText("TXT_PORTCFG_TCPPORT", DTXT_PORTCFG_TCPPORT)
        Me.btnOk.Text = mDictionary.GetText("TXT_OK", DTXT_OK)
        Me.btnCancel.Text = mDictionary.GetText("TXT_CANCEL", DTXT_CANCEL)

        ' The combo items are the enum values themselves, so SelectedItem can be set straight from
        ' mRs and cast back in btnOk_Click.
        For Each p As Rs232.DataParity In [Enum].GetValues(GetType(Rs232.DataParity))
            Me.cmbParity.Items.Add(p)
        Next
        For Each s As Rs232.DataStopBit In [Enum].GetValues(GetType(Rs232.DataStopBit))
            Me.cmbStopBit.Items.Add(s)
        Next

        'Preset the settings read from the file
        Me.rbtnNetwork.Checked = mRs.Port <= 0
        ' A Port of zero or less means a network link, so exactly one of the two buttons ends up
        ' checked.
        Me.rbtnSerial.Checked = mRs.Port > 0
        ' Clamped into 1..255. A network setting with Port 0 therefore shows 1 here, and that
        ' value is only used if the user switches to COM port.
        Me.numComPort.Value = Math.Max(1, Math.Min(255, mRs.Port))
        Me.cmbBaudRate.Text = mRs.BaudRate.ToString()
        Me.cmbDataBit.Text = mRs.DataBit.ToString()
        Me.cmbParity.SelectedItem = mRs.Parity
        Me.cmbStopBit.SelectedItem = mRs.StopBit
        Me.txtIPAddress.Text = mRs.IPAddress
        ' Clamped into the TCP range 0..65535, so a value of 70000 read from the file shows as
        ' 65535.
        Me.numTcpPort.Value = Math.Max(0, Math.Min(65535, mRs.TCPPort))

        ' Only the form's direct children are set, and nested controls follow their container.
        ' Cancel is skipped so a read-only dialog can still be closed.
        For Each c As Control In Me.Controls
            If c IsNot Me.btnCancel Then c.Enabled = mEditEnabled
        Next
    End Sub

#Region "Exported functions"
    ''' <summary>The XML of the settings: as read, or as confirmed with OK.</summary>
    Public Function SerializedXml() As String
        Return mXml
    End Function
#End Region

#Region "Control events"
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' A network choice stores Port 0, which FSerialPortConfig_Load reads back as Network on
        ' the next opening.
        mRs.Port = If(Me.rbtnNetwork.Checked, 0, CInt(Me.numComPort.Value))
        ' Val reads the leading number of the text: "9600 baud" gives 9600, and text with no
        ' leading digits gives 0.
        mRs.BaudRate = CInt(Val(Me.cmbBaudRate.Text))
        mRs.DataBit = CInt(Val(Me.cmbDataBit.Text))
        ' With no item selected, the value read from the file is kept.
        If Me.cmbParity.SelectedItem IsNot Nothing Then mRs.Parity = CType(Me.cmbParity.SelectedItem, Rs232.DataParity)
        If Me.cmbStopBit.SelectedItem IsNot Nothing Then mRs.StopBit = CType(Me.cmbStopBit.SelectedItem, Rs232.DataStopBit)
        mRs.IPAddress = Me.txtIPAddress.Text
        mRs.TCPPort = CInt(Me.numTcpPort.Value)
        ' The XML is refreshed in both modes. The file on disk is rewritten only when use_stream
        ' was False.
        mXml = mRs.SerializePortToXml()
        If Not mUseStream Then mRs.SerializePort(mConfigFile)
        Me.DialogResult = DialogResult.OK
    End Sub
#End Region

End Class

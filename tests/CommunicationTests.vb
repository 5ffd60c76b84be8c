Imports System.IO
Imports System.Text.RegularExpressions
Imports Dallaza.Communication
Imports Xunit

''' <summary>The command engine through SerialPort in TCP mode against the scale stand-in.</summary>
Public Class CommunicationTests
    Inherits OpenScalePort

    ''' <summary>A command that keeps the firmware name OnValidate reads from the VER reply.</summary>
    Private Class VersionCommand
        Inherits CommCommand
        Public FirmwareName As String
        Public Sub New(ByVal port As CommPort, ByVal value As String, ByVal pattern As String)
            ' NoMatchingAnswer_TimesOut expects a command that never matches to last between 300
            ' ms and 3 s, which fits this 300 being the timeout in milliseconds.
            MyBase.New(port, "VERSION", value, 300, CommPriority.Normal, pattern)
        End Sub
        ''' <summary>
        ''' Reads the "name" group before calling the base; a pattern without that group leaves
        ''' FirmwareName empty. The first test relies on the Validated event still being raised
        ''' after this override.
        ''' </summary>
        Protected Overrides Sub OnValidate(ByVal e As CommCommandValidateEventArgs)
            FirmwareName = e.Match.Groups("name").Value
            MyBase.OnValidate(e)
        End Sub
    End Class


    <Fact>
    Public Sub MatchedAnswer_IsValidated()
        Assert.True(mPort.IsOpen())
        Dim validated As Boolean
        Dim cmd As New VersionCommand(mPort, "VER" & vbCrLf, "VER,(?<name>\w+),\d\d,\d\d,\d\d\r\n")
        AddHandler cmd.Validated, Sub(s, e) validated = True
        RunCommand(cmd)
        Assert.Equal(0, cmd.LastException.Number)
        Assert.Equal("DEMOSCL", cmd.FirmwareName)
        Assert.Equal("VER,DEMOSCL,01,02,03" & vbCrLf, cmd.Response)
        Assert.True(validated)
    End Sub

    <Fact>
    Public Sub ErrAnswer_GivesItsNumber_UnlessCheckErrIsOff()
        Dim cmd As New VersionCommand(mPort, "NOSUCH" & vbCrLf, "OK\r\n")
        Assert.Equal(CInt(CommCommandExceptionType.ERR01), RunCommand(cmd).LastException.Number)
        Dim raw As New VersionCommand(mPort, "NOSUCH" & vbCrLf, "(?<name>.*)\r\n")
        raw.CheckErr = False
        Assert.Equal(0, RunCommand(raw).LastException.Number)
        Assert.Equal("ERR01", raw.FirmwareName)
    End Sub

    <Fact>
    Public Sub NoMatchingAnswer_TimesOut()
        Dim timedOut As Boolean
        ' The pattern can never match the VER reply, so the command must end through its timeout,
        ' reporting number -1 and raising TimedOut.
        Dim cmd As New VersionCommand(mPort, "VER" & vbCrLf, "NEVER\r\n")
        AddHandler cmd.TimedOut, Sub(s, e) timedOut = True
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Assert.Equal(-1, RunCommand(cmd).LastException.Number)
        Assert.True(timedOut)
        Assert.InRange(clock.ElapsedMilliseconds, 300, 3000)
        ' The late reply of the timed out command does not spoil the next one.
        Assert.Equal("DEMOSCL", CType(RunCommand(New VersionCommand(mPort, "VER" & vbCrLf, "VER,(?<name>\w+)")), VersionCommand).FirmwareName)
    End Sub

    <Fact>
    Public Sub CommandWithoutPattern_AwaitsNothing()
        Dim cmd As New CommCommand(mPort, "TARE", "T" & vbCrLf)
        Assert.Equal(0, RunCommand(cmd).LastException.Number)
        Assert.Equal("", cmd.Response)
    End Sub

    <Fact>
    Public Sub Open_ReportsWhetherThePortOpened()
        Dim p As SerialPort = mScale.NewPort()
        Assert.True(p.Open())
        p.Close()
        ' The test expects Open to return False, not throw, for a TCP port taken from
        ' FtpTests.FreePort.
        Dim none As New SerialPort(0, 9600, 8, Rs232.DataParity.Parity_None, Rs232.DataStopBit.StopBit_1, "127.0.0.1", FtpTests.FreePort())
        Assert.False(none.Open())
    End Sub

    <Fact>
    Public Sub Read_TakesNoMoreThanAsked_AndLeavesTheRestWaiting()
        ' The stand-in serves one connection at a time.
        mPort.Close()
        Dim rs As New Rs232 With {.Port = 0, .IPAddress = "127.0.0.1", .TCPPort = mScale.Port}
        ' The raw Rs232 class is used here instead of the command engine, so reads are driven by
        ' hand.
        rs.Open()
        rs.Write("VER" & vbCrLf)
        ' The 300 ms pause lets the whole 22-byte reply "VER,DEMOSCL,01,02,03" plus CR LF arrive.
        ' Read(4) then takes only "VER,", and Read(100) returns the 18 bytes left.
        ' InputStreamString holds only what the latest read took.
        Threading.Thread.Sleep(300)
        Assert.Equal(4, rs.Read(4))
        Assert.Equal("VER,", rs.InputStreamString)
        Assert.Equal(18, rs.Read(100))
        Assert.Equal("DEMOSCL,01,02,03" & vbCrLf, rs.InputStreamString)
        rs.Close()
    End Sub

    ''' <summary>Runs a write that fails; it must end within seconds and return False.</summary>
    Private Shared Sub FailsWithinSeconds(ByVal write As Func(Of Boolean))
        ' Running the write on a task with a 10 s wait turns a hang into a failed assertion
        ' instead of a stuck test run. Result is read only after Wait returned True.
        Dim t As Threading.Tasks.Task(Of Boolean) = Threading.Tasks.Task.Run(write)
        Assert.True(t.Wait(TimeSpan.FromSeconds(10)), "the write did not end")
        Assert.False(t.Result)
    End Sub

    <Fact>
    Public Sub Writes_EndWhenEveryTryThrows()
        ' The command text holds U+4E2D, a character above U+00FF; the test expects Write to give
        ' up and return False for it.
        FailsWithinSeconds(Function() mPort.Write(New CommCommand(mPort, "WIDE", ChrW(&H4E2D) & vbCrLf)))
        ' With a COM port number the writes go to the serial functions, which are missing here
        ' and throw each time.
        mPort.Port232.Port = 1
        ' Finally sets Port back to 0, so the port is on TCP again even when an assertion throws.
        Try
            FailsWithinSeconds(Function() mPort.Write(New Byte() {65}))
            FailsWithinSeconds(Function() mPort.Write("A"))
        Finally
            mPort.Port232.Port = 0
        End Try
    End Sub

    <Fact>
    Public Sub Purge_OverTcp_SucceedsWhileOpen()
        Assert.True(mPort.Purge())
        mPort.Close()
        Assert.False(mPort.Purge())
    End Sub

End Class

Public Class StxEtxProtocolTests
    <Fact>
    Public Sub EncodeThenDecode_GivesTheMessageBack_EscapingControlBytes()
        ' The third argument lists an extra byte to escape. The assertions check that the frame
        ' starts with STX and ends with ETX, that neither 0x1B nor a second STX appears inside it,
        ' and that decoding gives all seven bytes back.
        Dim p As New StxEtxProtocol(&H1021US, &HFFFFUS, New Byte() {&H1B})
        Dim msg() As Byte = {&H41, &H2, &H3, &H10, &H1B, &H7F, &H0}
        Dim frame() As Byte = p.EncodeMessage(msg)
        Assert.Equal(CByte(&H2), frame(0))
        Assert.Equal(CByte(&H3), frame(frame.Length - 1))
        Assert.Equal(-1, Array.IndexOf(frame, CByte(&H1B)))
        Assert.Equal(-1, Array.IndexOf(frame, CByte(&H2), 1))
        Dim decoded(20) As Byte
        Dim len As Integer
        Assert.True(p.DecodeMessage(frame, frame.Length, decoded, len))
        Assert.Equal(msg, decoded.Take(len).ToArray())
    End Sub

    <Fact>
    Public Sub WrongCrcOrFraming_IsRefused()
        ' frame(1) is the first message byte, 0x31, turned into 0x30 so the CRC no longer fits.
        ' len starts at -5 so the test can see that a refused decode leaves it untouched. A bare
        ' STX ETX frame is refused as well.
        Dim p As New StxEtxProtocol(&H1021US, &H0US, Nothing)
        Dim frame() As Byte = p.EncodeMessage(New Byte() {&H31, &H32, &H33})
        Dim decoded(20) As Byte
        Dim len As Integer = -5
        frame(1) = &H30
        Assert.False(p.DecodeMessage(frame, frame.Length, decoded, len))
        Assert.Equal(-5, len)
        Assert.False(p.DecodeMessage(New Byte() {&H2, &H3}, 2, decoded, len))
        ' 0x31C3 is the well-known check value of the ASCII string "123456789" for CRC-16 with
        ' polynomial 0x1021 and initial value 0 (the XMODEM variant).
        Assert.Equal(CUShort(&H31C3), CRC16.Calculate(Text.Encoding.ASCII.GetBytes("123456789"), 9, &H1021US, 0))
    End Sub
End Class

Public Class Rs232Tests
    <Fact>
    Public Sub Settings_SavedToPortXml_ReadBack()
        Dim rs As New Rs232()
        ' A new Rs232 holds COM1 at 9600 baud, no parity, 8 data bits and 1 stop bit, as both text
        ' forms show.
        Assert.Equal("COM1 9600 N81", rs.ToString())
        Assert.Equal("COM =1 Baud =9600 parity =N data =8 stop =1", rs.Description)
        rs.Port = 0
        rs.IPAddress = "127.0.0.1"
        ' The test expects an invalid address to be ignored: the settings read back still show
        ' 127.0.0.1.
        rs.IPAddress = "not an address"
        rs.TCPPort = 4001
        rs.Parity = Rs232.DataParity.Parity_Even
        rs.SerializePort("PortTest.xml")
        ' SerializePort is given a bare file name, and the test expects the file under
        ' StartupFolder.
        Assert.True(File.Exists(Path.Combine(StartupFolder, "PortTest.xml")))
        Dim back As Rs232 = Rs232.DeSerializePort("PortTest.xml")
        Assert.Equal("TCP 127.0.0.1:4001", back.ToString())
        Assert.Equal(Rs232.DataParity.Parity_Even, back.Parity)
        Dim copy As Rs232 = back.Clone()
        ' The copy is checked by comparing the XML of both objects, not by identity.
        Assert.Equal(back.SerializePortToXml(), copy.SerializePortToXml())
        ' A file that does not exist gives the default settings instead of an exception.
        Assert.Equal("COM1 9600 N81", Rs232.DeSerializePort("Missing.xml").ToString())
    End Sub
End Class

Public Class SerialPortConfigTests
    <Fact>
    Public Sub Config_WithTheStream_KeepsTheEditedSettingsOutOfTheFile()
        Dim dict As New Dallaza.Dictionary.Dictionary(Path.Combine(StartupFolder, "None.ini"), "English")
        Dim saved As New Rs232 With {.Port = 0, .IPAddress = "127.0.0.1", .TCPPort = 4100, .BaudRate = 19200}
        saved.SerializePort("PortCfg.xml")
        Dim port As New SerialPort("PortCfg.xml")
        ' DialogCloser drives the modal dialog: it switches to serial, picks COM3 and presses OK.
        Using closer As New DialogCloser()
            closer.OnDialog = Sub(f)
                                  Dim cfg = CType(f, FSerialPortConfig)
                                  cfg.rbtnSerial.Checked = True
                                  cfg.numComPort.Value = 3
                                  cfg.btnOk.PerformClick()
                              End Sub
            ' The test expects the port to take COM3 while keeping the saved 19200 baud, and
            ' PortCfg.xml to still hold the TCP settings afterwards.
            port.Config(dict, True, "PortCfg.xml", True)
        End Using
        Assert.Equal("COM3 19200 N81", port.ToString())
        Assert.Equal("TCP 127.0.0.1:4100", Rs232.DeSerializePort("PortCfg.xml").ToString())
    End Sub
End Class

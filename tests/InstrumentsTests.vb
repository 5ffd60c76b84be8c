Imports Dallaza.Communication
Imports Dallaza.Instruments
Imports Xunit

''' <summary>Dallaza.Instruments' commands against the scale stand-in, one test a command group.</summary>
Public Class InstrumentsTests
    Inherits OpenScalePort

    ''' <summary>
    ''' A bare IPrintRow: the write commands read its fields, and ReadBlock is expected to fill in
    ''' Value.
    ''' </summary>
    Private Class Row
        Implements IPrintRow
        Public Property Index As Integer Implements IPrintRow.Index
        Public Property Value As Integer Implements IPrintRow.Value
        Public Property VectorNumber As Integer Implements IPrintRow.VectorNumber
    End Class


    <Fact>
    Public Sub Version_ReadsTheFourFields_AndVersOnlyInSetup()
        Dim ver As New Version(False)
        ver.Read(mPort)
        ' Answer keeps the raw reply including its CRLF, while the four fields are split out from
        ' it.
        Assert.Equal("VER,DEMOSCL,01,02,03" & vbCrLf, ver.Answer)
        Assert.Equal({"DEMOSCL", "01", "02", "03"}, {ver.Firmware_Name, ver.Firmware_Release, ver.Firmware_SubRelease, ver.Firmware_BugRelease})
        Assert.Equal("0000000123DEMOSCL EN20260801", RunCommand(New CommCommandRelf(mPort)).Version)
        ' A LastException.Number of 0 means the command got a reply without error.
        Assert.Equal(0, RunCommand(New CommCommandReset(mPort)).LastException.Number)
        ' Version(True) only answers in setup mode; with Retry 2 the read gives up and leaves
        ' Answer and the fields empty.
        Dim vers As New Version(True) With {.Retry = 2}
        vers.Read(mPort)
        Assert.Equal("", vers.Answer)
        Assert.Equal("", vers.Firmware_Name)
        Assert.Equal(0, RunCommand(New CommCommandGotoSetup(mPort)).LastException.Number)
        ' The same Version object succeeds once GotoSetup has switched the scale into setup.
        vers.Read(mPort)
        Assert.Equal("DEMOSCL", vers.Firmware_Name)
    End Sub

    <Fact>
    Public Sub Weight_AfterTareAndZero()
        Dim w As DataWeight = RunCommand(New CommCommandReadWeight(mPort)).Weight
        ' InvariantCulture keeps the decimal point, so "1.25" matches whatever the test machine's
        ' culture is.
        Assert.Equal({"1.25", "kg", "GS", "3"}, {w.Weight.ToString(Globalization.CultureInfo.InvariantCulture), w.Unit, w.DataType, w.NumDec.ToString()})
        Assert.True(w.Stable)
        ' After tare the reading is net ("NT") and zero; after zero it is gross ("GS") and zero.
        RunCommand(New CommCommandTare(mPort))
        w = RunCommand(New CommCommandReadWeight(mPort)).Weight
        Assert.Equal("NT", w.DataType)
        Assert.Equal(0D, w.Weight)
        RunCommand(New CommCommandZero(mPort))
        w = RunCommand(New CommCommandReadWeight(mPort)).Weight
        Assert.Equal("GS", w.DataType)
        Assert.Equal(0D, w.Weight)
    End Sub

    <Fact>
    Public Sub AlibiPID_ReadsGrossTareAndRecord_CountedInEeprom()
        Assert.Equal(0, RunCommand(New CommCommandEepromPresent(mPort)).LastException.Number)
        RunCommand(New CommCommandTare(mPort))
        ' The tare taken just before makes the tare weight equal to the gross of 1.25.
        Dim pid As CommCommandAlibiPID = RunCommand(New CommCommandAlibiPID(mPort))
        Assert.Equal("00001-000001", pid.PID)
        Assert.Equal(1.25D, pid.GrossWeight.Weight)
        Assert.Equal(1.25D, pid.TareWeight.Weight)
        Assert.Equal(3, pid.TareWeight.NumDec)
        Assert.Equal(1, pid.GrossWeight.NumScale)
        ' Each AlibiPID call stores a record, so the record number goes from 000001 to 000002.
        Assert.Equal("00001-000002", RunCommand(New CommCommandAlibiPID(mPort)).PID)
        ' Two PID calls give two records; formatting the EEPROM brings the count back to 0.
        Assert.Equal(2, RunCommand(New CommCommandEepromRecords(mPort)).NumRecords)
        Assert.Equal(0, RunCommand(New CommCommandEepromFormat(mPort)).LastException.Number)
        Assert.Equal(0, RunCommand(New CommCommandEepromRecords(mPort)).NumRecords)
    End Sub

    <Fact>
    Public Sub SerialNumber()
        Assert.Equal("20260001", RunCommand(New CommCommandSerialNumber(mPort)).SN)
    End Sub

    <Fact>
    Public Sub Headers_SetThenGet()
        Dim setEn As New CommCommandHeadersSetEnabling(mPort) With {.Enabling = 1, .Count = 3}
        Assert.Equal(0, RunCommand(setEn).LastException.Number)
        Dim getEn As CommCommandHeadersGetEnabling = RunCommand(New CommCommandHeadersGetEnabling(mPort))
        Assert.Equal({1, 3}, {getEn.Enabling, getEn.Count})
        Dim setH As New CommCommandHeadersSetHeader(mPort) With {.Number = 2, .Font = 1, .Text = "SHOP"}
        Assert.Equal(0, RunCommand(setH).LastException.Number)
        Dim getH As CommCommandHeadersGetHeader = RunCommand(New CommCommandHeadersGetHeader(mPort) With {.Number = 2})
        Assert.Equal(1, getH.Font)
        ' The header text comes back padded with spaces to 24 characters.
        Assert.Equal("SHOP".PadRight(24), getH.Text)
    End Sub

    <Fact>
    Public Sub PrintBlocks_WrittenThenRead_PackingBlocksFrom600()
        Dim plain As New Row With {.VectorNumber = 1, .Index = 4, .Value = 17}
        Assert.Equal(0, RunCommand(New CommCommandWriteBlock(mPort) With {.Block = plain}).LastException.Number)
        ' Value = (602 - 600 + 128) * 256 + 5 = 130 * 256 + 5 = 33285: the high byte 130 has 128
        ' set and encodes block 600 + 2, and the low byte is 5.
        Dim packed As New Row With {.VectorNumber = 1, .Index = 5, .Value = (602 - 600 + 128) * 256 + 5}
        Dim write As New CommCommandWriteBlock(mPort) With {.Block = packed}
        ' Value builds the line without sending it, so the packing can be checked before
        ' RunCommand sends it.
        Assert.Equal("BLCK,1,005,602,005" & vbCrLf, write.Value)
        RunCommand(write)
        Dim back As New Row With {.VectorNumber = 1, .Index = 4}
        RunCommand(New CommCommandReadBlock(mPort) With {.Block = back})
        Assert.Equal(17, back.Value)
        back = New Row With {.VectorNumber = 1, .Index = 5}
        RunCommand(New CommCommandReadBlock(mPort) With {.Block = back})
        Assert.Equal(packed.Value, back.Value)
        ' IndexLength 2 pads the vector number to two digits, giving "01".
        Assert.Equal("BLCK,01,005,602,005" & vbCrLf, New CommCommandWriteBlock(mPort) With {.Block = packed, .IndexLength = 2}.Value)
        ' A raw line writes a negative value that the typed write command is not used for here,
        ' and ReadBlock reads -5 back.
        RunCommand(New CommCommandWriteGeneric(mPort, "BLCK,1,006,-5" & vbCrLf))
        back = New Row With {.VectorNumber = 1, .Index = 6}
        RunCommand(New CommCommandReadBlock(mPort) With {.Block = back})
        Assert.Equal(-5, back.Value)
    End Sub

    <Fact>
    Public Sub SRecords_WrittenThenReadBack()
        Assert.Equal(0, RunCommand(New CommCommandSetMot(mPort, False, "0102A0FF", &H100)).LastException.Number)
        Assert.Equal(0, RunCommand(New CommCommandSetMot(mPort, True)).LastException.Number)
        Assert.Equal("0102A0FF", RunCommand(New CommCommandGetMot(mPort, False, 4, &H100)).Stream)
        ' &H104 is the start address &H100 plus the four bytes of "0102A0FF".
        Assert.Equal(&H104, RunCommand(New CommCommandGetMot(mPort, True)).Length)
        ' The bytes 05 + 00 + 00 + 00 + 10 add to &H15, and &HFF - &H15 = &HEA.
        Assert.Equal(&HEA, CheckSumMot.Calculate("0500000010"))
    End Sub

    <Fact>
    Public Sub OtherCommands_AnswerAsTheScaleDoes()
        Assert.True(RunCommand(New CommCommandCheckOiml(mPort)).IsOiml)
        Assert.Equal(&H1000, RunCommand(New CommCommandCheckOiml(mPort)).WriteAddress)
        ' A wrong password gives ERR07, while 12345 is accepted.
        Assert.Equal(CInt(CommCommandExceptionType.ERR07), RunCommand(New CommCommandUnlockPassword(mPort, 42)).LastException.Number)
        Assert.Equal(0, RunCommand(New CommCommandUnlockPassword(mPort, 12345)).LastException.Number)
        Assert.Equal(0, RunCommand(New CommCommandToBridegmode(mPort, 2)).LastException.Number)
        Assert.Equal(0, RunCommand(New CommCommandSetFormat(mPort, 7)).LastException.Number)
        ' Each SwitchSeth toggles the state, so two calls in a row give True and then False.
        Assert.True(RunCommand(New CommCommandSwitchSeth(mPort)).CommandState)
        Assert.False(RunCommand(New CommCommandSwitchSeth(mPort)).CommandState)
    End Sub

    ''' <summary>
    ''' Two S2 records; the second has no data at the address the read below uses, so its bytes are
    ''' expected at address 0.
    ''' </summary>
    Private Const SetupText As String =
        "S2080010000A0B0C0DB9" & vbCrLf &
        "S2060020007788DA" & vbCrLf

    <Fact>
    Public Sub WriteSetup_FromOpenToClose_ShiftingRecordsPastTheFlashArea()
        ' Dont_TryBaud is Shared, so its value carries over between tests; each WriteSetup test
        ' sets it explicitly.
        CommCommandWriteSetup.Dont_TryBaud = False
        Dim progress As New List(Of Integer)
        Dim ws As New CommCommandWriteSetup(mPort, SetupText)
        ' One progress event per data record sent, so two records give two events.
        AddHandler ws.ProgressChanged, Sub(s, e) progress.Add(e.Done.Length)
        ws.Start()
        ' Asserted right after Start, so the write is expected to have finished when Start
        ' returns.
        Assert.True(ws.Done)
        Assert.Equal(0, ws.LastException.Number)
        Assert.Equal(2, progress.Count)
        ' The port stays open after the write, so later commands can read the data back on it.
        Assert.True(mPort.IsOpen())
        Assert.Equal("0A0B0C0D", RunCommand(New CommCommandGetMot(mPort, False, 4, &H1000)).Stream)
        Assert.Equal("7788", RunCommand(New CommCommandGetMot(mPort, False, 2, 0)).Stream)
    End Sub

    <Fact>
    Public Sub WriteSetup_StepsOverOtherRecordsAndSendsALastRecordWithoutLineBreak()
        CommCommandWriteSetup.Dont_TryBaud = True
        ' An S0 record is put first and the last line break trimmed; two progress events mean the
        ' S0 record is not sent, and the last record still arrives.
        Dim ws As New CommCommandWriteSetup(mPort, "S0030000FC" & vbCrLf & SetupText.TrimEnd())
        Dim sends As Integer
        AddHandler ws.ProgressChanged, Sub(s, e) sends += 1
        ' Run on a task with a 30-second limit so that a write waiting for a line break fails the
        ' test instead of hanging it.
        Assert.True(Threading.Tasks.Task.Run(AddressOf ws.Start).Wait(TimeSpan.FromSeconds(30)), "the write did not end")
        Assert.True(ws.Done)
        Assert.Equal(2, sends)
        Assert.Equal("7788", RunCommand(New CommCommandGetMot(mPort, False, 2, 0)).Stream)
        ' Restores the value the other WriteSetup tests start from.
        CommCommandWriteSetup.Dont_TryBaud = False
    End Sub

    <Fact>
    Public Sub WriteSetup_TimesOutWhenTheScaleStopsAnswering()
        CommCommandWriteSetup.Dont_TryBaud = True
        RunCommand(New CommCommandWriteGeneric(mPort, "SILENT,03" & vbCrLf))
        Dim timedOut As Boolean
        ' A 200 ms timeout keeps the wait short.
        Dim ws As New CommCommandWriteSetup(mPort, SetupText) With {.TimeOut = 200}
        AddHandler ws.TimedOut, Sub(s, e) timedOut = True
        ws.Start()
        ' A timeout ends the write with -1, raises TimedOut and leaves Done False.
        Assert.Equal(-1, ws.LastException.Number)
        Assert.True(timedOut)
        Assert.False(ws.Done)
        CommCommandWriteSetup.Dont_TryBaud = False
    End Sub

End Class

Imports Dallaza.Communication

Public Class CommCommandWriteSetup
    Inherits CommCommand
    Dim SetupValue As String
    ' Set once the scale gave no answer at 115200 baud, so later write setups stay at 9600.
    Public Shared Dont_TryBaud As Boolean = False

    ''' <summary>
    ''' Returns the index in SetupValue of the hex data for address FromAdd. SetupValue is read
    ''' as S2 records, each "S2" + 2-digit count + 6-digit address + data + checksum + CRLF.
    ''' </summary>
    Public Function GetStartPos(ByVal FromAdd As Integer) As Integer
        Dim RecordAddress As Integer
        Dim Searching As Boolean
        Dim ByteCount As Integer
        Dim StartPos As Integer

        StartPos = 0
        Searching = True

        ' With FromAdd zero or less the result is 0, so writing starts with the first record.
        If FromAdd > 0 Then
            Do While Searching
                If SetupValue.Substring(StartPos, 2) = "S2" Then
                    ByteCount = CInt("&H" & SetupValue.Substring(StartPos + 2, 2))
                    RecordAddress = CInt("&H" & SetupValue.Substring(StartPos + 4, 6))
                    ' The count includes 3 address bytes and 1 checksum byte, so a record
                    ' holds ByteCount - 4 data bytes starting at RecordAddress.
                    If FromAdd >= RecordAddress AndAlso FromAdd < RecordAddress + ByteCount - 4 Then
                        ' Skips "S2", the count and the address (10 chars), then 2 chars per
                        ' byte. For example, with RecordAddress = &H1000 and FromAdd = &H1005, the
                        ' result is the record start + 20.
                        StartPos = StartPos + (FromAdd - RecordAddress) * 2 + 10
                        Searching = False
                    Else
                        ' Moves to the next record: 4 + ByteCount*2 chars plus the CRLF. For
                        ' example, ByteCount = &H14 skips 46 chars.
                        StartPos = StartPos + ByteCount * 2 + 6
                    End If
                Else
                    ' Any other record (a header or an end record) is stepped over whole.
                    StartPos = SetupValue.IndexOf(vbLf, StartPos) + 1
                    If StartPos = 0 Then StartPos = SetupValue.Length
                End If
            Loop
        End If

        Return StartPos
    End Function

    ''' <summary>
    ''' Writes SetupValue one record per line and waits for the OK for each record before
    ''' sending the next one.
    ''' </summary>
    Public Sub Start()
        Dim Setup As New System.Text.StringBuilder("")
        Dim CloseCom As Boolean
        Dim Record As String
        Dim InCom As String
        Dim InWait As Boolean
        Dim OutWaiting As Boolean
        Dim TimeStart As Double
        Dim SendSetup As Boolean
        Dim FirstSend As Boolean
        Dim RetryCount As Integer
        Dim FromWrite As Integer
        Dim ToWrite As Integer


        'The instument has to send us more data, so we must first make sure that the port is open
        If Not mCommPort.IsOpen() Then
            ' Waits until another user releases the port; DoEvents keeps the form responsive
            ' meanwhile.
            While CommPort.AlreadyInUse
                System.Windows.Forms.Application.DoEvents()
            End While
            mCommPort.Open()

            ' Only a port opened here is closed at the end.
            CloseCom = True
        End If


        'to gain time, first check if the instrument is already connected to a PC at HighBaudRate
        Dim Ver As CommCommandVer
        Dim HighBaud As CommCommandSetHighBaudRate



        Record = ""
        InCom = ""
        InWait = False
        SendSetup = True
        OutWaiting = False

        RetryCount = 5

        HighBaud = New CommCommandSetHighBaudRate(mCommPort)

        ' Once Dont_TryBaud is set by the 9600 fallback below, the high-rate attempt is
        ' skipped.
        If Not Dont_TryBaud Then


            HighBaud.Start()
            While Not HighBaud.Done
                System.Threading.Thread.Sleep(100)
            End While
            ' If the instrument refused the high rate, wait 3 seconds and go on at the current
            ' rate.
            If HighBaud.LastException.Number <> 0 Then
                TimeStart = Microsoft.VisualBasic.DateAndTime.Timer()
                Do
                Loop While Microsoft.VisualBasic.DateAndTime.Timer() - TimeStart < 3
            Else
                ' The instrument accepted the switch, so the local port follows. VER then
                ' checks the link, with at most 2 tries.
                mCommPort.SetBaudRate(115200)

                Dim maxretry As Integer = 2

                Do
                    Ver = New CommCommandVer(mCommPort)
                    Ver.Start(300)
                    While Not Ver.Done
                        System.Threading.Thread.Sleep(100)
                    End While
                    maxretry -= 1
                Loop While Ver.LastException.Number <> 0 And maxretry > 0
                ' No answer at 115200, so return to 9600 and do not try the high rate again.
                If Ver.LastException.Number <> 0 Then
                    mCommPort.SetBaudRate(9600)


                    Dont_TryBaud = True
                    maxretry = 2
                    Do
                        Ver = New CommCommandVer(mCommPort)
                        Ver.Start(300)
                        While Not Ver.Done
                            System.Threading.Thread.Sleep(100)
                        End While
                        maxretry -= 1
                    Loop While Ver.LastException.Number <> 0 And maxretry > 0
                    ' Still no answer: pause 3 seconds and try to open the area anyway.
                    If Ver.LastException.Number <> 0 Then
                        System.Threading.Thread.Sleep(3000)
                    End If


                End If


            End If

        End If


        'exit after x times

        Dim CounterCommand As Integer
        Dim SetupOpen As CommCommandSetSetupFlashArea
        ' At most 3 tries to open the flash setup area.
        CounterCommand = 3

        Do
            'first, we have to open the setup area
            SetupOpen = New CommCommandSetSetupFlashArea(mCommPort)
            SetupOpen.Start(2000)
            While Not SetupOpen.Done
                System.Threading.Thread.Sleep(100)
            End While
            CounterCommand = CounterCommand - 1
        Loop While (SetupOpen.LastException.Number <> 0 AndAlso CounterCommand > 0)


        ' Records are sent only if the area opened; otherwise its error is kept.
        If SetupOpen.LastException.Number = 0 Then

            Dim StartPos As Integer
            Dim SetupLen As Integer

            Dim LineEnd As Integer
            Dim AddString As String
            Dim RecordAddress As Integer
            Dim OldWriteAdd As Integer

            StartPos = 0

            'the setup area is open, we can write 
            FromWrite = SetupOpen.FromWriteAdd      'the row that must be written
            ToWrite = SetupOpen.ToWriteAdd

            StartPos = GetStartPos(FromWrite)


            ' The total used for progress reporting.
            SetupLen = SetupValue.Length - StartPos

            ' When writing starts in the middle of a record, the first record is rebuilt with
            ' a new 10-char "S2"+count+address head that StartPos skipped, so it is added
            ' back.
            If StartPos > 0 Then
                SetupLen = SetupLen + 10
            End If


            m_Done = False
            InWait = True
            FirstSend = True

            Dim RamOpen As CommCommandSetSetupRamArea

            OldWriteAdd = -1

            Dim RamAreaOpen As Boolean
            Dim Shifted As Boolean

            RamAreaOpen = False


            If InWait Then
                'exit after 5 times
                RetryCount = 5

                ' Each pass either sends the current record or polls for its reply.
                Do While Not m_Done
                    If Not mCommPort.IsOpen Then
                        Exit Do
                    End If

                    If SendSetup Then
                        If StartPos < SetupValue.Length Then
                            ' InStr is 1-based, so LineEnd - 1 chars is the line without
                            ' its CRLF.
                            LineEnd = InStr(SetupValue.Substring(StartPos), vbCrLf, CompareMethod.Text)
                            ' A last record with no CRLF runs to the end of the text.
                            If LineEnd = 0 Then LineEnd = SetupValue.Length - StartPos + 1
                            If LineEnd > 0 Then
                                Record = SetupValue.Substring(StartPos, LineEnd - 1)
                                Shifted = False

                                If FromWrite > 0 Then

                                    ' Only the first record sent is rebuilt. It begins at
                                    ' FromWrite and keeps its old data and old checksum.
                                    If FirstSend Then
                                        Dim ByteCount As Integer
                                        Dim Lun As String
                                        Dim Indirizzo As String
                                        Dim chksum As Integer
                                        Dim Sum As String

                                        'We are going to write at fromadd, therefore we need to change the first
                                        'S20 (write) command in order to specify the correct address. 
                                        'We have to rewrite all the command because the length also changes
                                        FirstSend = False

                                        ' New count = (data + old checksum) bytes + 3 address
                                        ' bytes. For example, 11 data bytes + checksum = 24
                                        ' chars gives 15 = "0F".
                                        ByteCount = Record.Length \ 2 + 3
                                        Lun = Hex(ByteCount)

                                        'we take the first command ttt044srcashh.....hhcs
                                        'where ttt is the len of the command
                                        'sr is the row to program
                                        'ashhh is the address in the row of the firt char programmed
                                        'hhhh the data
                                        'hhhh the checksum


                                        Indirizzo = Hex(FromWrite)

                                        ' S2 addresses are 24 bits, so the address takes 6 hex
                                        ' digits.
                                        Do While Indirizzo.Length < 6
                                            Indirizzo = "0" + Indirizzo
                                        Loop


                                        'we change the len of the command in order to have also the new address length


                                        If Lun.Length < 2 Then
                                            Lun = "0" + Lun
                                        End If

                                        'Lunghezza comando S2 + LUNGHEZZA ADDRESS E LC TOLTE 4 BYTE FINALI)
                                        Record = "S2" + Lun + Indirizzo + Record.Substring(0, Record.Length - 2)


                                        'makes checksum now

                                        chksum = CheckSumMot.Calculate(Record.Substring(2))


                                        ' Added for proper conversion on System 5 ; the problem 
                                        ' affects older systems as well...
                                        Sum = Hex(chksum)

                                        'And change the last 2 bytes char of the command into hhhh
                                        ' (cs is parsed upper case, therefore it was not subject to carry
                                        ' and it mistakenly found such "0A" to be "OA" meaning
                                        '                     ^-- Oh, letter. Not Zero.

                                        If Sum.Length < 2 Then
                                            Sum = "0" + Sum
                                        End If

                                        Record = Record + Sum

                                    End If

                                End If
                                'Added for System 5 - it implicates one or more writings wherein the second command has to be sent
                                ' comprised of the Setup EEPROM address.
                                AddString = Record.Substring(4, 6)

                                RecordAddress = CInt("&H" & AddString)

                                ' A record past ToWrite needs the RAM area opened once. There
                                ' are at most 5 tries, with 200 ms between failures.
                                If RecordAddress > ToWrite AndAlso Not RamAreaOpen Then
                                    Dim Tries As Integer = 5

                                    Do
                                        RamOpen = New CommCommandSetSetupRamArea(mCommPort)
                                        RamOpen.Start(2000)
                                        While Not RamOpen.Done
                                            System.Threading.Thread.Sleep(100)
                                        End While

                                        If RamOpen.LastException.Number <> 0 Then
                                            System.Threading.Thread.Sleep(200)
                                        End If

                                        Tries -= 1

                                    Loop While RamOpen.LastException.Number <> 0 AndAlso Tries > 0


                                    If RamOpen.LastException.Number = 0 Then
                                        RamAreaOpen = True
                                    Else
                                        ' Leaving here keeps m_Done False, so CloseArea is not
                                        ' called.
                                        mException = RamOpen.LastException
                                        Exit Do
                                    End If
                                End If

                                ' Steps over the line and its 2-char CRLF.
                                StartPos = StartPos + (LineEnd + 1)
                            End If
                        Else
                            ' Past the end: an empty Record ends the loop below.
                            Record = ""
                        End If
                        ' The next record is taken only after this one is acknowledged.
                        SendSetup = False
                    End If

                    If Record <> "" Then
                        Dim ExpectedResponse As String
                        Dim ioresponse As String

                        'make changes that adds the lenght for the 128k instruments
                        'F117102
                        If Not OutWaiting Then
                            ' The shift is applied once, on the first send of a record. A
                            ' resend after a timeout or a failed send reuses the already shifted
                            ' text, so it is not shifted twice.
                            If RamAreaOpen AndAlso Not Shifted Then
                                Shifted = True


                                'OLD WAY OF PROGRAMMING A DEVIDE
                                'NOW WE DONT ADD A ADD,ADD,ADDFIRST COMMAND BUT
                                'NEXT TO ALL S2 COMMANDS WE ADD THE OFSET BY THE LENGHT
                                Record = CommCommandReadSetup.MotAddFrameAddress(Record & vbCrLf, -(ToWrite + 1))
                                Record = Record.Substring(0, Record.Length - 2)

                            End If

                            Dim WriteCommand As New CommCommandSend(mCommPort, Record)
                            WriteCommand.Start(2000)
                            While Not WriteCommand.Done
                                System.Threading.Thread.Sleep(10)
                            End While
                            ' The reply timer starts only after a successful send.
                            If WriteCommand.LastException.Number = 0 Then
                                TimeStart = Microsoft.VisualBasic.DateAndTime.Timer()
                                OutWaiting = True
                            End If


                            InCom = ""
                        End If

                        If OutWaiting Then
                            ioresponse = mCommPort.Read()
                        Else
                            ioresponse = ""
                        End If

                        If ioresponse.Length > 0 Then
                            ' Each received chunk restarts the timeout.
                            InCom = InCom + ioresponse
                            TimeStart = Microsoft.VisualBasic.DateAndTime.Timer()
                        End If

                        ExpectedResponse = ""

                        Dim sp As SerialPort = mCommPort

                        ' On an RS-485 address the OK is prefixed by that address in 2 digits.
                        ' For example, address 3 expects "03OK" + CRLF.
                        If sp.Port232.Address485 >= 0 Then ExpectedResponse = Format(sp.Port232.Address485, "00")
                        ExpectedResponse = ExpectedResponse & "OK" & vbCrLf

                        ' The accumulated reply must equal the expected text exactly; any
                        ' other text leads to a resend after the timeout.
                        If InCom = ExpectedResponse Then
                            Setup.Append(Record & vbCrLf)
                            OnProgress(New Dallaza.Communication.CommCommandProgressEventArgs(Setup, SetupLen))
                            OutWaiting = False
                            SendSetup = True
                            RetryCount = 5


                        Else
                            ' Timer counts seconds and TimeOut is in ms. The first send plus 5
                            ' resends are allowed before failing.
                            If (Microsoft.VisualBasic.DateAndTime.Timer() - TimeStart) * 1000 > TimeOut Then
                                If RetryCount = 0 Then
                                    mException = New CommCommandException(-1)
                                    OnTimeout()
                                    Exit Do
                                End If

                                RetryCount = RetryCount - 1
                                OutWaiting = False
                            End If
                        End If

                    Else
                        m_Done = True
                    End If

                Loop
            End If

            ' The area is closed only after every record was acknowledged.
            If m_Done Then
                mException = CloseArea()
            End If


        Else
            mException = SetupOpen.LastException
        End If


        If CloseCom Then
            mCommPort.Close()
        Else
            ' A port that stays open is returned to 9600 unless the fallback already left it
            ' there.
            If Not Dont_TryBaud Then mCommPort.SetBaudRate(9600)
        End If


    End Sub

    ''' <summary>
    ''' Sends the flash-area command again, then the close command. Returns the error of the
    ''' first step that fails, or the close result.
    ''' </summary>
    Public Function CloseArea() As CommCommandException
        Dim SetupClose As CommCommandSetSetupFlashArea
        SetupClose = New CommCommandSetSetupFlashArea(mCommPort)
        SetupClose.Start()
        While Not SetupClose.Done
            System.Threading.Thread.Sleep(100)
        End While
        If SetupClose.LastException.Number = 0 Then
            Dim CloseSetup As CommCommandCloseSetupArea
            CloseSetup = New CommCommandCloseSetupArea(mCommPort)
            CloseSetup.Start()
            While Not CloseSetup.Done
                System.Threading.Thread.Sleep(100)
            End While

            Return CloseSetup.LastException
        Else
            Return SetupClose.LastException
        End If

    End Function

    Public Sub New(ByVal CommPort As CommPort, ByVal strSetup As String)
        MyBase.New(CommPort, "WRITE SETUP", "")
        ' The per-record reply timeout in ms.
        Me.TimeOut = 1000
        Me.ResponsePattern = ""
        Me.SetupValue = strSetup
    End Sub

End Class

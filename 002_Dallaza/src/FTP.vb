Imports System.IO

Public Class FTP
    'error handling
    Enum EC
        ''' <summary>
        ''' Codes passed as the Integer ErrorCode of ErrorOccured. The members after NoError count
        ''' up from 1 to 9; InvalidEntry restarts the count at 30, so ServerImproper is 31 and
        ''' DownUpLoadFailure is 36.
        ''' </summary>
        NoError = 0
        BuildConnectionFailed
        ConnectionClosingFailed
        DirListFailed
        ProttectedChannelFailed
        DownloadFailed
        UploadFailed
        FTPCommandFailed
        FTPGetFileFailed
        FTPPutFileFailed
        InvalidEntry = 30
        ServerImproper
        ServerRejectedUser
        ServerRejectedPass
        ServerDeniedDirList
        InvalidFileLength
        DownUpLoadFailure
        UnknownError = 9999
    End Enum


    'Basics
    Private mTCPClient As New System.Net.Sockets.TcpClient
    ''' <summary>
    ''' Control-connection stream from mTCPClient: every command is written here, and GetResponse
    ''' reads every reply from it.
    ''' </summary>
    Private mNetStream As System.Net.Sockets.NetworkStream
    ''' <summary>
    ''' Scratch buffer that every send and receive reassigns, so its contents only hold until the
    ''' next network call.
    ''' </summary>
    Private mBytes() As Byte
    ''' <summary>
    ''' Byte count returned by the last Read on either connection.
    ''' </summary>
    Private intBytesRec As Int64
    'Other Port
    Private mDataStream As System.Net.Sockets.NetworkStream
    ''' <summary>
    ''' Each cmdPasv2Port call replaces this with a new client, and it is closed at the end of each
    ''' transfer.
    ''' </summary>
    Private mTCPData As New System.Net.Sockets.TcpClient
    'Basic only
    Private mServerAddr As System.Net.IPAddress = Nothing
    Private mFTPPort As Integer = 21 'Default=21
    ''' <summary>
    ''' Set by BuildConnection and cleared by Close. While it is False, the public methods return
    ''' early or do nothing.
    ''' </summary>
    Private mConnected As Boolean = False
    Delegate Sub DnsCallback(ByVal ar As System.IAsyncResult)
    'Events
    Event ServerReplied(ByVal ServerReply As String)
    Event ServerCalled(ByVal CallMsg As String)
    Event ErrorOccured(ByVal ErrorCode As Integer, ByVal ErrMessage As String)
    ''' <summary>
    ''' Raised during downloads with the bytes received so far and the expected total, which is 0
    ''' when the size is unknown.
    ''' </summary>
    Event Transferring(ByVal intTransferred As Integer, ByVal intTotalFile As Integer)

    'Property
    Private mFTPResponse As String
    Public ReadOnly Property ServerAddress() As System.Net.IPAddress
        Get
            ServerAddress = mServerAddr
        End Get
    End Property
    Public ReadOnly Property FTPPort() As Integer
        Get
            FTPPort = mFTPPort
        End Get
    End Property
    Public ReadOnly Property Connected() As Boolean
        Get
            Connected = mConnected
        End Get
    End Property
    ''' <summary>
    ''' Reading returns all reply text gathered since the last read and then empties it, so a second
    ''' read straight after returns an empty string.
    ''' </summary>
    Public ReadOnly Property FTPResponse() As String
        Get
            FTPResponse = mFTPResponse
            mFTPResponse = ""
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    'For basic
    Public Sub New(ByVal ServerAddr As Net.IPAddress, ByVal FtpPort As Integer)
        MyBase.New()
        BuildConnection(ServerAddr, FtpPort)
    End Sub


    ''' <summary>
    ''' Resolves the host name and connects to the first address in its list. BuildConnection
    ''' catches its own errors, so the catch here only sees lookup failures; these are shown in a
    ''' message box and leave the object unconnected.
    ''' </summary>
    Public Sub New(ByVal ServerAddr As String, ByVal FtpPort As Integer)
        MyBase.New()
        Try
            BuildConnection(System.Net.Dns.GetHostEntry(ServerAddr).AddressList(0), FtpPort)
        Catch exc As Exception
            MsgBox(exc.ToString)
            Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Sends QUIT only while a session is open, so a second call does nothing.
    ''' </summary>
    Protected Sub Dispose()
        If mConnected Then Me.Close()
    End Sub
    '==== Basic Job: join the ftp server: 220 Serever replied here (*)


    Private Sub BuildConnection(ByVal ServerAddr As System.Net.IPAddress, ByVal FtpPort As Integer)
        ' A rejected port leaves mServerAddr, mFTPPort and mConnected unchanged.
        If FtpPort <= 0 Or FtpPort > 65535 Then
            RaiseEvent ErrorOccured(EC.InvalidEntry, "Port number must be between 1 and 65535!")
            Exit Sub
        Else
            mServerAddr = ServerAddr
            mFTPPort = FtpPort
        End If
        Dim strTemp As String
        Try
            mTCPClient.Connect(ServerAddr, FtpPort)
            mNetStream = mTCPClient.GetStream

            '(*)
            strTemp = Me.GetResponse
            ' A greeting that starts with "220-" is the first part of a multi-line banner, so one
            ' more read takes its "220 " end before any command is sent.
            If strTemp.Substring(0, 4) <> "220 " Then
                If strTemp.Substring(0, 3) = "220" Then
                    'Again by default
                    GetResponse()
                Else
                    RaiseEvent ErrorOccured(EC.ServerImproper, "Serever replied improperly during connection!")
                End If

            End If
            ' Reached whenever Connect and the reads did not throw, including after ServerImproper
            ' was raised.
            mConnected = True
        Catch exc As Exception
            RaiseEvent ErrorOccured(EC.BuildConnectionFailed, exc.ToString)
        End Try
    End Sub
    '==== Basic Job: quit the ftp sever
    Public Sub Close()
        If Not mConnected Then Exit Sub

        mBytes = Nothing
        Try
            ' QUIT is written straight to the stream rather than through FtpCommand, so no
            ' ServerCalled event is raised for it.
            mBytes = System.Text.Encoding.ASCII.GetBytes("QUIT" & vbCrLf)

            mNetStream.Write(mBytes, 0, mBytes.Length)
            Me.GetResponse() 'Server default with the exit result... not necessary to show anymore
            mTCPClient.Close()

        Catch exc As Exception
            RaiseEvent ErrorOccured(EC.ConnectionClosingFailed, exc.ToString)
        Finally
            ' Cleared even when QUIT or the close failed, so a later Close returns at once.
            mConnected = False
        End Try
    End Sub
    ''' <summary>
    ''' Blocks on the first Read until the server sends something, then keeps reading only while
    ''' more bytes are already waiting; any part of a reply that arrives later is left for the next
    ''' call. The text is also appended to mFTPResponse, which FTPResponse and cmdPasv2Port read.
    ''' </summary>
    Private Function GetResponse() As String
        Dim strTemp As String = ""
        Do
            ' An upper bound of ReceiveBufferSize gives one spare element, and Read fills at most
            ' ReceiveBufferSize bytes.
            ReDim mBytes(mTCPClient.ReceiveBufferSize)
            intBytesRec = mNetStream.Read(mBytes, 0, mTCPClient.ReceiveBufferSize)
            strTemp &= System.Text.Encoding.ASCII.GetString(mBytes, 0, intBytesRec)

        Loop While mNetStream.DataAvailable
        'For the first check only:
        If strTemp.Length > 0 Then RaiseEvent ServerReplied(strTemp)
        mFTPResponse &= strTemp
        Return strTemp
    End Function
    ''' <summary>
    ''' A carriage return or line feed inside a value would end the command line early and send the
    ''' rest as a second command. Nothing counts as having no line break.
    ''' </summary>
    Private Function HasLineBreak(ByVal value As String) As Boolean
        Return value IsNot Nothing AndAlso value.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf}) >= 0
    End Function
    '==== Log on to the server
    Public Sub IdVerify(ByVal strID As String, ByVal strPW As String)
        If Not mConnected Then Exit Sub
        Dim strTemp As String
        ' An empty ID logs in as anonymous; the password is sent exactly as given.
        If strID.Length = 0 Then strID = "anonymous"
        If HasLineBreak(strID) OrElse HasLineBreak(strPW) Then
            RaiseEvent ErrorOccured(EC.InvalidEntry, "User name and password must not contain line breaks!")
            Exit Sub
        End If
        strTemp = "USER " & strID & vbCrLf
        RaiseEvent ServerCalled(strTemp)
        mBytes = System.Text.Encoding.ASCII.GetBytes(strTemp)
        mNetStream.Write(mBytes, 0, mBytes.Length)
        strTemp = GetResponse()

        ' Only a "331 " reply lets the login go on. Any other reply raises ServerRejectedUser, and
        ' PASS is never sent.
        If strTemp.Substring(0, 4) <> "331 " Then

            '==== Send user ID improperly, exit
            RaiseEvent ErrorOccured(EC.ServerRejectedUser, "Server rejected user " & strID & "!")
            Exit Sub

        End If
        strTemp = "PASS " & strPW & vbCrLf
        ' The event shows a masked line, so listeners never see the password.
        RaiseEvent ServerCalled("PASS ****" & vbCrLf)
        mBytes = System.Text.Encoding.ASCII.GetBytes(strTemp)
        mNetStream.Write(mBytes, 0, mBytes.Length)
        strTemp = GetResponse()

        ' A "230-" reply is a welcome of several lines that ends in "230 ".
        If (strTemp.Substring(0, 3) <> "230") Then
            '==== Incorrect passward, exit
            RaiseEvent ErrorOccured(EC.ServerRejectedPass, "Incorrect password! Server rejected password...")
            Exit Sub
        Else
            ' Check anyother user information before moving on
            System.Windows.Forms.Application.DoEvents()
            ' DoEvents gives the rest of a multi-line welcome time to arrive. Whatever is waiting
            ' is read now so that it is not taken as the reply to the next command.
            If mNetStream.DataAvailable Then
                GetResponse()
            End If

        End If
    End Sub
    '==== Get the directory and return it? 
    Public Function DirList(Optional ByVal cDirectory As String = "..") As String

        Dim strTemp As String
        Dim intDataPort As Integer
        Dim ms As MemoryStream = New MemoryStream()

        ' When not connected, nothing is sent and an empty string is returned.
        If mConnected Then
            If HasLineBreak(cDirectory) Then
                RaiseEvent ErrorOccured(EC.InvalidEntry, "Directory name must not contain line breaks!")
                Return ""
            End If
            Try
                'Tell the server one other port to send the list
                intDataPort = cmdPasv2Port() 'Ret: what port it will sent
                ' The default ".." does not list the parent directory: it sends LIST -aL with no
                ' path, so the server lists its working directory with those options.
                If cDirectory = ".." Then
                    strTemp = "LIST -aL" & vbCrLf
                Else
                    strTemp = "LIST " & cDirectory & vbCrLf 'Send the list command to change cFileName: ByVal
                End If
                RaiseEvent ServerCalled(strTemp)

                mBytes = System.Text.Encoding.ASCII.GetBytes(strTemp)
                mNetStream.Write(mBytes, 0, mBytes.Length)
                'get response first
                strTemp = GetResponse()
                ' A denied LIST sends no data: the data connection is closed unread.
                If strTemp.Substring(0, 4) <> "150 " AndAlso strTemp.Substring(0, 4) <> "125 " Then
                    RaiseEvent ErrorOccured(EC.ServerDeniedDirList, "Server denied DirListCommand!")
                    mTCPData.Close()
                    Return ""
                End If

                ' GetInfo gets no size here, so it reads until the server closes the data
                ' connection.
                ms = GetInfo(intDataPort)
                DirList = System.Text.Encoding.ASCII.GetString(ms.ToArray, 0, ms.Length)
                ' The one read after the data is the 226, unless it already came with the reply
                ' to LIST.
                If Not strTemp.Contains("226 ") Then GetResponse() '(-) One more wait

            Catch exc As Exception
                RaiseEvent ErrorOccured(EC.DirListFailed, exc.ToString)
            End Try
        End If

        ' DirList is still Nothing when not connected or after an error, so the caller gets an
        ' empty string.
        Return If(DirList, "") 'date holder='' for no error
    End Function
    '==== Make the other port ready for download:
    '==== Ret value = port number
    Public Function cmdPasv2Port() As Integer

        If mConnected Then
            Dim commaPos, endPos As Integer
            mBytes = Nothing
            ' PASV asks the server to open a data port for the next transfer command. It must be
            ' sent before LIST, RETR or STOR.
            Dim strTemp As String = "PASV" & vbCrLf
            RaiseEvent ServerCalled(strTemp)
            mBytes = System.Text.Encoding.ASCII.GetBytes(strTemp)
            Try
                mNetStream.Write(mBytes, 0, mBytes.Length)
                strTemp = Me.GetResponse
                ' If some other reply arrived first, one more read is made to fetch the 227.
                If strTemp.Substring(0, 4) <> "227 " Then
                    strTemp = GetResponse()
                End If
                'collect data port
                strTemp = mFTPResponse
                commaPos = strTemp.LastIndexOf(",")
                endPos = strTemp.LastIndexOf(")")
                ' For a reply ending in "(192,168,1,2,19,137)", the low byte is the 137 between
                ' the last comma and ')'.
                cmdPasv2Port = CInt(strTemp.Substring(commaPos + 1, endPos - commaPos - 1))
                ' Drops the first character and everything from the last comma on. The string now
                ' ends in the high byte, and every index is one less than before, which the -2
                ' below corrects.
                strTemp = strTemp.Substring(1, commaPos - 1)
                endPos = commaPos
                commaPos = strTemp.LastIndexOf(",")
                ' High byte times 256 plus low byte, for example 19 * 256 + 137 = 5001.
                cmdPasv2Port = CInt(256 * CInt(strTemp.Substring(commaPos + 1, endPos - commaPos - 2))) + cmdPasv2Port
                ' Connects to the address stored at connection time; the host numbers in the 227
                ' reply are not used.
                mTCPData = New System.Net.Sockets.TcpClient(mServerAddr.ToString, cmdPasv2Port)

                mTCPData.ReceiveBufferSize = 16384
                mDataStream = mTCPData.GetStream
            Catch exc As Exception
                ' On failure a message box is shown and the error goes on to the caller. 0 is
                ' returned when not connected.
                MsgBox(exc.Message, , "BibI")
                Throw
            End Try

        End If
    End Function

    Private Function OtherPortGet(ByVal intDataPort As Integer, Optional ByVal BytesWillRec As Int64 = 0) As MemoryStream

        Dim intDown As Int64
        Dim ms As MemoryStream = New MemoryStream()
        ' A negative size raises InvalidFileLength and returns an empty stream.
        If BytesWillRec >= 0 Then
            Try
                ReDim mBytes(mTCPData.ReceiveBufferSize)
                'has to create the first
                intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                ms.Write(mBytes, 0, intBytesRec)

                intDown = intBytesRec
                RaiseEvent Transferring(intDown, BytesWillRec)
                '********when filelength !
                If BytesWillRec = 0 Then
                    ' Read returns 0 once the server has closed the data connection.
                    While intBytesRec > 0
                        ReDim mBytes(mTCPData.ReceiveBufferSize)
                        intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                        ms.Write(mBytes, 0, intBytesRec)
                        intDown += intBytesRec
                        RaiseEvent Transferring(intDown, BytesWillRec)
                        ' Beep and DoEvents run once per chunk, which keeps the form responsive
                        ' while the loop blocks on Read.
                        Beep()
                        System.Windows.Forms.Application.DoEvents()
                    End While
                Else
                    ' With a known size, the loop stops once intDown reaches it. For 40000 bytes
                    ' and a 16384-byte buffer that takes at least three reads, and more if Read
                    ' returns less.
                    Do While intDown < BytesWillRec
                        ReDim mBytes(mTCPData.ReceiveBufferSize)
                        intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                        ' The server closed the data connection before the expected size arrived.
                        If intBytesRec = 0 Then Exit Do
                        ms.Write(mBytes, 0, intBytesRec)
                        intDown += intBytesRec
                        RaiseEvent Transferring(intDown, BytesWillRec)
                    Loop
                End If
                OtherPortGet = ms
                ' The data socket is finished after one transfer; the next one needs a new
                ' cmdPasv2Port call.
                mTCPData.Close()
            Catch exc As Exception
                RaiseEvent ErrorOccured(EC.DownloadFailed, exc.ToString)
                ' After an error, the returned stream still holds whatever was read before it.
                mTCPData.Close()
            End Try
        Else
            RaiseEvent ErrorOccured(EC.InvalidFileLength, "Invalid file length!")
        End If

        ' The same stream is returned on success or failure, positioned at its end, so callers use
        ' ToArray rather than reading it.
        Return ms
    End Function
    ''' <summary>
    ''' Sends the loaded file in slices of at most 16384 bytes, calling DoEvents between slices.
    ''' </summary>
    Private Function OtherPortPut1(ByVal intDataPort As Integer, ByVal strFN As String, Optional ByVal BytesWillRec As Int64 = 0) As MemoryStream
        Dim intSent As Int64
        Dim ms As MemoryStream = New MemoryStream()
        Dim sendSize As Integer
        If BytesWillRec >= 0 Then
            Try
                ReDim mBytes(CInt(FileLen(strFN)))
                Dim source As IO.FileStream = File.OpenRead(strFN)
                intBytesRec = source.Read(mBytes, 0, FileLen(strFN))
                source.Close()
                sendSize = 16384
                Do While intSent < mBytes.Length
                    ' The last slice takes what is left: a 40000-byte buffer goes out as 16384,
                    ' 16384 and 7232.
                    If (mBytes.Length - intSent) < 16384 Then
                        sendSize = mBytes.Length - intSent
                    End If
                    ms.Write(mBytes, intSent, sendSize)
                    ms.WriteTo(mDataStream)
                    intSent += sendSize
                    System.Windows.Forms.Application.DoEvents()

                Loop
                ' Closing the data stream tells the server that the file has ended.
                mDataStream.Close()
                OtherPortPut1 = ms
                mTCPData.Close()
            Catch exc As Exception
                RaiseEvent ErrorOccured(EC.UploadFailed, exc.ToString)
            End Try
        Else
            RaiseEvent ErrorOccured(EC.InvalidFileLength, "Invalid declared file length!")
        End If
        Return ms
    End Function
    ''' <summary>
    ''' Loads the whole local file into memory and writes it to the open data stream in one call.
    ''' The file length must fit in CInt. BytesWillRec is only checked for being negative.
    ''' </summary>
    Private Function OtherPortPut(ByVal intDataPort As Integer, _
    ByVal strFN As String, Optional ByVal BytesWillRec As Int64 = 0) As MemoryStream
        Dim ms As MemoryStream = New MemoryStream()
        If BytesWillRec >= 0 Then
            Try
                ' A bound of FileLen gives FileLen + 1 elements, so the Write below takes Length -
                ' 1 to send exactly the file's bytes: a 1000-byte file fills a 1001-element array
                ' and sends 1000.
                ReDim mBytes(CInt(FileLen(strFN)))
                Dim source As IO.FileStream = File.OpenRead(strFN)
                intBytesRec = source.Read(mBytes, 0, FileLen(strFN))
                source.Close()
                ms.Write(mBytes, 0, mBytes.Length - 1)
                ms.WriteTo(mDataStream)
                ' Closing the data stream ends the upload; the server then sends the completion
                ' reply that FtpPutFile reads.
                mDataStream.Close()
                OtherPortPut = ms
                mTCPData.Close()
            Catch exc As Exception
                RaiseEvent ErrorOccured(EC.UploadFailed, exc.ToString)
                ' Closed on failure too, so the server ends the transfer and replies.
                mTCPData.Close()
            End Try
        Else
            RaiseEvent ErrorOccured(EC.InvalidFileLength, "Invalid declared file length!")
        End If
        Return ms
    End Function
    ''' <summary>
    ''' Sends one command line and returns the raw reply text, which may hold several lines. It
    ''' returns an empty string when not connected, when the command has a line break, or when
    ''' sending or reading fails.
    ''' </summary>
    Public Function FtpCommand(ByVal strCommand As String) As String
        If mConnected Then
            If HasLineBreak(strCommand) Then
                RaiseEvent ErrorOccured(EC.InvalidEntry, "Command must not contain line breaks!")
                Return ""
            End If

            Try
                mBytes = Nothing
                RaiseEvent ServerCalled(strCommand & vbCrLf)
                mBytes = System.Text.Encoding.ASCII.GetBytes(strCommand & vbCrLf)
                mNetStream.Write(mBytes, 0, mBytes.Length)
                FtpCommand = Me.GetResponse
            Catch exc As Exception
                RaiseEvent ErrorOccured(EC.FTPCommandFailed, exc.ToString)
            End Try
        End If

        Return If(FtpCommand, "") 'No error
    End Function
    ''' <summary>
    ''' Downloads the server file strFile to the local path strDest and also returns its bytes.
    ''' intSize is the expected length, or 0 when unknown.
    ''' </summary>
    Public Function FtpGetFile(ByVal strFile As String, ByVal strDest As String, ByVal intSize As Integer) As MemoryStream
        Dim ms As MemoryStream = New MemoryStream()
        If mConnected Then

            If HasLineBreak(strFile) Then
                RaiseEvent ErrorOccured(EC.InvalidEntry, "File name must not contain line breaks!")
                Return ms
            End If
            Try
                Dim fileBytes() As Byte
                FtpCommand("TYPE I")
                ' The data socket must be open before RETR, because the server starts sending as
                ' soon as it accepts the command.
                Dim intDatPort As Integer = Me.cmdPasv2Port
                Dim retrReply As String = FtpCommand("RETR " & strFile)
                ' A refused RETR sends no data: nothing is read and no file is written.
                If retrReply.Substring(0, 4) <> "150 " AndAlso retrReply.Substring(0, 4) <> "125 " Then
                    RaiseEvent ErrorOccured(EC.DownUpLoadFailure, "Transfer failure!")
                    mTCPData.Close()
                    Return ms
                End If

                ' intSize 0 reads until the server closes the data connection.
                ms = OtherPortGet(intDatPort, intSize)
                ' ToArray copies the whole buffer regardless of the stream's position at the end.
                fileBytes = ms.ToArray
                ' Create truncates a longer file that is already there.
                Dim target As IO.FileStream = File.Create(strDest)
                target.Write(fileBytes, 0, fileBytes.Length)
                target.Close()
                FtpGetFile = ms
                ' On a fast link the 226 may already have come with the reply to RETR.
                Dim temp As String = If(retrReply.Contains("226 "), retrReply.Substring(retrReply.IndexOf("226 ")), GetResponse())
                ' Anything other than a "226 " completion raises DownUpLoadFailure, even though
                ' the local file has already been written by then.
                If temp.Substring(0, 4) <> "226 " Then
                    RaiseEvent ErrorOccured(EC.DownUpLoadFailure, "Transfer failure!")
                End If
            Catch exc As Exception
                RaiseEvent ErrorOccured(EC.FTPGetFileFailed, exc.ToString)
            End Try
        End If
        Return ms
    End Function

    ''' <summary>
    ''' Uploads the local file strFile as strDest on the server. intSize only has to be 0 or more.
    ''' </summary>
    Public Function FtpPutFile(ByVal strFile As String, ByVal strDest As String, ByVal intSize As Integer) As MemoryStream
        Dim ms As MemoryStream = New MemoryStream()
        If mConnected Then

            ' Only strDest goes into a command line; strFile is a local path.
            If HasLineBreak(strDest) Then
                RaiseEvent ErrorOccured(EC.InvalidEntry, "File name must not contain line breaks!")
                Return ms
            End If
            Try
                Dim strR As String
                Dim pSpace, dSet As Integer
                strR = FtpCommand("TYPE I")
                Dim intDatPort As Integer = Me.cmdPasv2Port
                strR = FtpCommand("STOR " & strDest)
                pSpace = mFTPResponse.LastIndexOf(")", mFTPResponse.Length - 1)
                dSet = mFTPResponse.LastIndexOf("(", pSpace)
                pSpace = mFTPResponse.IndexOf(" ", dSet)
                strR = mFTPResponse.Substring(dSet + 1, pSpace - dSet - 1)
                ' OtherPortPut closes the data connection, and that close is what makes the server
                ' send its completion reply.
                ms = OtherPortPut(intDatPort, strFile, intSize)
                FtpPutFile = ms
                'Check ok?
                strR = Me.GetResponse
                ' Only "226 " counts as success; the stream is returned in either case.
                If strR.Substring(0, 4) <> "226 " Then
                    RaiseEvent ErrorOccured(EC.DownUpLoadFailure, "Transfer failure!")
                End If

            Catch exc As Exception
                RaiseEvent ErrorOccured(EC.FTPPutFileFailed, exc.ToString)
            End Try
        End If
        Return ms
    End Function

    ''' <summary>
    ''' Runs LIST for a single path and returns the server's text for it, following the same steps
    ''' as DirList except for the ".." default.
    ''' </summary>
    Public Function FileDet(ByVal strFN As String) As String
        Dim strTemp As String
        Dim intDataPort As Integer
        Dim ms As MemoryStream = New MemoryStream()

        If mConnected Then
            If HasLineBreak(strFN) Then
                RaiseEvent ErrorOccured(EC.InvalidEntry, "File name must not contain line breaks!")
                Return ""
            End If
            Try
                'Tell the server one other port to send the list
                intDataPort = cmdPasv2Port() 'Ret: what port it will sent

                strTemp = "LIST " & strFN & vbCrLf 'Send the list command to change cFileName: ByVal
                RaiseEvent ServerCalled(strTemp)
                'Sending response to the server's defaultport
                mBytes = System.Text.Encoding.ASCII.GetBytes(strTemp)
                mNetStream.Write(mBytes, 0, mBytes.Length)
                ' As in DirList: the reply to LIST first, then the 226 after the data.
                strTemp = GetResponse()
                ' 125 (data connection already open) starts the transfer as 150 does.
                If strTemp.Substring(0, 4) <> "150 " AndAlso strTemp.Substring(0, 4) <> "125 " Then

                    RaiseEvent ErrorOccured(EC.ServerDeniedDirList, "Server denied DirListCommand!")
                    mTCPData.Close()
                    Return ""
                End If

                ms = GetInfo(intDataPort)

                FileDet = System.Text.Encoding.ASCII.GetString(ms.ToArray, 0, ms.Length)
                If Not strTemp.Contains("226 ") Then GetResponse() '(-) One more wait

            Catch exc As Exception
                RaiseEvent ErrorOccured(EC.DirListFailed, exc.ToString)
            End Try
        End If
        Return If(FileDet, "") 'date holder='' for no error
    End Function


    ''' <summary>
    ''' Reads a listing from the data connection like OtherPortGet but raises no Transferring
    ''' events. DirList and FileDet pass no size, so it reads until the server closes the
    ''' connection.
    ''' </summary>
    Private Function GetInfo(ByVal intDataPort As Integer, Optional ByVal BytesWillRec As Int64 = 0) As MemoryStream
        Dim intDown As Int64
        Dim ms As MemoryStream = New MemoryStream()
        If BytesWillRec >= 0 Then
            Try
                ReDim mBytes(mTCPData.ReceiveBufferSize)
                intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                ms.Write(mBytes, 0, intBytesRec)
                intDown = intBytesRec
                '********when filelength !
                If BytesWillRec = 0 Then
                    ' Read returns 0 once the server has closed the data connection.
                    While intBytesRec > 0
                        ReDim mBytes(mTCPData.ReceiveBufferSize)
                        intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                        ms.Write(mBytes, 0, intBytesRec)
                        intDown += intBytesRec
                        Beep()
                        System.Windows.Forms.Application.DoEvents()
                    End While
                Else
                    ' When a size is given, the loop runs until that many bytes have arrived.
                    Do While intDown < BytesWillRec
                        ReDim mBytes(mTCPData.ReceiveBufferSize)
                        intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                        ms.Write(mBytes, 0, intBytesRec)
                        intDown += intBytesRec
                    Loop
                End If
                GetInfo = ms
                mTCPData.Close()
            Catch exc As Exception

                RaiseEvent ErrorOccured(EC.DownloadFailed, exc.ToString)
                mTCPData.Close()
            End Try
        Else
            RaiseEvent ErrorOccured(EC.InvalidFileLength, "Invalid file length!")
        End If
        Return ms
    End Function
    ''' <summary>
    ''' Creates cName with MKD, expecting "257 ", or, when bCreate is False, removes it with RMD,
    ''' expecting "250 ". A line break in cName makes FtpCommand return an empty string, so the
    ''' result is False.
    ''' </summary>
    Public Function FolderOp(ByVal cName As String, Optional ByVal bCreate As Boolean = True) As Boolean
        If bCreate Then
            Return FtpCommand("MKD " & cName).StartsWith("257 ")
        Else
            Return FtpCommand("RMD " & cName).StartsWith("250 ")
        End If

    End Function
    Public Function RenameFile(ByVal cOldName As String, ByVal cNewName As String) As Boolean
        Dim result As Boolean
        result = FtpCommand("RNFR " & cOldName).StartsWith("350 ")
        ' RNTO is sent whatever the RNFR reply was. The result is True only if RNFR gave "350 "
        ' and RNTO gave "250 ".
        result = result And FtpCommand("RNTO " & cNewName).StartsWith("250 ")
        Return result
    End Function
    ''' <summary>
    ''' True only for a "250 " reply to DELE. When not connected, or when sending fails, the reply
    ''' is empty and the result is False.
    ''' </summary>
    Public Function DeleteFile(ByVal cFileName As String) As Boolean
        Dim result As Boolean
        result = FtpCommand("DELE " & cFileName).StartsWith("250 ")
        Return result
    End Function
End Class

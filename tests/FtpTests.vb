Imports System.IO
Imports System.Net
Imports Dallaza
Imports Xunit

''' <summary>
''' FTP against Debian's pyftpdlib on loopback, started here on a free port. Its welcome after
''' login is long, so the server sends it as a reply of several lines ("230-", then "230 ").
''' </summary>
Public Class FtpTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own root folder, port and
    ''' server process.
    ''' </summary>
    Private ReadOnly mRoot As String = NewFolder()
    Private ReadOnly mPort As Integer = FreePort()
    Private ReadOnly mServer As Process
    ''' <summary>
    ''' Error codes raised by every FTP object made through Connect, in the order they occur.
    ''' </summary>
    Private ReadOnly mErrors As New List(Of Integer)

    Public Sub New()
        ' The script receives the port as argv[1] and the root folder as argv[2].
        mServer = Process.Start(New ProcessStartInfo("/usr/bin/python3",
            String.Format("-c ""{0}"" {1} {2}", ServerScript, mPort, mRoot)) With {
            .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
        ' Reading both redirected streams asynchronously keeps their pipes drained, so the server
        ' never blocks on a full output buffer.
        mServer.BeginErrorReadLine()
        mServer.BeginOutputReadLine()
        ' Polls until the server accepts a TCP connection; after 10 seconds of refused connections
        ' the last SocketException is rethrown and the test fails in its constructor.
        Dim t As DateTime = DateTime.Now
        Do
            Try
                Using c As New Sockets.TcpClient("127.0.0.1", mPort)
                End Using
                Exit Do
            Catch ex As Sockets.SocketException
                If (DateTime.Now - t).TotalSeconds > 10 Then Throw
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' The user's login message is repeated four times so that the reply is long enough to span
    ''' several lines, and the permissions allow listing, transfer, rename, delete and folder
    ''' changes.
    ''' </summary>
    Private Const ServerScript As String =
        "import sys; from pyftpdlib import authorizers, handlers, servers; a = authorizers.DummyAuthorizer(); " &
        "a.add_user('tester', 'secret', sys.argv[2], perm='elradfmwMT', msg_login='Welcome to the test server. ' * 4); " &
        "handlers.FTPHandler.authorizer = a; servers.FTPServer(('127.0.0.1', int(sys.argv[1])), handlers.FTPHandler).serve_forever()"

    ''' <summary>
    ''' Binding to port 0 lets the system pick a free port, which is read and then released; another
    ''' process could take it before it is used.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim l As New Sockets.TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    Private Function Connect(ByVal password As String) As FTP
        Dim ftp As New FTP(IPAddress.Loopback, mPort)
        ' The handler is attached before IdVerify so that errors raised during login are recorded
        ' too.
        AddHandler ftp.ErrorOccured, Sub(code, msg) mErrors.Add(code)
        ftp.IdVerify("tester", password)
        Return ftp
    End Function

    <Fact>
    Public Sub Session_ListsTransfersAndManagesFiles()
        Dim ftp As FTP = Connect("secret")
        Assert.True(ftp.Connected)
        File.WriteAllText(Path.Combine(mRoot, "listed.txt"), "x")
        Assert.Contains("listed.txt", ftp.DirList())

        Dim local As String = Path.Combine(NewFolder(), "up.bin")
        ' An upper bound of 40000 gives 40001 bytes, filled with a repeating 0 to 250 pattern.
        Dim data(40000) As Byte
        For i As Integer = 0 To data.Length - 1
            data(i) = CByte(i Mod 251)
        Next
        File.WriteAllBytes(local, data)
        ftp.FtpPutFile(local, "remote.bin", data.Length)
        Assert.Equal(data, File.ReadAllBytes(Path.Combine(mRoot, "remote.bin")))
        Dim back As String = local & ".back"
        ' The target is filled first with 80001 zero bytes, so the equality below also requires
        ' the download to replace the longer existing content.
        File.WriteAllBytes(back, New Byte(data.Length * 2) {})
        ftp.FtpGetFile("remote.bin", back, data.Length)
        Assert.Equal(data, File.ReadAllBytes(back))
        Assert.Contains("remote.bin", ftp.FileDet("remote.bin"))

        ' FolderOp creates the folder by default and removes it when its second argument is False.
        Assert.True(ftp.FolderOp("sub"))
        Assert.True(Directory.Exists(Path.Combine(mRoot, "sub")))
        Assert.True(ftp.FolderOp("sub", False))
        Assert.False(Directory.Exists(Path.Combine(mRoot, "sub")))
        Assert.True(ftp.RenameFile("remote.bin", "renamed.bin"))
        Assert.True(File.Exists(Path.Combine(mRoot, "renamed.bin")))
        Assert.True(ftp.DeleteFile("renamed.bin"))
        Assert.False(File.Exists(Path.Combine(mRoot, "renamed.bin")))
        ' FtpCommand returns the server's raw reply text.
        Assert.StartsWith("200", ftp.FtpCommand("NOOP"))
        Assert.Empty(mErrors)
        ftp.Close()
        Assert.False(ftp.Connected)
    End Sub

    <Fact>
    Public Sub ExpectedSizeTooLarge_OrALongSession_StillTransfers()
        File.WriteAllText(Path.Combine(mRoot, "small.txt"), "abc")
        Dim ftp As FTP = Connect("secret")
        Dim dest As String = Path.Combine(NewFolder(), "small.txt")
        ' The expected size of 1000 is larger than the 3-byte file; running it on a task with a
        ' 10-second limit turns a hang into a failure instead of a blocked test run.
        Assert.True(Threading.Tasks.Task.Run(Sub() ftp.FtpGetFile("small.txt", dest, 1000)).Wait(TimeSpan.FromSeconds(10)), "the download did not end")
        Assert.Equal("abc", File.ReadAllText(dest))
        ' About 40,000 characters of replies before the upload.
        For i As Integer = 1 To 1200
            ftp.FtpCommand("NOOP")
        Next
        ' A download still ends and the session still accepts an upload after many replies have
        ' been read.
        ftp.FtpPutFile(dest, "again.txt", 3)
        Assert.Equal("abc", File.ReadAllText(Path.Combine(mRoot, "again.txt")))
        Assert.Empty(mErrors)
        ftp.Close()
    End Sub

    <Fact>
    Public Sub WithoutAConnection_FileCommandsReturnFalse()
        ' Nothing listens on a port just freed by FreePort, and no login is attempted, so each
        ' command runs without a connection.
        Dim ftp As New FTP(IPAddress.Loopback, FreePort())
        Assert.False(ftp.DeleteFile("a"))
        Assert.False(ftp.FolderOp("a"))
        Assert.False(ftp.RenameFile("a", "b"))
    End Sub

    <Fact>
    Public Sub WrongPassword_RaisesServerRejectedPass()
        Dim ftp As FTP = Connect("wrong")
        ' A rejected password raises exactly that one code.
        Assert.Equal({CInt(FTP.EC.ServerRejectedPass)}, mErrors.ToArray())
        ftp.Close()
    End Sub

    ''' <summary>Runs a call that fails; it must end within seconds, raise that error alone and leave the session answering.</summary>
    Private Sub EndsWithError(ByVal ftp As FTP, ByVal code As FTP.EC, ByVal failing As Action)
        ' Errors left from earlier calls would otherwise count against this call.
        mErrors.Clear()
        ' The 10-second limit fails the test when the failing call hangs instead of returning.
        Assert.True(Threading.Tasks.Task.Run(failing).Wait(TimeSpan.FromSeconds(10)), code.ToString() & ": the call did not end")
        Assert.Equal({CInt(code)}, mErrors.ToArray())
        ' After the error the same session must still answer NOOP with 200.
        Assert.StartsWith("200", ftp.FtpCommand("NOOP"))
    End Sub

    <Fact>
    Public Sub MissingFolderRemoteFileOrLocalFile_EndsWithItsError()
        Dim ftp As FTP = Connect("secret")
        Dim listing As String = Nothing
        ' A listing of a missing folder or file returns an empty string along with the error.
        EndsWithError(ftp, FTP.EC.ServerDeniedDirList, Sub() listing = ftp.DirList("nodir"))
        Assert.Equal("", listing)
        EndsWithError(ftp, FTP.EC.ServerDeniedDirList, Sub() listing = ftp.FileDet("nofile"))
        Assert.Equal("", listing)
        Dim dest As String = Path.Combine(NewFolder(), "missing.bin")
        ' A failed download must not leave a local file behind.
        EndsWithError(ftp, FTP.EC.DownUpLoadFailure, Sub() ftp.FtpGetFile("missing.bin", dest, 0))
        Assert.False(File.Exists(dest))
        ' dest was never created, so this uploads a local file that does not exist.
        EndsWithError(ftp, FTP.EC.UploadFailed, Sub() ftp.FtpPutFile(dest, "up.bin", 0))
        ftp.Close()
    End Sub

    <Fact>
    Public Sub DownloadOfUnknownSize_ReadsUntilTheServerCloses()
        ' 300001 bytes from a fixed seed, large enough to need many reads.
        Dim data(300000) As Byte
        Call New Random(7).NextBytes(data)
        File.WriteAllBytes(Path.Combine(mRoot, "big.bin"), data)
        Dim ftp As FTP = Connect("secret")
        Dim dest As String = Path.Combine(NewFolder(), "big.bin")
        ' An expected size of 0 leaves the download reading until the server closes the data
        ' connection.
        ftp.FtpGetFile("big.bin", dest, 0)
        Assert.Equal(data, File.ReadAllBytes(dest))
        Assert.Empty(mErrors)
        ftp.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server runs until killed; WaitForExit lets the process end before the test instance
        ' is gone.
        If Not mServer.HasExited Then mServer.Kill()
        mServer.WaitForExit()
    End Sub
End Class

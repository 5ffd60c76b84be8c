Imports System.IO
Imports System.Text

''' <summary>
''' Shared helpers: a scratch folder, files in a code page, and a closer for modal dialogs and
''' message boxes that records what they showed.
''' </summary>
Public Module TestSupport
    Public ReadOnly StartupFolder As String = Application.StartupPath

    Public Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dallaza-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Public Sub WriteText(ByVal file As String, ByVal text As String, Optional ByVal codepage As Integer = 1252)
        IO.File.WriteAllBytes(file, Encoding.GetEncoding(codepage).GetBytes(text.Replace(vbLf, vbCrLf)))
    End Sub
End Module

''' <summary>
''' Closes every modal form (message boxes included) that opens while it runs, answering with the
''' queued results (OK when none is left), and records "caption|message" of each. OnDialog may
''' fill a dialog in before it is closed.
''' </summary>
Public Class DialogCloser
    Implements IDisposable

    Public ReadOnly Seen As New List(Of String)
    Public OnDialog As Action(Of Form)
    Private ReadOnly mAnswers As Queue(Of DialogResult)
    Private ReadOnly mBefore As New HashSet(Of Form)
    Private WithEvents mTimer As New Windows.Forms.Timer With {.Interval = 30}

    Public Sub New(ParamArray answers() As DialogResult)
        mAnswers = New Queue(Of DialogResult)(answers)
        For Each f As Form In Application.OpenForms
            mBefore.Add(f)
        Next
        mTimer.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        Dim open As New List(Of Form)
        For Each f As Form In Application.OpenForms
            open.Add(f)
        Next
        For Each f As Form In open
            If mBefore.Contains(f) OrElse Not f.Visible OrElse Not f.Modal OrElse f.Tag Is Me Then Continue For
            f.Tag = Me
            Seen.Add(f.Text & "|" & MessageText(f))
            If OnDialog IsNot Nothing Then OnDialog(f)
            f.DialogResult = If(mAnswers.Count > 0, mAnswers.Dequeue(), DialogResult.OK)
        Next
    End Sub

    ''' <summary>The text of a message box (Mono keeps it in a private field), else "".</summary>
    Private Shared Function MessageText(ByVal f As Form) As String
        Dim fi = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(fi Is Nothing, "", CStr(fi.GetValue(f)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Stop()
        mTimer.Dispose()
    End Sub
End Class

''' <summary>The scale stand-in (stubs/scale) started on a free loopback port; killed on Dispose.</summary>
Public Class ScaleStandIn
    Implements IDisposable

    Public ReadOnly Port As Integer = FtpTests.FreePort()
    Private ReadOnly mProcess As Process

    Public Sub New(Optional ByVal version As String = "")
        Dim exe As String = IO.Path.GetFullPath(IO.Path.Combine(StartupFolder, "..", "..", "..", "stubs", "scale", "bin", "Release", "Scale.exe"))
        mProcess = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} {2}", exe, Port, version)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        mProcess.StandardOutput.ReadLine()
    End Sub

    ''' <summary>A closed SerialPort in TCP mode (Port 0) pointed at the stand-in.</summary>
    Public Function NewPort() As Dallaza.Communication.SerialPort
        Return New Dallaza.Communication.SerialPort(0, 9600, 8, Dallaza.Communication.Rs232.DataParity.Parity_None, Dallaza.Communication.Rs232.DataStopBit.StopBit_1, "127.0.0.1", Port)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not mProcess.HasExited Then mProcess.Kill()
        mProcess.WaitForExit()
    End Sub
End Class

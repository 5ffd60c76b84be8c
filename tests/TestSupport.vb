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

    ''' <summary>Starts a command and waits until it is done, as its callers do.</summary>
    Public Function RunCommand(Of T As Dallaza.Communication.CommCommand)(ByVal cmd As T) As T
        cmd.Start()
        Do While Not cmd.Done
            Threading.Thread.Sleep(5)
        Loop
        Return cmd
    End Function

    ''' <summary>Calls a Private member of an object, as its own code does.</summary>
    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, args)
    End Function

    Public Function GetPrivate(ByVal target As Object, ByVal name As String) As Object
        Dim t As Type = target.GetType()
        Do While t.GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) Is Nothing
            t = t.BaseType
        Loop
        Return t.GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(target)
    End Function

    ''' <summary>Types a file name into an open file dialog and presses its Open or Save button.</summary>
    Public Sub ChooseFile(ByVal dialog As FileDialog, ByVal file As String)
        CType(GetPrivate(dialog, "fileNameComboBox"), ComboBox).Text = file
        CType(GetPrivate(dialog, "openSaveButton"), Button).PerformClick()
    End Sub

    ''' <summary>Presses a key in a control, as the keyboard does.</summary>
    Public Sub PressKey(ByVal c As Control, ByVal key As Keys)
        CallPrivate(c, "OnKeyDown", New KeyEventArgs(key))
    End Sub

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
            Dim answer As DialogResult = If(mAnswers.Count > 0, mAnswers.Dequeue(), DialogResult.OK)
            ' Run after this tick, so that a dialog the answer opens is closed by the next ticks.
            f.BeginInvoke(New Action(Sub()
                                         Try
                                             If OnDialog IsNot Nothing Then OnDialog(f)
                                         Catch ex As Exception
                                             Seen.Add("!" & ex.ToString())
                                         End Try
                                         If f.Visible Then f.DialogResult = answer
                                     End Sub))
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

    ''' <summary>Sends one control line (SILENT, TALK) on a connection of its own.</summary>
    Public Sub Send(ByVal line As String)
        Dim p As Dallaza.Communication.SerialPort = NewPort()
        p.Open()
        RunCommand(New Dallaza.Communication.CommCommand(p, "CONTROL", line & vbCrLf))
        p.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not mProcess.HasExited Then mProcess.Kill()
        mProcess.WaitForExit()
    End Sub
End Class

''' <summary>Base of the tests that talk to their own scale stand-in through an open port.</summary>
Public MustInherit Class OpenScalePort
    Implements IDisposable

    Protected ReadOnly mScale As New ScaleStandIn()
    Protected ReadOnly mPort As Dallaza.Communication.SerialPort = mScale.NewPort()

    Protected Sub New()
        mPort.Open()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mPort.Close()
        mScale.Dispose()
    End Sub
End Class

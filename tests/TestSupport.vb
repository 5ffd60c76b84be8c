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

Imports Dallaza.Communication

''' <summary>
''' The scale's firmware version, read with VER (or VERS, which the scale answers only in its
''' setup environment) from a "VER,name,rr,ss,bb" reply, up to Retry tries.
''' </summary>
Public Class Version
    Private mSetup As Boolean
    Public Retry As Integer = 3
    ''' <summary>The raw answer, "" when none came.</summary>
    Public Answer As String = ""
    Public Firmware_Name As String = ""
    Public Firmware_Release As String = ""
    Public Firmware_SubRelease As String = ""
    Public Firmware_BugRelease As String = ""

    ''' <param name="setup">True asks with VERS instead of VER.</param>
    Public Sub New(ByVal setup As Boolean)
        mSetup = setup
    End Sub

    Public Sub Read(ByVal port As CommPort)
        Answer = ""
        For i As Integer = 1 To Math.Max(1, Retry)
            Dim cmd As CommCommand = If(mSetup, CType(New CommCommandVers(port), CommCommand), New CommCommandVer(port))
            cmd.Start()
            Do While Not cmd.Done
                Threading.Thread.Sleep(5)
            Loop
            If cmd.LastException.Number = 0 Then
                Answer = cmd.Response
                Exit For
            End If
        Next
        Dim m = System.Text.RegularExpressions.Regex.Match(Answer, "VER,(?<name>[^,\r\n]*),(?<rr>\d\d),(?<ss>\d\d),(?<bb>\d\d)")
        If m.Success Then
            Firmware_Name = m.Groups("name").Value
            Firmware_Release = m.Groups("rr").Value
            Firmware_SubRelease = m.Groups("ss").Value
            Firmware_BugRelease = m.Groups("bb").Value
        End If
    End Sub
End Class

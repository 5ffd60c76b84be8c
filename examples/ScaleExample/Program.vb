' Example: connects to a scale over TCP through Rs232 settings (Port 0) and runs a few commands.
' Usage: mono ScaleExample.exe PORT [ADDRESS]   (address 127.0.0.1 by default)
Imports Dallaza.Communication
Imports Dallaza.Instruments

Module Program
    ''' <summary>
    ''' Polls Done every 5 ms with no limit of its own, so the wait lasts as long as the command
    ''' takes to finish. It then prints the sent text and either the reply or the error number, and
    ''' returns the command with its type kept, so callers can read parsed members such as SN,
    ''' Weight and PID.
    ''' </summary>
    Private Function Run(Of T As CommCommand)(ByVal cmd As T) As T
        cmd.Start()
        Do While Not cmd.Done
            Threading.Thread.Sleep(5)
        Loop
        Console.WriteLine("{0,-16} -> {1}", cmd.Value.Trim(), If(cmd.LastException.Number = 0, cmd.Response.Trim(), "error " & cmd.LastException.Number))
        Return cmd
    End Function

    Function Main(ByVal args() As String) As Integer
        Dim rs As New Rs232 With {.Port = 0, .TCPPort = CInt(args(0)), .IPAddress = If(args.Length > 1, args(1), "127.0.0.1")}
        Dim port As New SerialPort(rs)
        port.Open()
        If Not port.IsOpen() Then
            Console.WriteLine("cannot connect to " & rs.ToString())
            Return 1
        End If
        Dim ver As New Version(False)
        ' False asks with VER; if no try gave a matching reply, the firmware fields stay empty and
        ' the next line prints only the dots.
        ver.Read(port)
        Console.WriteLine("firmware {0} {1}.{2}.{3}", ver.Firmware_Name, ver.Firmware_Release, ver.Firmware_SubRelease, ver.Firmware_BugRelease)
        Console.WriteLine("serial number {0}", Run(New CommCommandSerialNumber(port)).SN)
        Dim w As DataWeight = Run(New CommCommandReadWeight(port)).Weight
        Console.WriteLine("weight {0} {1} ({2})", w.Weight, w.Unit, w.DataType)
        Run(New CommCommandTare(port))
        w = Run(New CommCommandReadWeight(port)).Weight
        Console.WriteLine("after tare {0} {1} ({2})", w.Weight, w.Unit, w.DataType)
        Console.WriteLine("alibi record {0}", Run(New CommCommandAlibiPID(port)).PID)
        Run(New CommCommandUnlockPassword(port, 1))
        port.Close()
        Return 0
    End Function
End Module

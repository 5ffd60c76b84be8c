Imports Dallaza.Communication

''' <summary>Asks the scale to switch to 115200 baud.</summary>
Public Class CommCommandSetHighBaudRate
    Inherits CommCommand

    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "HIGH BAUD RATE", "BAUD,115200" & vbCrLf)
        Me.TimeOut = 1000
        Me.ResponsePattern = "OK\r\n"
    End Sub
End Class

''' <summary>
''' Opens the setup flash area. The reply gives four hex addresses as CommCommandCheckOiml's does;
''' the last two are where writing starts and ends.
''' </summary>
Public Class CommCommandSetSetupFlashArea
    Inherits CommCommand

    Private m_FromWriteAdd As Integer
    Private m_ToWriteAdd As Integer

    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "SETUP FLASH AREA", "AREA,02" & vbCrLf)
        Me.TimeOut = 2000
        Me.ResponsePattern = "AREA,02,([0-9a-fA-F]{6}),([0-9a-fA-F]{6}),([0-9a-fA-F]{6}),([0-9a-fA-F]{6})\r\n"
    End Sub

    Public ReadOnly Property FromWriteAdd() As Integer
        Get
            Return m_FromWriteAdd
        End Get
    End Property

    Public ReadOnly Property ToWriteAdd() As Integer
        Get
            Return m_ToWriteAdd
        End Get
    End Property

    Protected Overrides Sub OnValidate(ByVal e As CommCommandValidateEventArgs)
        m_FromWriteAdd = CInt("&H" & e.Match.Groups(3).Value)
        m_ToWriteAdd = CInt("&H" & e.Match.Groups(4).Value)
    End Sub
End Class

''' <summary>Opens the setup RAM area, for records past the flash area.</summary>
Public Class CommCommandSetSetupRamArea
    Inherits CommCommand

    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "SETUP RAM AREA", "AREA,03" & vbCrLf)
        Me.TimeOut = 2000
        Me.ResponsePattern = "OK\r\n"
    End Sub
End Class

Public Class CommCommandCloseSetupArea
    Inherits CommCommand

    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "CLOSE SETUP AREA", "AREA,00" & vbCrLf)
        Me.TimeOut = 2000
        Me.ResponsePattern = "OK\r\n"
    End Sub
End Class

''' <summary>Sends one line with CR LF and awaits nothing: the caller reads the reply itself.</summary>
Public Class CommCommandSend
    Inherits CommCommand

    Public Sub New(ByVal CommPort As CommPort, ByVal Line As String)
        MyBase.New(CommPort, "SEND", Line & vbCrLf)
        Me.ResponsePattern = ""
    End Sub
End Class

Public NotInheritable Class CommCommandReadSetup
    ''' <summary>
    ''' The S2 frame with its 24-bit address moved by offset and its checksum made again; what
    ''' follows the checksum (CR LF) is kept.
    ''' </summary>
    Public Shared Function MotAddFrameAddress(ByVal frame As String, ByVal offset As Integer) As String
        Dim count As Integer = CInt("&H" & frame.Substring(2, 2))
        Dim address As Integer = CInt("&H" & frame.Substring(4, 6)) + offset
        Dim body As String = frame.Substring(2, 2) & Hex(address And &HFFFFFF).PadLeft(6, "0"c) & frame.Substring(10, (count - 4) * 2)
        Return "S2" & body & Hex(CheckSumMot.Calculate(body)).PadLeft(2, "0"c) & frame.Substring(4 + count * 2)
    End Function
End Class

' Sends BRIDGE plus the port number, so port 2 gives "BRIDGE2" and CRLF, then expects OK.
Imports Dallaza.Communication


Public Class CommCommandToBridegmode
  Inherits CommCommand

  Public Sub New(CommPort As CommPort, port As Integer)
    MyBase.New(CommPort, "set instrument's com porta brideg mode", "BRIDGE" & port.ToString + vbCrLf)
    TimeOut = 500
    ResponsePattern = "OK\r\n"

  End Sub


End Class

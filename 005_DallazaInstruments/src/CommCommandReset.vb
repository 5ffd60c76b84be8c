' CMDRESET and CMDSETUP, each with a 500 timeout and a response pattern of exactly OK and CRLF.
Imports Dallaza.Communication

Public Class CommCommandReset
    Inherits CommCommand


    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "RESET", "CMDRESET" & vbCrLf)
        Me.TimeOut = 500
        Me.ResponsePattern = "OK\r\n"
    End Sub

End Class

Public Class CommCommandGotoSetup
    Inherits CommCommand

    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "SETUP", "CMDSETUP" & vbCrLf)
        Me.TimeOut = 500
        Me.ResponsePattern = "OK\r\n"
    End Sub

End Class

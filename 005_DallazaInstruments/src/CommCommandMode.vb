' Sends NTGS, labelled EXCHANGE, with a zero timeout and an empty response pattern.
Imports Dallaza.Communication

Public Class CommCommandMode
    Inherits CommCommand


    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort)
        MyBase.New(CommPort, "EXCHANGE", "NTGS" & vbCrLf)
        Me.TimeOut = 0
        Me.ResponsePattern = ""
    End Sub


End Class

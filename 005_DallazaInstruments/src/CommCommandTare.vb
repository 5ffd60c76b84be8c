' Sends T, labelled TARE, with a zero timeout and an empty response pattern.
Imports Dallaza.Communication

Public Class CommCommandTare
    Inherits CommCommand


    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "TARE", "T" & vbCrLf)
        Me.TimeOut = 0
        Me.ResponsePattern = ""
    End Sub


End Class

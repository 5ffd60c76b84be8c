' Sends Z, labelled ZERO, with a zero timeout and an empty response pattern.
Imports Dallaza.Communication

Public Class CommCommandZero
    Inherits CommCommand


    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "ZERO", "Z" & vbCrLf)
        Me.TimeOut = 0
        Me.ResponsePattern = ""
    End Sub


End Class

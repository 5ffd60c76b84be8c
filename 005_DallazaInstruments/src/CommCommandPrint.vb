' Sends P, labelled PRINT, with a zero timeout and an empty response pattern.
Imports Dallaza.Communication

Public Class CommCommandPrint
    Inherits CommCommand


    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "PRINT", "P" & vbCrLf)
        Me.TimeOut = 0
        Me.ResponsePattern = ""
    End Sub


End Class

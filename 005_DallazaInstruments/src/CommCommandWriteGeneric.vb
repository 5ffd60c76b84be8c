' Sends the caller's text as given, with a zero timeout and an empty response pattern.
Imports Dallaza.Communication

Public Class CommCommandWriteGeneric
    Inherits CommCommand


    Public Sub New(ByVal CommPort As CommPort, ByVal StringToWrite As String)
        MyBase.New(CommPort, "GENERIC WRITE", StringToWrite)
        Me.TimeOut = 0
        Me.ResponsePattern = ""
    End Sub

End Class

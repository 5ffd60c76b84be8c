' Sends FMT and the format index as three digits, so 7 becomes FMT007, and expects OK.
Imports Dallaza.Communication

Public Class CommCommandSetFormat
    Inherits CommCommand


    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort, ByVal IndexFormat As Integer)
        MyBase.New(CommPort, "Set Format", "FMT" & Format(IndexFormat, "000") & vbCrLf)
        Me.TimeOut = 2500
        Me.ResponsePattern = "OK\r\n"
    End Sub

End Class

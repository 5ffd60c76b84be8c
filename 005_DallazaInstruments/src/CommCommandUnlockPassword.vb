' Sends UNLOCK with the password padded to five digits, so 42 becomes "UNLOCK,00042", and expects
' OK.
Imports Dallaza.Communication


Public Class CommCommandUnlockPassword
    Inherits CommCommand

    Public Sub New(CommPort As CommPort, Password As Integer)
        MyBase.New(CommPort, "Unlock password", "UNLOCK," & Format$(Password, "00000") & vbCrLf)
        TimeOut = 3500
        ResponsePattern = "OK\r\n"

    End Sub


End Class

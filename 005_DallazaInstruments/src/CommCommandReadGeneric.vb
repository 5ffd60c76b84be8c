' Carries an empty request and the caller's response pattern, with a zero timeout.
Imports Dallaza.Communication

Public Class CommCommandReadGeneric
    Inherits CommCommand


    Public Sub New(ByVal CommPort As CommPort, ByVal ResponsePattern As String)
        MyBase.New(CommPort, "GENERIC READ", "")
        Me.TimeOut = 0
        Me.ResponsePattern = ResponsePattern
    End Sub

End Class

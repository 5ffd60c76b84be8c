Imports Dallaza.Communication

''' <summary>
''' Builds the "NHDS" request for the given port with a 2500 ms timeout and a reply pattern;
''' OnValidate then fills Enabling and Count from that pattern's named groups.
''' </summary>
Public Class CommCommandHeadersGetEnabling
    Inherits CommCommand

    Public Enabling As Integer
    Public Count As Integer


    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)
        ' Both fields are 2 chars, read as decimal. For example, "03" gives 3.
        Enabling = CInt(e.Match.Groups("enabling").Value)
        Count = CInt(e.Match.Groups("number").Value)
    End Sub


    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "HEADERS GET ENABLING", "NHDS" & vbCrLf)
        Me.TimeOut = 2500
        ' Each field is exactly two word characters, and the reply may end with any run of CR and
        ' LF characters.
        Me.ResponsePattern = "NHDS,(?<enabling>\w\w),(?<number>\w\w)[\r\n]+"
    End Sub

End Class

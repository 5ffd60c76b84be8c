' Two EEPROM queries: EEPRES needs an exact EEPOK reply, and EENREC reads the record count from
' its reply.
Imports Dallaza.Communication

Public Class CommCommandEepromPresent
    Inherits CommCommand


    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "EEPROM", "EEPRES" & vbCrLf)
        Me.TimeOut = 500
        Me.ResponsePattern = "EEPOK\r\n"
    End Sub

End Class

Public Class CommCommandEepromRecords
    Inherits CommCommand

    Public NumRecords As Integer

    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)
        ' The pattern allows exactly three digits, so RECORDS 042 gives 42 and the count stays
        ' within 0 to 999.
        Me.NumRecords = CInt(e.Match.Groups("recs").Value)
    End Sub

    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "EEPROM", "EENREC" & vbCrLf)
        Me.TimeOut = 500
        Me.ResponsePattern = "RECORDS (?<recs>\d{3})\r\n"
    End Sub

End Class

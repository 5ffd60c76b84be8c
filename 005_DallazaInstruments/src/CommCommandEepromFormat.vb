' Sends EEPDEL to the instrument and only checks for a plain OK line, with a timeout of 500.
Imports Dallaza.Communication


Public Class CommCommandEepromFormat
  Inherits CommCommand

  '=======================================================
  'Constructors 
  '========================================================
  Public Sub New(CommPort As CommPort)
    MyBase.New(CommPort, "EEPROM", "EEPDEL" & vbCrLf)
    TimeOut = 500
    ResponsePattern = "OK\r\n"
  End Sub

End Class

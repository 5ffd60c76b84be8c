' Asks the instrument for its serial number with "SN" and keeps the digits from the matched reply.
' The SN property stays Nothing until OnValidate has run.
Imports Dallaza
Imports Dallaza.Communication
Imports System.Text.RegularExpressions

Public Class CommCommandSerialNumber
  Inherits CommCommand

  '-------------------------------------------------------
  '       PUBLIC MEMBER
  '-------------------------------------------------------


  Private mSN As String

  Public ReadOnly Property SN() As String
    Get
      Return mSN
    End Get
  End Property


  '=======================================================
  'Constructors 
  '=======================================================
  Public Sub New(CommPort As CommPort)
    MyBase.New(CommPort, "SERIAL NUMBER", "SN" & vbCrLf)
    TimeOut = 2000
		' Only decimal digits after "SN: " are captured, ending at a CR or LF. A reply with
		' letters in the serial would not match.
		ResponsePattern = "SN: (?<sn>\d+)[\r\n]"
  End Sub

  '=======================================================
  'Service
  '=======================================================
  Protected Overrides Sub OnValidate(e As CommCommandValidateEventArgs)

    mSN = e.Match.Groups("sn").Value

  End Sub


End Class

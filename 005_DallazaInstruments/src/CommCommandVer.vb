' Three identification queries. VER and VERS accept any reply line that starts with VER. RELF
' expects a fixed-shape release line and keeps it as Version.
Imports Dallaza.Communication

Public Class CommCommandVer
    Inherits CommCommand


    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "VERSION", "VER" & vbCrLf)
        Me.TimeOut = 400
        Me.ResponsePattern = "VER.+\r\n"
    End Sub

End Class

Public Class CommCommandVers
    Inherits CommCommand


    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "VERSION", "VERS" & vbCrLf)
        Me.TimeOut = 400
        Me.ResponsePattern = "VER.+\r\n"
    End Sub

End Class

Public Class CommCommandRelf
    Inherits CommCommand

    Private m_Version As String = ""

    Public ReadOnly Property Version() As String
        Get
            Return m_Version
        End Get
    End Property

    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)
        Try
            ' The pattern makes every match 30 characters: 10 + 8 + 2 + 8 plus CRLF. Taking 28
            ' characters therefore drops only the CRLF.
            m_Version = e.Match.Value.Substring(0, 28)
        Catch ex As Exception
            m_Version = e.Match.ToString()
        End Try
    End Sub

    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "INFO RELEASE", "RELF" & vbCrLf)
        Me.TimeOut = 600
        Me.ResponsePattern = "\d{10}[\w\x20\x2D]{8}[A-Z]{2}\d{8}\r\n"
    End Sub

End Class

' Sends AREA,01 and keeps the third of the four six-digit hex addresses in the reply as
' WriteAddress. A nonzero write address sets IsOiml.
Imports Dallaza.Communication

Public Class CommCommandCheckOiml
    Inherits CommCommand

    Private m_IsOiml As Boolean
    Private m_WriteAddress As Integer = 0


    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "", "AREA,01" & vbCrLf, 500, CommCommand.CommPriority.BelowNormal, "AREA,01,((?<fromreadadd>)[0-9a-fA-F]{6}),((?<toreadadd>)[0-9a-fA-F]{6}),((?<fromwriteadd>)[0-9a-fA-F]{6}),((?<towriteadd>)[0-9a-fA-F]{6})")
        m_IsOiml = False
    End Sub

    Public ReadOnly Property IsOiml() As Boolean
        Get
            Return m_IsOiml
        End Get
    End Property

    Public ReadOnly Property WriteAddress() As Integer
        Get
            Return m_WriteAddress
        End Get
    End Property


    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)
        ' The named groups are empty and capture nothing. The hex digits sit in the unnamed outer
        ' groups, which are numbered 1 to 4, so group 3 is the third address. For example, 001000
        ' gives 4096.
        m_WriteAddress = CInt("&H" & e.Match.Groups(3).Value)

        If (m_WriteAddress <> 0) Then m_IsOiml = True

    End Sub
End Class

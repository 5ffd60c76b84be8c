' Sends NHDS with Enabling and Count as two-digit fields and expects OK. Each setter rebuilds the
' request, so the two can be set in either order.
Imports Dallaza.Communication

Public Class CommCommandHeadersSetEnabling
    Inherits CommCommand

    Private m_Enabling As Integer
    Private m_Count As Integer

    Public Property Enabling() As Integer
        Get
            Return m_Enabling
        End Get
        Set(ByVal value As Integer)
            m_Enabling = value
            UpdateValue()
        End Set
    End Property

    Public Property Count() As Integer
        Get
            Return m_Count
        End Get
        Set(ByVal value As Integer)
            m_Count = value
            UpdateValue()
        End Set
    End Property

    Private Sub UpdateValue()
        ' For example, Enabling = 3 and Count = 5 gives NHDS,03,05 and CRLF. PadLeft never
        ' shortens a value, so 100 is sent as three digits.
        Me.mValue = "NHDS," & m_Enabling.ToString.PadLeft(2, "0"c) & "," & m_Count.ToString().PadLeft(2, "0"c) & vbCrLf
    End Sub

    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "HEADERS SET ENABLING", "")
        Me.TimeOut = 2500
        Me.ResponsePattern = "OK[\r\n]+"
    End Sub

End Class

' Reads one header from the instrument. Setting Number rebuilds both the HEAD,nn request and a
' pattern that accepts only the reply for that same number, and OnValidate stores the returned
' font and text.
Imports Dallaza.Communication

Public Class CommCommandHeadersGetHeader
    Inherits CommCommand

    Private m_Number As Integer
    Public Font As Integer
    Public Text As String = ""

    Public Property Number() As Integer
        Get
            Return m_Number
        End Get
        Set(ByVal value As Integer)
            m_Number = value
            Me.mValue = "HEAD," & m_Number.ToString.PadLeft(2, "0"c) & vbCrLf
            Me.ResponsePattern = "HEAD," & m_Number.ToString.PadLeft(2, "0"c) & ",(?<font>\w\w),(?<text>.+?)[\r\n]+"
        End Set
    End Property

    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)
        Font = CInt(e.Match.Groups("font").Value)
        Text = e.Match.Groups("text").Value
    End Sub


    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "HEADERS GET HEADER", "")
        Me.TimeOut = 2500
        ' Set through the property, not the field, so the request exists, since the base
        ' constructor was given an empty one.
        Me.Number = 1
    End Sub

End Class

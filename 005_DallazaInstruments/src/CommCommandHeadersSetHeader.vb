' Writes one header as HEAD,number,font,text and expects OK. Every setter rebuilds the whole
' request from all three fields, so they can be set in any order.
Imports Dallaza.Communication

Public Class CommCommandHeadersSetHeader
    Inherits CommCommand

    Private m_Number As Integer
    Private m_Font As Integer
    ''' <summary>
    ''' Starts empty so UpdateValue can pad it even when Number or Font is set before Text.
    ''' </summary>
    Private m_Text As String = ""

    Public Property Font() As Integer
        Get
            Return m_Font
        End Get
        Set(ByVal value As Integer)
            m_Font = value
            UpdateValue()
        End Set
    End Property

    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal value As String)
            m_Text = value
            UpdateValue()
        End Set
    End Property

    Public Property Number() As Integer
        Get
            Return m_Number
        End Get
        Set(ByVal value As Integer)
            m_Number = value
            UpdateValue()
        End Set
    End Property


    Private Sub UpdateValue()
        ' For example, Number 2, Font 1 and Text ABC give HEAD,02,01,ABC, then 21 spaces and CRLF.
        ' Text longer than 24 characters is sent whole.
        Me.mValue = "HEAD," & m_Number.ToString.PadLeft(2, "0"c) & "," & m_Font.ToString.PadLeft(2, "0"c) & "," & m_Text.PadRight(24) & vbCrLf
    End Sub


    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "HEADERS SET HEADER", "")
        Me.TimeOut = 2500
        Me.ResponsePattern = "OK[\r\n]+"
    End Sub

End Class

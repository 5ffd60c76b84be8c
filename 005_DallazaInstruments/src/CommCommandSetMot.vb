' Builds S-record lines for moving data to and from the instrument. CommCommandSetMot sends one S2
' data record, or the fixed S8 end record when Last is set, and expects OK. CommCommandGetMot asks
' for Length bytes at Offset with a G2 line, or with G8 for the end record, and reads the reply
' into Stream or Length. Both take their checksum from CheckSumMot.Calculate over the count,
' address and data hex text.
Imports Dallaza.Communication

Public Class CommCommandSetMot
    Inherits CommCommand

    Private m_Stream As String
    Private m_Last As Boolean
    Private m_Address As Integer


    Public Property Address() As Integer
        Get
            Return m_Address
        End Get
        Set(ByVal Value As Integer)
            m_Address = Value
            CompleteValue()
        End Set
    End Property

    Public Property Last() As Boolean
        Get
            Return m_Last
        End Get
        Set(ByVal Value As Boolean)
            m_Last = Value
            CompleteValue()
        End Set
    End Property

    Public Property Stream() As String
        Get
            Return m_Stream
        End Get
        Set(ByVal Value As String)
            m_Stream = Value
            CompleteValue()
        End Set
    End Property

    ''' <summary>
    ''' With this constructor, Stream must be set first. Every other setter rebuilds the line and
    ''' reads m_Stream's length.
    ''' </summary>
    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "Set Command MOTOROLA protocol", "")
        Me.TimeOut = 2000

    End Sub

    Public Sub New(ByVal CommPort As CommPort, ByVal Last As Boolean)
        Me.New(CommPort)
        m_Address = 0
        m_Last = Last
        m_Stream = ""
        CompleteValue()


    End Sub

    Public Sub New(ByVal CommPort As CommPort, ByVal Last As Boolean, ByVal Stream As String, ByVal Address As Integer)
        Me.New(CommPort)

        m_Address = Address
        m_Last = Last
        m_Stream = Stream
        CompleteValue()
    End Sub

    Private Sub CompleteValue()
        If Not m_Last Then
            Dim s0, s1, s2 As String

            ' The count is the data bytes plus 3 address bytes and 1 checksum byte, and the stream
            ' holds two hex characters per byte. For example, a 32-character stream is 16 bytes,
            ' so 16 + 4 = 20, which is hex 14.
            s0 = Hex(m_Stream.Length \ 2 + 4).PadLeft(2, "0"c)
            s1 = Hex(m_Address).PadLeft(6, "0"c)

            ' The checksum covers count, address and data, but not the S2 prefix.
            Dim checksum As Integer = CheckSumMot.Calculate(s0 & s1 & m_Stream)

            s2 = Hex(checksum).PadLeft(2, "0"c)

            Me.mValue = "S2" & s0 & s1 & m_Stream & s2 & vbCrLf

        Else
            ' The end record is a fixed line and has no data to checksum.
            Me.mValue = "S804000000FB" & vbCrLf
        End If
        Me.ResponsePattern = "OK\r\n"
    End Sub
End Class

Public Class CommCommandGetMot
    Inherits CommCommand

    Private m_Stream As String
    Private m_Length As Integer
    Private m_Last As Boolean
    Private m_Offset As Integer

    ''' <summary>
    ''' Unlike CommCommandSetMot, these setters do not rebuild the request. The line is built only
    ''' by the constructors.
    ''' </summary>
    Public Property Offset() As Integer
        Get
            Return m_Offset
        End Get
        Set(ByVal Value As Integer)
            m_Offset = Value
        End Set
    End Property

    Public Property Last() As Boolean
        Get
            Return m_Last
        End Get
        Set(ByVal Value As Boolean)
            m_Last = Value
        End Set
    End Property

    Public Property Length() As Integer
        Get
            Return m_Length
        End Get
        Set(ByVal value As Integer)
            m_Length = value
        End Set
    End Property


    Public Property Stream() As String
        Get
            Return m_Stream
        End Get
        Set(ByVal Value As String)
            m_Stream = Value
        End Set
    End Property

    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)
        If Not m_Last Then
            m_Stream = e.Match.Groups("stream").Value
        Else
            ' For example, a length field of 000100 gives 256.
            m_Length = CInt("&H" & e.Match.Groups("length").Value)

        End If
    End Sub

    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "Get Command MOTOROLA protocol", "")
        Me.TimeOut = 2000

    End Sub

    Public Sub New(ByVal CommPort As CommPort, ByVal Last As Boolean)
        Me.New(CommPort)
        m_Last = Last
        m_Length = 0
        m_Stream = ""
        m_Offset = 0
        CompleteValue()
    End Sub

    Public Sub New(ByVal CommPort As CommPort, ByVal Last As Boolean, ByVal Length As Integer, ByVal Offset As Integer)
        Me.New(CommPort)
        m_Last = Last
        m_Length = Length
        m_Offset = Offset
        CompleteValue()


    End Sub

    Private Sub CompleteValue()
        If Not m_Last Then
            Dim s1, s2 As String

            ' The count is fixed: 3 offset bytes, 1 length byte and 1 checksum byte make 5.
            Dim s0 As String = "05"
            Dim s3 As String

            s1 = Hex(m_Offset).PadLeft(6, "0"c)
            ' Length fits in one byte of two hex digits, so 16 is sent as 10.
            s3 = Hex(m_Length).PadLeft(2, "0"c)

            Dim checksum As Integer = CheckSumMot.Calculate(s0 & s1 & s3)

            s2 = Hex(checksum).PadLeft(2, "0"c)

            Me.mValue = "G2" & s0 & s1 & s3 & s2 & vbCrLf
            ' The reply may start with G2 or S2. Because .+ backtracks, the stream takes
            ' everything between the offset and the last two characters before CRLF, which are the
            ' checksum.
            Me.ResponsePattern = "[GS]2(?<count>\w\w)(?<offset>\w{6})(?<stream>.+)(?<checksum>\w\w)\r\n"
        Else
            Me.mValue = "G804000000FB" & vbCrLf
            Me.ResponsePattern = "[GS]8(?<count>04)(?<length>\w{6})(?<checksum>\w\w)\r\n"

        End If

    End Sub
End Class

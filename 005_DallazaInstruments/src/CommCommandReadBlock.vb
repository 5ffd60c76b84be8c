' Reads one block of a print row. Setting Block builds the RBLCK request, and OnValidate writes
' the returned value back into that same IPrintRow. Block must be set before the command runs.
Imports Dallaza.Communication

Public Class CommCommandReadBlock
    Inherits CommCommand

    Private m_Block As IPrintRow
    Private m_IndexFormatString As String = "0"

    Public Property IndexLength() As Integer
        Get
            Return m_IndexFormatString.Length
        End Get
        Set(ByVal Value As Integer)
            ' Only the length of this string is used, as the pad width of the vector number. The
            ' request is built only in the Block setter, so IndexLength has to be set before
            ' Block.
            m_IndexFormatString = New String("0"c, Value)
        End Set
    End Property

    Public Property Block As IPrintRow
        Get
            Return m_Block
        End Get
        Set(ByVal Value As IPrintRow)
            m_Block = Value
            Me.mValue = "RBLCK," & m_Block.VectorNumber.ToString().PadLeft(m_IndexFormatString.Length, "0"c) & "," & m_Block.Index.ToString().PadLeft(3, "0"c) & vbCrLf
        End Set
    End Property


    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)

        m_Block.Value = e.Match.Groups("block").Value
        If m_Block.Value >= 600 Then
            If e.Match.Groups("param").ToString() <> "" Then
                ' Block numbers of 600 and above that come with a parameter are packed into one
                ' value. For example, block 602 with parameter 5 gives (602 - 600 + 128) * 256 + 5
                ' = 33285.
                m_Block.Value = (CInt(e.Match.Groups("block").Value) - 600 + 128) * 256 + CInt(e.Match.Groups("param").Value)
            End If
        End If
        If IsNothing(m_Block.Value) Then m_Block.Value = 0
    End Sub

    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "READ BLOCK", "")
        Me.TimeOut = 1000
        Me.ResponsePattern = "RBLCK,(?<vector>\d{1,}),(?<row>\d{1,}),(?<block>-?\d{1,}),?(?<param>(\d{1,})?)\r\n"
    End Sub

End Class

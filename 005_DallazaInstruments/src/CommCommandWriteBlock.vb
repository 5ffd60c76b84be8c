' Writes one block of a print row with BLCK. The vector number is padded to IndexLength digits,
' and the row index and values to three. Packed parameter values, in the form CommCommandReadBlock
' produces, are split back into a block number and a parameter.
Imports Dallaza.Communication

Public Class CommCommandWriteBlock
    Inherits CommCommand

    Private m_Block As IPrintRow
    Private m_IndexFormatString As String = "0"
    Private m_ParameterPrintBlocksStart As Integer

    Public Property IndexLength() As Integer
        Get
            Return m_IndexFormatString.Length
        End Get
        Set(ByVal Value As Integer)
            m_IndexFormatString = New String("0"c, Value)
            ' Rebuilds the request with the new width. Block must already be set, because its
            ' setter reads m_Block.
            Me.Block = m_Block
        End Set
    End Property

    Public Property Block As IPrintRow
        Get
            Return m_Block
        End Get
        Set(ByVal Value As IPrintRow)
            m_Block = Value
            Dim param As Integer
            ' A value counts as packed when it exceeds 32768 or has bits set above the low ten.
            ' For example, 33285 gives param = 130 - 128 + 600 = 602 and 33285 Mod 256 = 5, so the
            ' request ends in 602,005.
            If (m_Block.Value > 32768) Or ((m_Block.Value And (1023)) <> m_Block.Value) Then
                'display function
                param = (m_Block.Value \ 256) - 128 + m_ParameterPrintBlocksStart

                Me.mValue = "BLCK," & m_Block.VectorNumber.ToString().PadLeft(m_IndexFormatString.Length, "0"c) & "," & m_Block.Index.ToString().PadLeft(3, "0"c) & "," & param.ToString().PadLeft(3, "0"c) & "," & (m_Block.Value Mod 256).ToString().PadLeft(3, "0"c) & vbCrLf
            Else
                Me.mValue = "BLCK," & m_Block.VectorNumber.ToString().PadLeft(m_IndexFormatString.Length, "0"c) & "," & m_Block.Index.ToString().PadLeft(3, "0"c) & "," & m_Block.Value.ToString().PadLeft(3, "0"c) & vbCrLf
            End If
        End Set
    End Property

    Public Property ParameterPrintBlocksStart As Integer
        Get
            Return m_ParameterPrintBlocksStart
        End Get
        Set(ByVal value As Integer)
            m_ParameterPrintBlocksStart = value
        End Set
    End Property

    Public Sub New(ByVal CommPort As CommPort, Optional ByVal param_block_start As Integer = 600)
        MyBase.New(CommPort, "WRITE BLOCK", "")
        Me.TimeOut = 1000
        Me.ResponsePattern = "BLCKOK\r\n"
        ' This base is added back when a packed value is unpacked. The default of 600 matches the
        ' base CommCommandReadBlock subtracts.
        m_ParameterPrintBlocksStart = param_block_start
    End Sub

End Class

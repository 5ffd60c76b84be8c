' Sends READ and turns the reply into a DataWeight. The reply is either the fixed WEIGHLIST line
' or stability, data type, weight text and a two-character unit. Weight returns a new DataWeight
' until a reply has been validated.
Imports Dallaza.Communication

Public Class CommCommandReadWeight
    Inherits CommCommand

    Private m_Weight As DataWeight
    Public ReadOnly Property Weight() As DataWeight
        Get
            If IsNothing(m_Weight) Then
                Return New DataWeight
            Else
                Return m_Weight
            End If
        End Get
    End Property

    Protected Overrides Sub OnValidate(ByVal e As CommCommandValidateEventArgs)
        Dim weightdata As String
        Dim unitmeasure As String
        Dim stability As String
        Dim datatype As String
        Dim Stb As Boolean

        ' This compares against the whole response, and the WEIGHLIST reply carries no fields to
        ' read.
        If Me.Response = "WEIGHLIST" & vbCrLf Then
            Me.m_Weight = New DataWeight("WEIGHLIST")
            Exit Sub
        End If

        weightdata = e.Match.Groups("weightdata").Value
        unitmeasure = e.Match.Groups("unitmeasure").Value
        stability = e.Match.Groups("stability").Value
        datatype = e.Match.Groups("datatype").Value

        Stb = True
        ' Only the exact code ST counts as stable.
        If stability <> "ST" Then Stb = False

        ' Val skips blanks and reads the leading number, so " -12.50" gives -12.5.
        m_Weight = New DataWeight(Convert.ToDecimal(Val(weightdata)), unitmeasure, Stb, datatype)
        Dim dec_point_pos As Integer = InStr(weightdata, ".")
        If dec_point_pos > 0 Then
            ' NumDec counts the characters after the point. In "12.50" the point is at position 3
            ' of 5, which gives 2. With no point, NumDec keeps the value DataWeight gave it.
            m_Weight.NumDec = weightdata.Length - dec_point_pos
        End If
    End Sub

    Public Sub New(ByVal CommPort As CommPort)
        MyBase.New(CommPort, "WEIGHT READING", "READ" & vbCrLf)
        Me.TimeOut = 1000
        Me.ResponsePattern = "(((?<stability>\w\w),(?<datatype>\w\w),(?<weightdata>(\.|-|\x20|\d)*),(?<unitmeasure>[\w\x20]{2}))|(WEIGHLIST))\r\n"
    End Sub

End Class

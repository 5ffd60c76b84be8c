''' <summary>Checksum of a Motorola S record.</summary>
Public Class CheckSumMot
    ''' <summary>
    ''' Ones' complement of the low byte of the sum of the hex byte pairs (count, address and
    ''' data): "0500000010" gives &amp;HEA.
    ''' </summary>
    Public Shared Function Calculate(ByVal hex As String) As Integer
        Dim sum As Integer = 0
        For i As Integer = 0 To hex.Length - 2 Step 2
            sum += Convert.ToInt32(hex.Substring(i, 2), 16)
        Next
        Return (Not sum) And &HFF
    End Function
End Class

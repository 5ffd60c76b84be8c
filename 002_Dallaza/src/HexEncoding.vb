Imports System.Text.RegularExpressions
Imports System.Math
Imports System.Globalization

Public Class HexEncoding


    ''' <summary>
    ''' Only hex digits are counted and other characters are skipped. An odd final digit is not
    ''' counted, so "A0B" gives 1, the same length GetBytes returns.
    ''' </summary>
    Public Function GetByteCount(ByVal HexString As String) As Integer
        Dim NumHexChars As Integer
        Dim C As Char
        For Each C In HexString
            If IsHexDigit(C) Then
                NumHexChars += 1
            End If
        Next
        If NumHexChars Mod 2 > 0 Then
            NumHexChars -= 1
        End If
        Return NumHexChars \ 2 'Each byte is made up of 2 hex characters
    End Function

    ''' <summary>
    ''' Discarded counts every non-hex character, plus one when the digit count is odd. For "A0-B"
    ''' the result is {&amp;HA0} and Discarded is 2.
    ''' </summary>
    Public Overloads Function GetBytes(ByVal hexString As String, ByRef Discarded As Integer) As Byte()
        'Remember, hex strings must have an even number of digits
        'Examples: "A001", "D8", "00A8B9"

        Dim ByteCount As Integer
        Dim HexChars As String = ""
        Discarded = 0

        'Strip Invalid Characters
        Dim C As Char
        For Each C In hexString
            If IsHexDigit(C) Then
                HexChars &= C
            Else
                Discarded += 1 'Keep a record of all discarded characters
            End If
        Next

        'If we have an odd number of characters, discard the last
        'hex digit. This is assuming that an assumed leading zero
        'has been stripped off as per convention.
        If HexChars.Length Mod 2 > 0 Then
            Discarded += 1
            HexChars = HexChars.Substring(0, HexChars.Length - 1)
        End If


        'Each group of 2 characters is one byte
        ByteCount = HexChars.Length \ 2 'Integer Division
        ' Empty or all-invalid input gives ByteCount 0. That declares a zero-length array, so the
        ' loop below does not run.
        Dim Bytes(ByteCount - 1) As Byte

        Dim B As Integer
        Dim I As Integer = 0
        For B = 0 To Bytes.Length - 1
            Dim Temp As String = HexChars.Substring(I, 2)
            Bytes(B) = HexToByte(Temp)
            I += 2
        Next

        Return Bytes
    End Function

    ''' <summary>
    ''' Each byte becomes exactly two uppercase digits, so {&amp;H0A, &amp;HFF} gives "0AFF" and
    ''' GetBytes reads it back unchanged.
    ''' </summary>
    Public Function ToString(ByVal Bytes() As Byte) As String
        Dim HexChars As String = ""
        Dim I As Integer
        For I = 0 To Bytes.Length - 1
            HexChars &= Bytes(I).ToString("X2")
        Next
        Return HexChars
    End Function

    ''' <summary>
    ''' An empty string returns True because no character fails the test.
    ''' </summary>
    Public Function IsHexFormat(ByVal HexString As String) As Boolean
        Dim IsHex As Boolean = True
        Dim C As Char
        For Each C In HexString
            If Not IsHexDigit(C) Then
                IsHex = False
                Exit For
            End If
        Next
        Return IsHex
    End Function

    ''' <summary>
    ''' Accepts 0-9 and A-F in either case. Whitespace and separators are rejected.
    ''' </summary>
    Public Function IsHexDigit(ByVal C As Char) As Boolean
        C = Char.ToUpper(C)
        Dim MinA As Integer = Asc("A")
        Dim Min0 As Integer = Asc("0")
        Dim CharCode As Integer = Convert.ToInt32(C)
        If CharCode >= MinA And CharCode < MinA + 6 Then
            Return True
        ElseIf CharCode >= Min0 And CharCode < Min0 + 10 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function HexToByte(ByVal HexString As String) As Byte

        ' One digit is also accepted, so "F" parses to 15.
        If HexString.Length > 2 OrElse HexString.Length <= 0 Then
            Throw New ArgumentException("hex must be 1 or 2 characters in length")
        End If
        Dim NewByte As Byte = Byte.Parse(HexString, _
                      System.Globalization.NumberStyles.HexNumber)
        Return NewByte

    End Function

End Class

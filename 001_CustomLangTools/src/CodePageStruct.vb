''' <summary>
''' Turns a numeric code page into a display name through one shared lookup with no state, so
''' callers need no instance. Text(1253) returns "Greek" and Text(932) returns "Japanese". The
''' thirteen listed numbers each map to one of the constant names declared below.
''' </summary>
Public Class CodePageStruct


    Private Const DTXT_CP_CYRILLIC As String = "Cyrillic"
    Private Const DTXT_CP_LATIN1 As String = "Latin I"
    Private Const DTXT_CP_GREEK As String = "Greek"
    Private Const DTXT_CP_TURKISH As String = "Turkish"
    Private Const DTXT_CP_HEBREW As String = "Hebrew"
    Private Const DTXT_CP_ARABIC As String = "Arabic"
    Private Const DTXT_CP_BALTIC As String = "Baltic"
    Private Const DTXT_CP_VIETNAM As String = "Vietnam"
    Private Const DTXT_CP_THAI As String = "Thai"
    Private Const DTXT_CP_JAPANESE As String = "Japanese"
    Private Const DTXT_CP_SIMPLE_CHINESE As String = "Simplified Chinese"
    Private Const DTXT_CP_KOREAN As String = "Korean"
    Private Const DTXT_CP_TRADITIONAL_CHINESE As String = "Traditional Chinese"

    Public Shared Function Text(ByVal codepage As Integer) As String
        Select Case codepage
            Case 1251 : Return DTXT_CP_CYRILLIC
            Case 1252 : Return DTXT_CP_LATIN1
            Case 1253 : Return DTXT_CP_GREEK
            Case 1254 : Return DTXT_CP_TURKISH
            Case 1255 : Return DTXT_CP_HEBREW
            Case 1256 : Return DTXT_CP_ARABIC
            Case 1257 : Return DTXT_CP_BALTIC
            Case 1258 : Return DTXT_CP_VIETNAM
            Case 874 : Return DTXT_CP_THAI
            Case 932 : Return DTXT_CP_JAPANESE
            Case 936 : Return DTXT_CP_SIMPLE_CHINESE
            Case 949 : Return DTXT_CP_KOREAN
            Case 950 : Return DTXT_CP_TRADITIONAL_CHINESE
            ' Any number that is not listed, including zero or a negative value, yields an empty
            ' string rather than an error. Callers test for "" to spot an unknown code page; for
            ' example, Text(1250) returns "".
            Case Else
                Return ""
        End Select
    End Function

End Class

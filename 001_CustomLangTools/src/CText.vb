Public Class CText


    ''' <summary>
    ''' Escapes a string that holds any UTF-16 code unit above U+00FF (a nonzero high byte) into one
    ''' char per byte, prefixed by a single Chr(2). Other strings come back unchanged, and so does
    ''' an empty one.
    ''' </summary>
    Public Shared Function ToUnicode(ByVal str As String) As String
        Dim uniEncoding As System.Text.UnicodeEncoding = New System.Text.UnicodeEncoding
        Dim btData() As Byte = uniEncoding.GetBytes(str)
        Dim iCount As Integer
        Dim bUnicode As Boolean = False
        Dim iIndex As Integer
        Dim strRet As String
        Dim strCon As String
        '-------------------------------------------------------------------------
        'Controllo se la stringa e' di tipo Unicode, cioe' se almeno una lettera
        ' e' composta da due bytes
        For iCount = 1 To btData.Length - 1 Step 2
            ' Odd indexes hold the high bytes of the little-endian UTF-16 data.
            If btData(iCount) <> 0 Then
                bUnicode = True
                Exit For
            End If
        Next
        '-------------------------------------------------------------------------
        'Questo codice aggiunge due bytes all'inizio di una stringa Unicode
        If bUnicode = True Then
            strRet = ""
            For iIndex = 0 To btData.Length - 1
                ' Bytes 0, 1 and 2 act as markers: 0 becomes Chr(1) & Chr(1), 1 becomes Chr(1) &
                ' Chr(2) and 2 is doubled; FromUnicode reverses this. For example, "中" (U+4E2D)
                ' gives bytes 2D 4E and returns Chr(2) & "-N".
                If btData(iIndex) = 1 Then
                    strCon = Chr(1) & Chr(2)
                ElseIf btData(iIndex) = 0 Then
                    strCon = Chr(1) & Chr(1)
                ElseIf btData(iIndex) = 2 Then
                    strCon = Chr(2) & Chr(2)
                Else
                    strCon = Chr(btData(iIndex))
                End If
                strRet &= strCon
            Next
            Return Chr(2) + strRet
        Else
            Return str
        End If

    End Function

    ''' <summary>
    ''' Reverses ToUnicode. Input without the marker, or with an even run of leading Chr(2), is
    ''' returned unchanged. A marked input whose decoded byte count is zero or odd yields an empty
    ''' string.
    ''' </summary>
    Public Shared Function FromUnicode(ByVal str As String) As String
        Dim btString() As Byte
        Dim BString As String
        Dim bUnicode As Boolean = False
        Dim iCount As Integer
        Dim nSize As Integer = 0
        Dim iIndex As Integer

        '------------------------------------------------------------------------------
        'Questo codice calcola il numero di byte della prima parte della stringa Unicode
        For iIndex = 0 To str.Length - 1
            ' Counts the leading run of Chr(2). The prefix is one Chr(2) and an escaped byte 2
            ' adds a pair, so ToUnicode output always starts with an odd run.
            If Asc(str.Substring(iIndex, 1)) = 2 Then
                nSize += 1
            Else
                Exit For
            End If
        Next
        '------------------------------------------------------------------------------
        ' Se il numero calcolato e' dispari allora ho individuato una stringa Unicode
        If (nSize Mod 2) > 0 Then bUnicode = True
        '------------------------------------------------------------------------------
        'Se ho un carattere Unicode allora aggiungo al vettore dei bytes il carattere
        'Se il carattere e' composto da solo 2 bytes uguali allora lo escludo perche' 
        'e' un carattere aggiunto per indicare il cambiamento di codepage
        'ES: 0x02, 0x02 -> il byte successivo della stringa originale puo' rappresentare 
        '                 una lettetera Unicode o un carattere della codepage attuale
        'ES: 0x02, 0x41, 0x02 -> il byte successivo della stringa originale puo' 
        '                        rappresentare una lettetera Unicode o un carattere 
        '                        della codepage attuale
        'ES: 0x02, 0x02, 0x41 -> il carattere 0x02 viene escluso perche' e' un carattere
        '                        di cambiamento della codepage, mentre il carattere
        '                        0x64,0x65 e' Unicode perche' e' un carattere Unicode
        'ES: 0x41, 0x02 -> il byte successivo della stringa originale puo' 
        '                  rappresentare una lettetera Unicode o un carattere 
        '                  della codepage attuale
        'ES: 0x64, 0x65 -> il carattere 0x64, 0x65 e' un carattere Unicode
        '------------------------------------------------------------------------------
        If bUnicode = True Then
            btString = Nothing
            iCount = 0
            ' Starts at 1 to skip the prefix.
            iIndex = 1
            Do While iIndex < str.Length
                If Asc(str.Substring(iIndex, 1)) > 2 Then
                    ReDim Preserve btString(iCount)
                    btString(iCount) = Asc(str.Substring(iIndex, 1))
                    iCount += 1
                    iIndex += 1
                ElseIf Asc(str.Substring(iIndex, 1)) = 1 Then
                    ' Chr(1) takes the next char along: Chr(2) gives byte 1, any other byte 0.
                    If iIndex < str.Length - 1 AndAlso Asc(str.Substring(iIndex + 1, 1)) = 2 Then
                        ReDim Preserve btString(iCount)
                        btString(iCount) = Asc(str.Substring(iIndex, 1))
                        iCount += 1
                        iIndex += 2
                    Else
                        ReDim Preserve btString(iCount)
                        btString(iCount) = 0
                        iCount += 1
                        iIndex += 2
                    End If
                ElseIf Asc(str.Substring(iIndex, 1)) = 2 Then
                    If iIndex < str.Length - 1 AndAlso Asc(str.Substring(iIndex + 1, 1)) = 2 Then
                        ReDim Preserve btString(iCount)
                        btString(iCount) = Asc(str.Substring(iIndex, 1))
                        iCount += 1
                        iIndex += 2
                    Else
                        ' A lone Chr(2) carries no byte and is skipped.
                        iIndex += 1
                    End If
                End If
            Loop
            'Se ho trovato dei caratteri Unicode
            If Not btString Is Nothing AndAlso btString.Length > 0 AndAlso (btString.Length Mod 2) = 0 Then
                'Creo la stringa Unicode
                Dim uniEncoding As System.Text.UnicodeEncoding = New System.Text.UnicodeEncoding
                BString = uniEncoding.GetString(btString)
            Else
                BString = ""
            End If
            Return BString
        Else
            Return str
        End If
    End Function

    ''' <summary>
    ''' Encodes text in the code page and stores each byte as a char of the same value; for example,
    ''' "é" with 1252 gives ChrW(&amp;HE9). A codepage of 0 or less returns text unchanged.
    ''' GetEncoding throws for an unknown page, and unmappable chars take the encoding's replacement
    ''' fallback.
    ''' </summary>
    Public Shared Function ToCodePage(ByVal text As String, ByVal codepage As Integer) As String


        Dim strRet As String
        Dim byteCodePage() As Byte
        Dim ce As Text.Encoding
        Dim iIndex As Integer

        strRet = text

        If codepage > 0 Then
            Dim unicodeBytes() As Byte

            'Allocate a Unicode Encoding object

            ce = System.Text.Encoding.GetEncoding(codepage)

            Dim uc As Text.UnicodeEncoding = New Text.UnicodeEncoding

            'convert the Unicode input string

            unicodeBytes = uc.GetBytes(text)

            'encode the unicode string to the output object.

            byteCodePage = System.Text.Encoding.Convert(uc, ce, unicodeBytes)

            strRet = ""

            For iIndex = 0 To byteCodePage.Length - 1
                strRet &= ChrW(byteCodePage(iIndex))
            Next
        End If

        Return strRet
    End Function

    ''' <summary>
    ''' Inverse of ToCodePage. Every char must be at most 255, or CByte throws an OverflowException.
    ''' A codepage of 0 or less returns text unchanged.
    ''' </summary>
    Public Shared Function CodePageToUnicode(ByVal text As String, ByVal codepage As Integer) As String

        Dim strRet As String
        Dim byteUnicode() As Byte
        Dim byteCodePage() As Byte
        Dim ce As Text.Encoding
        Dim uc As Text.UnicodeEncoding
        Dim iIndex As Integer
        Dim currByte As Byte

        strRet = text

        If codepage > 0 Then

            'Allocate a Unicode Encoding object

            ce = System.Text.Encoding.GetEncoding(codepage)

            uc = New Text.UnicodeEncoding

            ReDim byteCodePage(text.Length - 1)

            For iIndex = 0 To byteCodePage.Length - 1
                currByte = CByte(AscW(text.Substring(iIndex, 1)))
                byteCodePage(iIndex) = currByte
            Next

            'convert the code page input string

            byteUnicode = System.Text.Encoding.Convert(ce, uc, byteCodePage)

            strRet = uc.GetString(byteUnicode)

        End If

        Return strRet
    End Function

End Class

''' <summary>
''' Frames byte messages for an STX/ETX link and unframes them. EncodeMessage appends a CRC16 of the
''' payload, sent low byte first, and wraps everything between STX and ETX. Any byte in the mask set
''' (STX, ETX, DLE and the extra bytes given to the constructor) is sent as DLE followed by the byte
''' with bit 7 set. DecodeMessage checks the framing, reverses the masking and recomputes the CRC
''' with the same polynomial and seed. Both ends therefore need an instance built with identical
''' polynomial, seed and extra mask bytes. The decoded payload is copied into a buffer the caller
''' allocates.
''' </summary>
<CLSCompliant(False)> _
Public Class StxEtxProtocol

    ' Bytes relativi al protocollo
    Private Const STX As Byte = &H2
    Private Const ETX As Byte = &H3
    Private Const DLE As Byte = &H10
    Private _Polynomial As UInt16
    Private _Seed As UInt16

    ' Char che sono soggetti ad essere mascherati
    Private _ToMask As Byte() = {STX, ETX, DLE}

    Public Sub New(ByVal poly As UInt16, ByVal seed As UInt16, ByVal others_to_mask As Byte())

        Dim old_len, i As Integer

        _Polynomial = poly
        _Seed = seed

        If Not others_to_mask Is Nothing Then
            ' copia andando in coda
            old_len = _ToMask.Length
            ' The extra bytes are appended after the three fixed ones, so the protocol bytes are
            ' always masked.
            ReDim Preserve _ToMask(_ToMask.Length + others_to_mask.Length - 1)
            For i = 0 To others_to_mask.Length - 1
                _ToMask(old_len) = others_to_mask(i)
                old_len += 1
            Next
        End If

    End Sub

    ''' <summary>
    ''' A linear scan of the mask set; duplicate entries change nothing.
    ''' </summary>
    Private Function IsToMask(ByVal val As Byte) As Boolean

        Dim itm As Byte
        Dim ret As Boolean = False
        For Each itm In _ToMask
            If val = itm Then
                ret = True
                Exit For
            End If
        Next
        Return ret

    End Function


    Public Function EncodeMessage(ByVal msg() As Byte) As Byte()

        ' This holds 2n+11 bytes. The worst case is STX, n doubled payload bytes, two doubled CRC
        ' bytes and ETX, which is 2n+6, so the writes never run past the end.
        Dim encoded(2 * msg.Length + 10) As Byte
        Dim len As Integer
        Dim crc As UInt16
        Dim brc As Byte

        len = 1 ' Inizializzo così per tenere conto dello STX
        Dim i As Integer

        ' Calcolo il crc del messaggio
        crc = CRC16.Calculate(msg, msg.Length, _Polynomial, _Seed)

        ' Il messaggio dovrà essere mascherato

        ' Aggiungo lo STX al messaggio
        encoded(0) = STX
        For i = 0 To msg.Length - 1
            Dim tmpchar As Byte

            tmpchar = msg(i)

            ' For example, a payload byte &H02 goes out as &H10 &H82.
            If (IsToMask(tmpchar) = True) Then
                encoded(len) = DLE
                len = len + 1
                tmpchar = tmpchar Or &H80
            End If

            ' Aggiungo uno ad uno i bytes del messaggio originale
            encoded(len) = tmpchar
            len = len + 1

        Next

        ' gestisco le mask del checksum
        ' Byte meno significativo

        brc = CType(crc And &HFF, Byte)

        If (IsToMask(brc) = True) Then
            encoded(len) = DLE
            len = len + 1
            brc = brc Or &H80
        End If
        encoded(len) = brc
        len = len + 1

        ' Byte più significativo

        brc = CType(crc >> 8, Byte)


        If (IsToMask(brc) = True) Then
            encoded(len) = DLE
            len = len + 1
            brc = brc Or &H80
        End If
        encoded(len) = brc
        len = len + 1

        ' Aggiungo lo ETX al messaggio
        encoded(len) = ETX
        ' The array is cut down to STX through ETX. A one-byte payload with no masking gives 5
        ' bytes, the smallest length DecodeMessage accepts.
        ReDim Preserve encoded(len)
        Return encoded
    End Function


    Public Function DecodeMessage(ByVal msg() As Byte, ByVal len As Integer, ByRef decoded As Byte(), ByRef decoded_len As Integer) As Boolean

        Dim tmplen As Integer
        Dim skipThis As Boolean
        Dim i As Integer
        Dim calc_crc, rcvd_crc As UInt16
        Dim brc As Byte
        Dim ret As Boolean = False

        ' A valid frame needs at least STX, one payload byte, two CRC bytes and ETX.
        If len < 5 Then
            Return False

        End If

        If msg Is Nothing OrElse len > msg.Length Then
            Return False
        End If

        If Not (msg(0) = STX) Then
            Return False
        End If

        If Not (msg(len - 1) = ETX) Then
            Return False
        End If

        Dim tmp(len + 1) As Byte

        ' Scorro, 
        tmplen = 0
        skipThis = False
        i = 1

        ' Only the bytes between STX and ETX are scanned. A DLE is dropped and marks the next
        ' byte, whose bit 7 is cleared to undo the encoder's Or &H80.
        While i < len - 1
            brc = msg(i)
            i = i + 1
            If (brc = DLE) Then
                skipThis = True
                Continue While
            End If
            If (skipThis = True) Then
                brc = brc And &H7F
            End If
            skipThis = False
            tmp(tmplen) = brc
            tmplen = tmplen + 1
        End While

        If tmplen < 2 Then
            Return False
        End If

        ' Qui ho tmp che è il payload del comando + crc
        ' verifico il crc    
        calc_crc = CRC16.Calculate(tmp, tmplen - 2, _Polynomial, _Seed)

        ' The last unmasked byte is the CRC's high byte and the one before it is the low byte,
        ' matching the order EncodeMessage writes them in.
        rcvd_crc = tmp(tmplen - 1)
        rcvd_crc = CType(rcvd_crc * 256, UInt16)
        rcvd_crc = CType(rcvd_crc + tmp(tmplen - 2), UInt16)

        If rcvd_crc = calc_crc Then
            ' decoded must already hold at least the payload length; otherwise the call fails even
            ' though the CRC matched. decoded_len is set only on success.
            If decoded Is Nothing OrElse decoded.Length < tmplen - 2 Then
                Return False
            End If
            ' Ok, posso copiare il payload del comando nel buffer
            For i = 0 To tmplen - 3
                decoded(i) = tmp(i)
            Next
            decoded_len = tmplen - 2
            ret = True
        End If
        Return ret
    End Function


End Class

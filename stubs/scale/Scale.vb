' Stand-in of the weighing scale, a device: it answers the commands of CustomLangTools and
' Dallaza.Instruments over TCP on 127.0.0.1, one CR LF ended line per command, from one state
' shared by the connections it takes one after another. Its texts come from scale-data.txt
' beside it. Usage: mono Scale.exe PORT [NAME,rr,ss,bb]   (the optional firmware version)
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Module Scale
    Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
    Private ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

    ' Data file
    Private Version As String
    Private CodePages As String
    Private ReadOnly Languages As New List(Of String())     ' code, name, code page
    Private ReadOnly Sections As New List(Of String())      ' name, first text
    Private ReadOnly Texts As New List(Of String())         ' one per language

    ' State
    Private SetupMode As Boolean = True
    Private AnswersLeft As Integer = -1                    ' -1: no limit
    Private Selected As Integer
    Private CustomHeader As String = "  ,                ,1252"
    Private CustomTexts As List(Of String)
    Private PendingTexts As List(Of String)
    Private ReadOnly Load As Decimal = 1.25D
    Private ZeroOffset As Decimal
    Private Tare As Decimal
    Private AlibiRecords As Integer
    Private NumHeaders As String = "01,04"
    Private ReadOnly Headers As New Dictionary(Of String, String)
    Private ReadOnly Blocks As New Dictionary(Of String, String)
    Private ReadOnly Memory As New SortedDictionary(Of Integer, Byte)
    Private SethMode As Boolean

    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: Scale.exe PORT [NAME,rr,ss,bb]")
            Return 2
        End If
        LoadData(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "scale-data.txt"))
        If args.Length > 1 Then Version = args(1)
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("scale stand-in listening on 127.0.0.1:" & args(0))
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Try
                    Serve(client.GetStream())
                Catch ex As IOException
                End Try
            End Using
        Loop
    End Function

    Private Sub LoadData(ByVal file As String)
        For Each line As String In IO.File.ReadAllLines(file, Encoding.UTF8)
            If line.StartsWith("#") OrElse Not line.Contains("=") Then Continue For
            Dim key As String = line.Substring(0, line.IndexOf("="c))
            Dim value As String = line.Substring(key.Length + 1)
            Select Case key
                Case "VERSION" : Version = value
                Case "CODEPAGES" : CodePages = value
                Case "LANG" : Languages.Add(value.Split(","c))
                Case "SECTION" : Sections.Add(value.Split(","c))
                Case "TEXT" : Texts.Add(value.Split("|"c))
            End Select
        Next
    End Sub

    Private Sub Serve(ByVal stream As NetworkStream)
        Dim pending As New List(Of Byte)
        Dim buffer(4095) As Byte
        Do
            Dim n As Integer = stream.Read(buffer, 0, buffer.Length)
            If n <= 0 Then Exit Sub
            pending.AddRange(buffer.Take(n))
            Do
                Dim command As String = Nothing
                Dim text As String = Latin1.GetString(pending.ToArray())
                If text.StartsWith(ChrW(27) & "#P") Then
                    command = text.Substring(0, 3)
                    pending.RemoveRange(0, 3)
                Else
                    Dim eol As Integer = text.IndexOf(vbCrLf, StringComparison.Ordinal)
                    If eol < 0 Then Exit Do
                    command = text.Substring(0, eol)
                    pending.RemoveRange(0, eol + 2)
                End If
                ' TALK ends a SILENT spell.
                If command = "TALK" Then AnswersLeft = -1
                Dim reply As String = Answer(command)
                If reply IsNot Nothing AndAlso AnswersLeft <> 0 Then
                    If AnswersLeft > 0 Then AnswersLeft -= 1
                    Dim bytes() As Byte = Latin1.GetBytes(reply & vbCrLf)
                    stream.Write(bytes, 0, bytes.Length)
                End If
            Loop
        Loop
    End Sub

    ''' <summary>The reply line to a command (without CR LF), Nothing for none.</summary>
    Private Function Answer(ByVal c As String) As String
        Dim m As RegularExpressions.Match
        Select Case c
            Case "VER" : Return "VER," & Version
            Case "VERS" : Return If(SetupMode, "VER," & Version, "ERR03")
            Case "TSECT" : Return Sections.Count.ToString("00")
            Case "LANG"
                Dim s As New StringBuilder(Texts.Count.ToString("0000"))
                For Each l As String() In Languages
                    s.Append(";" & l(0) & "," & l(1) & "," & CInt(l(2)).ToString("0000"))
                Next
                Return Latin1.GetString(Encoding.GetEncoding(1252).GetBytes(s.ToString()))
            Case "CODEPAGE" : Return String.Join(",", CodePages.Split(","c).Select(Function(p) CInt(p).ToString("0000")))
            Case "CUSLANG" : Return CustomHeader
            Case "SLANG"
                Selected = 0
                Return "OK"
            Case "CUSADD"
                PendingTexts = New List(Of String)
                Return "OK"
            Case "CUSADDC"
                If PendingTexts Is Nothing Then Return "ERR03"
                CustomTexts = PendingTexts
                PendingTexts = Nothing
                Return "OK"
            Case "READ" : Return WeightLine()
            Case "T"
                Tare = Load - ZeroOffset
                Return Nothing
            Case "Z"
                ZeroOffset = Load
                Tare = 0
                Return Nothing
            Case "P", "NTGS" : Return Nothing
            Case "CMDRESET"
                SetupMode = False
                Return "OK"
            Case "CMDSETUP"
                SetupMode = True
                Return "OK"
            Case "RELF" : Return "0000000123" & Version.Split(","c)(0).PadRight(8).Substring(0, 8) & "EN20260801"
            Case "PID"
                AlibiRecords += 1
                Return "PIDST,1," & Field(Load - ZeroOffset, 10) & "kg," & If(Tare <> 0, "TW", "  ") & Field(Tare, 10) & "kg,00001-" & AlibiRecords.ToString("000000")
            Case "SN" : Return "SN: 20260001"
            Case "EEPRES" : Return "EEPOK"
            Case "EENREC" : Return "RECORDS " & AlibiRecords.ToString("000")
            Case "EEPDEL"
                AlibiRecords = 0
                Return "OK"
            Case "AREA,01", "AREA,02" : Return c & ",000000,00FFFF,001000,001FFF"
            Case "AREA,00", "AREA,03", "BAUD,115200" : Return "OK"
            Case "NHDS" : Return "NHDS," & NumHeaders
            Case ChrW(27) & "#P"
                SethMode = Not SethMode
                Return If(SethMode, "ON", "OFF")
            Case "SILENT"
                AnswersLeft = 0
                Return Nothing
            Case "G804000000FB"
                Dim length As Integer = If(Memory.Count = 0, 0, Memory.Keys.Last() + 1)
                Return Record("S8", length, "")
        End Select
        m = RegularExpressions.Regex.Match(c, "^SILENT,(\d+)$")
        If m.Success Then
            AnswersLeft = CInt(m.Groups(1).Value)
            Return Nothing
        End If
        m = RegularExpressions.Regex.Match(c, "^LANGCODE,(\d),(\w\w)$")
        If m.Success Then
            Languages(CInt(m.Groups(1).Value))(0) = m.Groups(2).Value
            Return Nothing
        End If
        m = RegularExpressions.Regex.Match(c, "^TSECT(\d\d)$")
        If m.Success Then
            Dim i As Integer = CInt(m.Groups(1).Value)
            If i >= Sections.Count Then Return "ERR02"
            Return Sections(i)(0) & "," & CInt(Sections(i)(1)).ToString("0000")
        End If
        m = RegularExpressions.Regex.Match(c, "^CUSLANG,(.*,.*,\d{4})$")
        If m.Success Then
            CustomHeader = m.Groups(1).Value
            Return "OK"
        End If
        m = RegularExpressions.Regex.Match(c, "^SLANG(\d\d)$")
        If m.Success Then
            Dim i As Integer = CInt(m.Groups(1).Value)
            If i > Languages.Count OrElse (i = Languages.Count AndAlso CustomTexts Is Nothing) Then Return "ERR03"
            Selected = i
            Return "OK"
        End If
        m = RegularExpressions.Regex.Match(c, "^RTEXT,(\d{4}),0001$")
        If m.Success Then Return ReadText(CInt(m.Groups(1).Value))
        If c.StartsWith("CUST,") Then
            If PendingTexts Is Nothing Then Return "ERR03"
            PendingTexts.Add(c.Substring(5))
            Return "OK"
        End If
        m = RegularExpressions.Regex.Match(c, "^FMT\d{3}$|^BRIDGE\d+$")
        If m.Success Then Return "OK"
        m = RegularExpressions.Regex.Match(c, "^UNLOCK,(\d{5})$")
        If m.Success Then Return If(m.Groups(1).Value = "12345", "OK", "ERR07")
        m = RegularExpressions.Regex.Match(c, "^HEAD,(\d\d)(,(\d\d),(.*))?$")
        If m.Success Then
            If m.Groups(2).Success Then
                Headers(m.Groups(1).Value) = m.Groups(3).Value & "," & m.Groups(4).Value
                Return "OK"
            End If
            Dim h As String = Nothing
            If Not Headers.TryGetValue(m.Groups(1).Value, h) Then h = "00," & New String(" "c, 24)
            Return "HEAD," & m.Groups(1).Value & "," & h
        End If
        m = RegularExpressions.Regex.Match(c, "^NHDS,(\d\d,\d\d)$")
        If m.Success Then
            NumHeaders = m.Groups(1).Value
            Return "OK"
        End If
        m = RegularExpressions.Regex.Match(c, "^BLCK,(\d+,\d+),(-?\d+(,\d+)?)$")
        If m.Success Then
            Blocks(m.Groups(1).Value) = m.Groups(2).Value
            Return "BLCKOK"
        End If
        m = RegularExpressions.Regex.Match(c, "^RBLCK,(\d+,\d+)$")
        If m.Success Then
            Dim b As String = Nothing
            If Not Blocks.TryGetValue(m.Groups(1).Value, b) Then b = "000"
            Return "RBLCK," & m.Groups(1).Value & "," & b
        End If
        m = RegularExpressions.Regex.Match(c, "^S2([0-9A-F]{2})([0-9A-F]{6})([0-9A-F]*)([0-9A-F]{2})$")
        If m.Success Then
            Dim data As String = m.Groups(3).Value
            If Convert.ToInt32(m.Groups(1).Value, 16) <> data.Length \ 2 + 4 Then Return "ERR02"
            If Sum(c.Substring(2, c.Length - 4)) <> Convert.ToInt32(m.Groups(4).Value, 16) Then Return "ERR06"
            Dim address As Integer = Convert.ToInt32(m.Groups(2).Value, 16)
            For i As Integer = 0 To data.Length \ 2 - 1
                Memory(address + i) = Convert.ToByte(data.Substring(i * 2, 2), 16)
            Next
            Return "OK"
        End If
        If RegularExpressions.Regex.IsMatch(c, "^S8[0-9A-F]+$") Then Return "OK"
        m = RegularExpressions.Regex.Match(c, "^G205([0-9A-F]{6})([0-9A-F]{2})[0-9A-F]{2}$")
        If m.Success Then
            Dim address As Integer = Convert.ToInt32(m.Groups(1).Value, 16)
            Dim data As New StringBuilder
            For i As Integer = 0 To Convert.ToInt32(m.Groups(2).Value, 16) - 1
                Dim b As Byte = 0
                Memory.TryGetValue(address + i, b)
                data.Append(b.ToString("X2"))
            Next
            Return Record("S2", address, data.ToString())
        End If
        Return "ERR01"
    End Function

    ''' <summary>An S record: type, count, 24-bit address, data, Motorola checksum.</summary>
    Private Function Record(ByVal type As String, ByVal address As Integer, ByVal data As String) As String
        Dim body As String = (data.Length \ 2 + 4).ToString("X2") & address.ToString("X6") & data
        Return type & body & Sum(body).ToString("X2")
    End Function

    ''' <summary>Ones' complement of the low byte of the sum of the hex byte pairs.</summary>
    Private Function Sum(ByVal hex As String) As Integer
        Dim total As Integer = 0
        For i As Integer = 0 To hex.Length - 2 Step 2
            total += Convert.ToInt32(hex.Substring(i, 2), 16)
        Next
        Return (Not total) And &HFF
    End Function

    Private Function Field(ByVal value As Decimal, ByVal width As Integer) As String
        Return value.ToString("0.000", Invariant).PadLeft(width)
    End Function

    Private Function WeightLine() As String
        Dim gross As Decimal = Load - ZeroOffset
        If Tare <> 0 Then Return "ST,NT," & Field(gross - Tare, 8) & ",kg"
        Return "ST,GS," & Field(gross, 8) & ",kg"
    End Function

    ''' <summary>Text i of the selected language in its code page, or of the custom language.</summary>
    Private Function ReadText(ByVal i As Integer) As String
        If Selected = Languages.Count Then
            Return If(i < CustomTexts.Count, CustomTexts(i), "")
        End If
        If i >= Texts.Count Then Return "ERR02"
        Dim row As String() = Texts(i)
        Dim text As String = If(Selected < row.Length, row(Selected), "")
        Return Latin1.GetString(Encoding.GetEncoding(CInt(Languages(Selected)(2))).GetBytes(text))
    End Function
End Module

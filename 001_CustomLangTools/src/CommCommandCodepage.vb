' Each class wraps one text command for the comm port. Its constructor passes the base class a
' command line ending in CRLF, then sets a TimeOut and a regex ResponsePattern that the reply must
' fit. Classes that read data override OnValidate, which receives the regex Match. They copy named
' groups, whose names must equal those in their own ResponsePattern, into fields exposed by
' read-only properties. Until OnValidate has run, those properties hold the field defaults:
' Nothing for strings and 0 for integers.
Imports Dallaza.Communication

Public Class CommCommandCodepage
    Inherits Dallaza.Communication.CommCommand

    Private m_StringCodePages As String

    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort)
        MyBase.New(CommPort, "", "CODEPAGE" + vbCrLf)

        TimeOut = 1000

        ' The reply is one or more four-digit numbers, each optionally followed by a comma.
        ' "1251,1252\r\n" gives codepages "1251,1252". The value is kept as the raw
        ' comma-separated string and is not split here.
        ResponsePattern = "(?<codepages>(\d{4},?)+)\r\n"
    End Sub

    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)
        m_StringCodePages = e.Match.Groups("codepages").Value
    End Sub

    ''' <summary>
    ''' Returns Nothing if no reply has been validated yet.
    ''' </summary>
    Public ReadOnly Property CodePages() As String
        Get
            Return m_StringCodePages
        End Get
    End Property

End Class


Public Class CommCommandStartTranslate
    Inherits Dallaza.Communication.CommCommand

    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort)
        MyBase.New(CommPort, "", "CUSADD" + vbCrLf)

        ' This is the only command here given 5000 instead of 1000, which allows its reply more
        ' time to arrive.
        TimeOut = 5000

        ResponsePattern = "OK\r\n"
    End Sub

End Class

Public Class CommCommandStopTranslate
    Inherits Dallaza.Communication.CommCommand

    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort)
        MyBase.New(CommPort, "", "CUSADDC" + vbCrLf)

        TimeOut = 1000

        ResponsePattern = "OK\r\n"
    End Sub

End Class

Public Class CommCommandGetCustomLang
    Inherits Dallaza.Communication.CommCommand

    Private m_StringCustomLang As String

    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort)
        MyBase.New(CommPort, "", "CUSLANG" + vbCrLf)

        TimeOut = 1000

        ' The reply must end with a field of four digits after two comma-separated fields.
        ' "XX,Custom,1251\r\n" gives customlang "XX,Custom,1251". Because .* is greedy and can
        ' also match commas, several such entries on one line are captured together as one string.
        ResponsePattern = "(?<customlang>(.*,.*,\d{4},?))\r\n"
    End Sub

    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)
        m_StringCustomLang = e.Match.Groups("customlang").Value
    End Sub

    Public ReadOnly Property GetCustomLang() As String
        Get
            Return m_StringCustomLang
        End Get
    End Property


End Class

Public Class CommCommandSetCustomLang
    Inherits Dallaza.Communication.CommCommand
    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort, ByVal Label As String, ByVal Description As String, ByVal Codepage As Integer)
        ' Codepage is zero-padded to four digits, so 874 becomes "0874" and fits the \d{4} the
        ' reply patterns expect. Label and Description are inserted as they are, so they must
        ' contain no comma or line break to keep the fields apart.
        MyBase.New(CommPort, "", "CUSLANG," & Label & "," & Description & "," & Format(Codepage, "0000") & vbCrLf)

        TimeOut = 1000

        ResponsePattern = "OK\r\n"
    End Sub
End Class

Public Class CommCommandWriteText
    Inherits Dallaza.Communication.CommCommand

    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort, ByVal Text As String)
        MyBase.New(CommPort, "", "CUST," & Text & vbCrLf)

        TimeOut = 1000

        ResponsePattern = "OK\r\n"
    End Sub

End Class


Public Class CommCommandGetLang
    Inherits Dallaza.Communication.CommCommand

    Private m_NumTexts As Integer
    Private m_StringLanguages As String

    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort)
        MyBase.New(CommPort, "", "LANG" + vbCrLf)

        TimeOut = 1000

        ' The reply is a four-digit text count followed by one or more
        ' ";label,description,codepage" entries. "0120;EN,English,1252\r\n" gives texts "0120" and
        ' languages ";EN,English,1252". Note that the languages string keeps its leading
        ' semicolon.
        ResponsePattern = "(?<texts>\d{4})(?<languages>(;.*,.*,\d{4})+)\r\n"
    End Sub

    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)
        ' Val reads the leading digits, so "0120" becomes 120.
        m_NumTexts = Val(e.Match.Groups("texts").Value)
        m_StringLanguages = e.Match.Groups("languages").Value
    End Sub

    Public ReadOnly Property NumTexts() As Integer
        Get
            Return m_NumTexts
        End Get
    End Property

    Public ReadOnly Property Languages() As String
        Get
            Return m_StringLanguages
        End Get
    End Property
End Class

Public Class CommCommandReadTexts
    Inherits Dallaza.Communication.CommCommand

    Private m_Text As String
    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort, ByVal StartText As Integer, ByVal NumTexts As Integer)
        ' Both numbers are zero-padded to four digits: a start of 5 with 10 texts sends
        ' "RTEXT,0005,0010\r\n".
        MyBase.New(CommPort, "", "RTEXT," & Format(StartText, "0000") & "," & Format(NumTexts, "0000") & vbCrLf)

        TimeOut = 1000

        ' In .NET regex the dot does not match \n, so the capture covers at most one line, the
        ' text before its CRLF.
        ResponsePattern = "(?<text>.*)\r\n"
    End Sub

    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)
        Dim sText As String
        sText = e.Match.Groups("text").Value
        ' This keeps Text a string, never Nothing, once a reply has been validated.
        If sText Is Nothing Then
            m_Text = ""
        Else
            m_Text = sText
        End If
    End Sub

    Public ReadOnly Property Text() As String
        Get
            Return m_Text
        End Get
    End Property
End Class

Public Class CommCommandSetLang
    Inherits Dallaza.Communication.CommCommand
    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort, ByVal Language As Integer)
        ' Language is padded to two digits: 3 sends "SLANG03". CommCommandResetLang sends the same
        ' prefix with no number.
        MyBase.New(CommPort, "", "SLANG" & Format(Language, "00") & vbCrLf)

        TimeOut = 1000

        ResponsePattern = "OK\r\n"
    End Sub
End Class

Public Class CommCommandResetLang
    Inherits Dallaza.Communication.CommCommand
    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort)
        MyBase.New(CommPort, "", "SLANG" & vbCrLf)

        TimeOut = 1000

        ResponsePattern = "OK\r\n"
    End Sub
End Class


Public Class CommCommandNumTextSections
    Inherits Dallaza.Communication.CommCommand

    Private m_NumSections As Integer

    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort)
        MyBase.New(CommPort, "", "TSECT" + vbCrLf)

        TimeOut = 1000

        ' The reply must be exactly two digits; "07" gives 7.
        ResponsePattern = "(?<sections>\d{2})\r\n"
    End Sub

    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)
        m_NumSections = Val(e.Match.Groups("sections").Value)
    End Sub

    Public ReadOnly Property NumSections() As Integer
        Get
            Return m_NumSections
        End Get
    End Property


End Class


Public Class CommCommandTextSection
    Inherits Dallaza.Communication.CommCommand

    Private m_StringSection As String

    Public Sub New(ByVal CommPort As Dallaza.Communication.CommPort, ByVal Section As Integer)
        ' The same TSECT prefix as CommCommandNumTextSections is used here. The two-digit suffix,
        ' for example "TSECT04" for section 4, is what turns the count query into a request for
        ' one section.
        MyBase.New(CommPort, "", "TSECT" & Format(Section, "00") + vbCrLf)

        TimeOut = 1000

        ' The captured section ends with a comma and four digits, for example "Name,0040", and is
        ' kept whole.
        ResponsePattern = "(?<section>.*,\d{4})\r\n"
    End Sub

    Protected Overrides Sub OnValidate(ByVal e As Dallaza.Communication.CommCommandValidateEventArgs)
        m_StringSection = e.Match.Groups("section").Value
    End Sub

    Public ReadOnly Property Section() As String
        Get
            Return m_StringSection
        End Get
    End Property
End Class

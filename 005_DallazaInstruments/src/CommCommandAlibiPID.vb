' Sends the "PID" request over a CommPort and, when the reply matches ResponsePattern, turns it
' into gross and tare weights and a PID string. OnValidate reads the named groups of the match it
' receives and fills the three private fields. Until a reply has been validated, the weight
' properties hand back fresh empty DataWeight objects and PID is Nothing.
Imports Dallaza.Communication
Imports System.Text.RegularExpressions

Public Class CommCommandAlibiPID
    Inherits CommCommand



    '-------------------------------------------------------
    '       PRIVATE MEMBER
    '-------------------------------------------------------
    Private m_GrossWeight As DataWeight
    Private m_TareWeight As DataWeight
    Private m_PID As String


    '-------------------------------------------------------
    '       PUBLIC PROPERTY
    '-------------------------------------------------------
    Public ReadOnly Property GrossWeight() As DataWeight
        Get
            ' A new DataWeight is built on every call and never stored, so changes made to it
            ' before validation are lost.
            If m_GrossWeight Is Nothing Then
                Return New DataWeight
            End If
            Return m_GrossWeight
        End Get
    End Property

    Public ReadOnly Property TareWeight() As DataWeight
        Get
            If m_TareWeight Is Nothing Then
                Return New DataWeight
            End If
            Return m_TareWeight
        End Get
    End Property


    Public ReadOnly Property PID() As String
        Get
            Return m_PID
        End Get
    End Property

    '=======================================================
    'Constructor 
    '=======================================================
    Public Sub New(CommPort As CommPort)
        MyBase.New(CommPort, "ALIBI PID", "PID" & vbCrLf)

        TimeOut = 2000
        ' Gross and tare are fixed ten-character fields of digits, dots, minus signs and spaces
        ' (the class also admits '|'). The PID must be five digits, a hyphen, then six digits.
        ResponsePattern = "PID(?<stability>\w\w),(?<scale>\d),(?<gross>[\.|-|\x20|\d]{10})[\w\x20]{2},(?<taretype>[\w\x20]{2})(?<tare>[\.|-|\x20|\d]{10})(?<unitmeasure>[\w\x20]{2})," & _
            "(?<pidvalue>(\d{5}-\d{6}))[\r\n]"


    End Sub

    '=======================================================
    'Service
    '=======================================================
    Protected Overrides Sub OnValidate(e As CommCommandValidateEventArgs)

        Dim decpos As Integer
        Dim scalestring As String
        Dim grossstring As String
        Dim taretype As String
        Dim tarestring As String
        Dim unitmeasure As String
        Dim PIDvalue As String

        'Organize the results
        scalestring = e.Match.Groups("scale").Value
        grossstring = e.Match.Groups("gross").Value
        taretype = e.Match.Groups("taretype").Value
        tarestring = e.Match.Groups("tare").Value
        unitmeasure = e.Match.Groups("unitmeasure").Value
        PIDvalue = e.Match.Groups("pidvalue").Value


        'Gross weight
        m_GrossWeight = New DataWeight(Convert.ToDecimal(Val(grossstring)), unitmeasure)

        ' InStr is 1-based, so "  1234.567" gives a dot position of 7 and NumDec of 10 - 7 = 3.
        ' With no dot, NumDec keeps its default.
        decpos = InStr(grossstring, ".")
        If decpos > 0 Then m_GrossWeight.NumDec = grossstring.Length - decpos

        m_GrossWeight.NumScale = Val(scalestring)

        'Tare weight
        m_TareWeight = New DataWeight(Convert.ToDecimal(Val(tarestring)), unitmeasure)
        ' The tare reuses the gross decimal count rather than scanning its own field.
        m_TareWeight.NumDec = m_GrossWeight.NumDec

        ' Only the "PT" tare type sets Preset; any other code leaves it at its default.
        If taretype = "PT" Then
            m_TareWeight.Preset = True
        End If
        m_TareWeight.NumScale = Val(scalestring)

        m_PID = PIDvalue


    End Sub


End Class

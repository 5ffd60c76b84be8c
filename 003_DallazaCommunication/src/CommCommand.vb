''' <summary>
''' Each value has the same number as its CommCommandExceptionMeaning; ERRM1 pairs with ERR_TIMEOUT.
''' </summary>
Public Enum CommCommandExceptionType
    ERRM1 = -1
    ERR00 = 0
    ERR01 = 1
    ERR02 = 2
    ERR03 = 3
    ERR04 = 4
    ERR05 = 5
    ERR06 = 6
    ERR07 = 7
End Enum

Public Enum CommCommandExceptionMeaning
    ERR_TIMEOUT = -1
    OK = 0
    ERR_WRONG = 1
    ERR_DATAWRONG = 2
    ERR_NOT_ALLOWED = 3
    ERR_UNKNOWN = 4
    ERR_SERIAL = 5
    ERR_CHECKSUM = 6
    ERR_PASSWORD = 7
End Enum

''' <summary>
''' The result of a command: 0 when the reply matched, nn for an "ERRnn" reply, -1 on timeout.
''' </summary>
Public Class CommCommandException
    Inherits ApplicationException

    Private mNumber As Integer

    Public Sub New(ByVal number As Integer)
        MyBase.New(CType(number, CommCommandExceptionMeaning).ToString())
        mNumber = number
    End Sub

    Public ReadOnly Property Number() As Integer
        Get
            Return mNumber
        End Get
    End Property
End Class

Public Class CommCommandValidateEventArgs
    Inherits EventArgs

    Private mMatch As System.Text.RegularExpressions.Match

    Public Sub New(ByVal match As System.Text.RegularExpressions.Match)
        mMatch = match
    End Sub

    Public ReadOnly Property Match() As System.Text.RegularExpressions.Match
        Get
            Return mMatch
        End Get
    End Property
End Class

''' <summary>Progress of a long command: what was done so far, against the total to do.</summary>
Public Class CommCommandProgressEventArgs
    Inherits EventArgs

    Private mDone As System.Text.StringBuilder
    Private mTotal As Integer

    Public Sub New(ByVal done As System.Text.StringBuilder, ByVal total As Integer)
        mDone = done
        mTotal = total
    End Sub

    Public ReadOnly Property Done() As System.Text.StringBuilder
        Get
            Return mDone
        End Get
    End Property

    Public ReadOnly Property Total() As Integer
        Get
            Return mTotal
        End Get
    End Property
End Class

''' <summary>
''' One exchange with an instrument: Value is written through the port, then the reply is read
''' until it matches ResponsePattern, the instrument answers "ERRnn" (while CheckErr), or TimeOut
''' ms pass. Start runs the exchange on a thread of its own; callers poll Done, then read
''' LastException (Number 0 on success) and what OnValidate made of the reply.
''' </summary>
Public Class CommCommand

    Public Enum CommPriority
        Lowest = Threading.ThreadPriority.Lowest
        BelowNormal = Threading.ThreadPriority.BelowNormal
        Normal = Threading.ThreadPriority.Normal
        AboveNormal = Threading.ThreadPriority.AboveNormal
        Highest = Threading.ThreadPriority.Highest
    End Enum

    ' One exchange at a time goes through the ports.
    Private Shared ReadOnly mPortLock As New Object

    Protected mCommPort As CommPort
    Protected mValue As String
    Protected m_Done As Boolean = True
    Protected mException As CommCommandException
    Private mName As String
    Private mTimeOut As Integer = 1000
    Private mPriority As CommPriority = CommPriority.Normal
    Private mResponsePattern As String = ""
    Private mResponse As String = ""
    Private mCheckErr As Boolean = True

    Public Event Validated(ByVal sender As Object, ByVal e As CommCommandValidateEventArgs)
    Public Event ProgressChanged(ByVal sender As Object, ByVal e As CommCommandProgressEventArgs)
    Public Event TimedOut(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New(ByVal CommPort As CommPort, ByVal Name As String, ByVal Value As String)
        mCommPort = CommPort
        mName = Name
        mValue = Value
    End Sub

    Public Sub New(ByVal CommPort As CommPort, ByVal Name As String, ByVal Value As String, ByVal TimeOut As Integer, ByVal Priority As CommPriority, ByVal ResponsePattern As String)
        Me.New(CommPort, Name, Value)
        mTimeOut = TimeOut
        mPriority = Priority
        mResponsePattern = ResponsePattern
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public Property Value() As String
        Get
            Return mValue
        End Get
        Set(ByVal value As String)
            mValue = value
        End Set
    End Property

    ''' <summary>How long, in ms, Start(), without an argument, waits for the reply.</summary>
    Public Property TimeOut() As Integer
        Get
            Return mTimeOut
        End Get
        Set(ByVal value As Integer)
            mTimeOut = value
        End Set
    End Property

    ''' <summary>The regular expression the reply must match; "" awaits no reply.</summary>
    Public Property ResponsePattern() As String
        Get
            Return mResponsePattern
        End Get
        Set(ByVal value As String)
            mResponsePattern = If(value, "")
        End Set
    End Property

    ''' <summary>The matched text of the reply.</summary>
    Public ReadOnly Property Response() As String
        Get
            Return mResponse
        End Get
    End Property

    ''' <summary>While True, an "ERRnn" reply ends the exchange with error nn.</summary>
    Public Property CheckErr() As Boolean
        Get
            Return mCheckErr
        End Get
        Set(ByVal value As Boolean)
            mCheckErr = value
        End Set
    End Property

    Public ReadOnly Property Done() As Boolean
        Get
            Return m_Done
        End Get
    End Property

    Public ReadOnly Property LastException() As CommCommandException
        Get
            Return mException
        End Get
    End Property

    Public Overridable Sub Start()
        Start(mTimeOut)
    End Sub

    Public Overridable Sub Start(ByVal timeout As Integer)
        m_Done = False
        mException = Nothing
        mResponse = ""
        Dim worker As New Threading.Thread(Sub() Exchange(timeout))
        worker.IsBackground = True
        worker.Priority = CType(mPriority, Threading.ThreadPriority)
        worker.Start()
    End Sub

    Private Sub Exchange(ByVal timeout As Integer)
        SyncLock mPortLock
            CommPort.AlreadyInUse = True
            Try
                ' Stale input of an earlier exchange is dropped by reading it.
                Do While mCommPort.Read() <> ""
                Loop
                If mValue <> "" Then mCommPort.Write(Me)
                If mResponsePattern = "" Then
                    mException = New CommCommandException(0)
                    Exit Try
                End If
                Dim pattern As New System.Text.RegularExpressions.Regex(mResponsePattern)
                Dim errPattern As New System.Text.RegularExpressions.Regex("(?m)^ERR(\d\d)\r")
                Dim received As String = ""
                Dim clock As Stopwatch = Stopwatch.StartNew()
                Do
                    received &= mCommPort.Read()
                    Dim err As System.Text.RegularExpressions.Match = errPattern.Match(received)
                    If mCheckErr AndAlso err.Success Then
                        mException = New CommCommandException(CInt(err.Groups(1).Value))
                        Exit Do
                    End If
                    Dim m As System.Text.RegularExpressions.Match = pattern.Match(received)
                    If m.Success Then
                        mResponse = m.Value
                        mException = New CommCommandException(0)
                        OnValidate(New CommCommandValidateEventArgs(m))
                        Exit Do
                    End If
                    If clock.ElapsedMilliseconds > timeout Then
                        mException = New CommCommandException(CommCommandExceptionType.ERRM1)
                        OnTimeout()
                        Exit Do
                    End If
                    Threading.Thread.Sleep(2)
                Loop
            Catch ex As Exception
                CommCommandFunctions.FileLog(mName & ": " & ex.Message)
                If mException Is Nothing OrElse mException.Number = 0 Then mException = New CommCommandException(CommCommandExceptionType.ERRM1)
            Finally
                CommPort.AlreadyInUse = False
                m_Done = True
            End Try
        End SyncLock
    End Sub

    ''' <summary>Called with the match of the reply; commands override it to read their fields.</summary>
    Protected Overridable Sub OnValidate(ByVal e As CommCommandValidateEventArgs)
        RaiseEvent Validated(Me, e)
    End Sub

    Protected Overridable Sub OnProgress(ByVal e As CommCommandProgressEventArgs)
        RaiseEvent ProgressChanged(Me, e)
    End Sub

    Protected Overridable Sub OnTimeout()
        RaiseEvent TimedOut(Me, EventArgs.Empty)
    End Sub
End Class

''' <summary>
''' Logging of the port's purge and write steps: each line is appended to CommCommand.log beside
''' the executable while Log is True.
''' </summary>
Public Class CommCommandFunctions
    Private Shared ReadOnly mLock As New Object
    Private Shared mLog As Boolean

    Public Shared Property Log() As Boolean
        Get
            Return mLog
        End Get
        Set(ByVal value As Boolean)
            mLog = value
        End Set
    End Property

    Public Shared Sub FileLog(ByVal text As String)
        If Not mLog Then Exit Sub
        SyncLock mLock
            IO.File.AppendAllText(Application.StartupPath & "\CommCommand.log", Date.Now.ToString("HH:mm:ss.fff") & " " & text & vbCrLf)
        End SyncLock
    End Sub
End Class

''' <summary>CRC-16, most significant bit first, over the first len bytes of data.</summary>
<CLSCompliant(False)>
Public Class CRC16
    Public Shared Function Calculate(ByVal data() As Byte, ByVal len As Integer, ByVal polynomial As UInt16, ByVal seed As UInt16) As UInt16
        Dim crc As Integer = seed
        For i As Integer = 0 To len - 1
            crc = crc Xor (CInt(data(i)) << 8)
            For bit As Integer = 1 To 8
                If (crc And &H8000) <> 0 Then
                    crc = ((crc << 1) Xor polynomial) And &HFFFF
                Else
                    crc = (crc << 1) And &HFFFF
                End If
            Next
        Next
        Return CUShort(crc)
    End Function
End Class

Public Enum CommPortState
    Closed
    Open
End Enum

''' <summary>
''' A link to an instrument that CommCommand talks through. SerialPort is the one this library
''' ships; it overrides every MustOverride member and calls Open and Close of this base for State.
''' </summary>
Public MustInherit Class CommPort
    Private mState As CommPortState = CommPortState.Closed
    Private Shared mAlreadyInUse As Boolean

    Public Property State() As CommPortState
        Get
            Return mState
        End Get
        Set(ByVal value As CommPortState)
            mState = value
        End Set
    End Property

    ''' <summary>True while a command holds a port for its exchange.</summary>
    Public Shared Property AlreadyInUse() As Boolean
        Get
            Return mAlreadyInUse
        End Get
        Set(ByVal value As Boolean)
            mAlreadyInUse = value
        End Set
    End Property

    Public Overridable Function Open() As Boolean
        mState = CommPortState.Open
        Return True
    End Function

    Public Overridable Function Close() As Boolean
        mState = CommPortState.Closed
        Return True
    End Function

    Public Function IsOpen() As Boolean
        Return mState = CommPortState.Open
    End Function

    ''' <summary>What has arrived since the last read, "" when nothing.</summary>
    Public MustOverride Function Read() As String
    Public MustOverride Function Write(ByVal Command As CommCommand) As Boolean
    Public MustOverride Function Purge() As Boolean
    Public MustOverride Sub SetBaudRate(ByVal BaudRate As Integer)
End Class

''' <summary>
''' A weight read from the scale: value, unit, stability, data type (GS gross, NT net), number of
''' decimals and of the scale, and for a tare whether it was preset. Text holds a reply without
''' weight fields, such as WEIGHLIST.
''' </summary>
Public Class DataWeight
    Private mWeight As Decimal
    Private mUnit As String = ""
    Private mStable As Boolean
    Private mDataType As String = ""
    Private mText As String = ""
    Public NumDec As Integer
    Public NumScale As Integer
    Public Preset As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal text As String)
        mText = text
    End Sub

    Public Sub New(ByVal weight As Decimal, ByVal unit As String)
        mWeight = weight
        mUnit = unit
    End Sub

    Public Sub New(ByVal weight As Decimal, ByVal unit As String, ByVal stable As Boolean, ByVal datatype As String)
        Me.New(weight, unit)
        mStable = stable
        mDataType = datatype
    End Sub

    Public ReadOnly Property Weight() As Decimal
        Get
            Return mWeight
        End Get
    End Property

    Public ReadOnly Property Unit() As String
        Get
            Return mUnit
        End Get
    End Property

    Public ReadOnly Property Stable() As Boolean
        Get
            Return mStable
        End Get
    End Property

    Public ReadOnly Property DataType() As String
        Get
            Return mDataType
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return mText
        End Get
    End Property
End Class

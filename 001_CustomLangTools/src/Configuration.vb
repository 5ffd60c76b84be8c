Imports Microsoft.VisualBasic

Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports System.IO

''' <summary>
''' User preferences are stored as Configuration.xml next to the executable. XmlSerializer writes
''' and restores only the public read/write properties.
''' </summary>
<Serializable()> _
Public Class Configuration

    ' Attributes
    Private m_Language As String
    Private m_WholeWords As Boolean
    Private m_UppercaseWord As Boolean
    Private m_UpDirection As Boolean

    ' Properties
    Public Property Language() As String
        Get
            Return m_Language
        End Get
        Set(ByVal Value As String)
            m_Language = Value
        End Set
    End Property

    Public Property WholeWords() As Boolean
        Get
            Return m_WholeWords
        End Get
        Set(ByVal Value As Boolean)
            m_WholeWords = Value
        End Set
    End Property

    Public Property UppercaseWord() As Boolean
        Get
            Return m_UppercaseWord
        End Get
        Set(ByVal Value As Boolean)
            m_UppercaseWord = Value
        End Set
    End Property

    Public Property UpDirection() As Boolean
        Get
            Return m_UpDirection
        End Get
        Set(ByVal Value As Boolean)
            m_UpDirection = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns a default Configuration when the file does not exist, and Nothing when opening or
    ''' parsing it fails. Callers must handle Nothing.
    ''' </summary>
    Public Shared Function DeSerializeConfiguration() As Configuration
        ' Construct an instance of the XmlSerializer with the type of object that is being deserialized
        Dim xs As New XmlSerializer(GetType(Configuration))

        ' Read the XML document back in. Be sure to call Close after 
        Try
            Dim pathFileName As String
            pathFileName = Application.StartupPath & "\Configuration.xml"

            Dim fiInfo As New FileInfo(pathFileName)
            If (fiInfo.Exists) Then
                Dim srFile As New FileStream(Application.StartupPath & "\Configuration.xml", FileMode.Open)
                Dim cfg As New Configuration()

                ' Use the Deserialize method to restore the object's state with
                ' data from the XML document. 
                Try
                    cfg = DirectCast(xs.Deserialize(srFile), Configuration)
                Finally
                    srFile.Close()
                End Try
                ' Return a reference to the new instance
                Return cfg
            Else
                ' Otherwise it was not serialized
                Return New Configuration()
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Sub SerializeConfiguration()

        ' Construct an instance of the XmlSerializer with the type of object that is being serilaized
        Dim xs As New XmlSerializer(GetType(Configuration))

        ' FileMode.Create replaces any existing file, and the application folder must be writable.
        Dim wrFile As New FileStream(Application.StartupPath & "\Configuration.xml", FileMode.Create)

        ' Use the Serialize method to store the current configuration data 
        xs.Serialize(wrFile, Me)
        wrFile.Close()

    End Sub


    ' Constructor
    Public Sub New()
        Dim id As Integer
        ' The installer language is read as a Windows locale id. A missing value returns -1 and a
        ' missing key converts to 0; both fall back to English.
        id = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Dallaza Lanvidex srl\DINITOOLS", "Installer Language", -1)

        If id > 0 Then
            m_Language = GetLanguageFromId(id)
        Else
            m_Language = "English"
        End If
    End Sub


    ''' <summary>
    ''' Both locale ids in a case map to one name, for example 1033 (US) and 2057 (UK) both give
    ''' English. Any id not listed also gives English.
    ''' </summary>
    Private Function GetLanguageFromId(ByVal id As Integer) As String
        Select Case id
            Case 1040, 2064
                Return "Italiano"
            Case 1033, 2057
                Return "English"
            Case 1036
                Return "Français"
            Case 1031
                Return "Deutsch"
            Case 1034, 3082
                Return "Español"
            Case Else
                Return "English"
        End Select
    End Function
End Class

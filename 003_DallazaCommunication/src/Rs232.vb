' Keeps one communication channel and the settings that describe it, and offers open, close, read,
' write, purge and line-control calls over that channel. Open must succeed before any I/O: serial
' mode stores the CreateFile handle in mhRS, socket mode stores 1 there as an open marker, and
' each I/O member tests mhRS first. Serial Read and Write share one OVERLAPPED record and poll
' GetOverlappedResult until the operation completes or stalls for RxTxTimeout milliseconds. Each
' Read replaces the receive array that InputStream and InputStreamString expose. Settings are
' round-tripped through XmlSerializer, both to a file in the startup folder and to build copies in
' Clone. When Log is on, traffic and errors are appended to a shared log file.
Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Net.Sockets
Imports System.Net
''' <summary>
''' A Port above 0 selects a serial COM port, and 0 or less selects a TCP or UDP link; Open,
''' Close, Read, Write and ToString all branch on that. mhRS is INVALID_HANDLE_VALUE while
''' closed. Public read/write properties are saved to XML, except the two RS-485 flags marked
''' XmlIgnore.
''' </summary>
<Serializable()>
Public Class Rs232

#Region " Exceptions "

    ''' <summary>
    ''' Thrown by Open when the serial port cannot be opened or configured, or when the socket
    ''' connection fails; the message names the port or just the failure.
    ''' </summary>
    Public Class CIOChannelException
        Inherits System.ApplicationException

        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        Public Sub New(ByVal Message As String, ByVal InnerException As System.Exception)
            MyBase.New(Message, InnerException)
        End Sub

    End Class

    Public Class IOTimeoutException
        Inherits System.ApplicationException

        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub
    End Class

#End Region

#Region " Win API Signature "

#Region " API Declarations "

    ''' <summary>
    ''' Declare statements without an Ansi or Unicode modifier marshal strings as ANSI, which fits
    ''' the A-suffixed aliases. Handles and pointer-sized values are declared as Integer throughout,
    ''' which matches the 4-byte layout of a 32-bit process.
    ''' </summary>
    Private Declare Function BuildCommDCB Lib "kernel32.dll" Alias "BuildCommDCBA" (ByVal lpdef As String, ByRef lpDCB As DCB) As Integer
    Private Declare Function ClearCommError Lib "kernel32.dll" (ByVal hFile As Integer, ByVal lpErrors As Integer, ByVal l As Integer) As Integer
    Private Declare Function CloseHandle Lib "kernel32.dll" (ByVal hObject As Integer) As Integer
    Private Declare Function CreateEvent Lib "kernel32.dll" Alias "CreateEventA" (ByVal lpEventAttributes As Integer, ByVal bManualReset As Integer, ByVal bInitialState As Integer, ByVal lpName As String) As Integer
    Private Declare Function CreateFile Lib "kernel32.dll" Alias "CreateFileA" (ByVal lpfilename As String, ByVal dWDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dWCreationDisposition As Integer, ByVal dwFlagAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
    Private Declare Function EscapeCommFunction Lib "kernel32.dll" (ByVal hFile As Integer, ByVal ifunc As Integer) As Boolean
    Private Declare Function FormatMessage Lib "kernel32.dll" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguage As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer
    ''' <summary>
    ''' This overload takes a StringBuilder and is the one pErr2Text calls; VB picks between the two
    ''' FormatMessage declarations by the type of the buffer argument.
    ''' </summary>
    Private Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageID As Integer, ByVal lpBuffer As StringBuilder, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer
    Declare Function GetCommModemStatus Lib "kernel32.dll" (ByVal hFile As Integer, ByRef lpModemStatus As Integer) As Boolean
    Private Declare Function GetCommState Lib "kernel32.dll" (ByVal hCommDev As Integer, ByRef lpDCB As DCB) As Integer
    Private Declare Function GetCommTimeouts Lib "kernel32.dll" (ByVal hFile As Integer, ByRef lpCommTimeout As COMMTIMEOUTS) As Integer
    Private Declare Function GetLastError Lib "kernel32.dll" () As Integer
    ''' <summary>
    ''' Read and Write call this with bWait 0, so it returns at once and reports the bytes moved so
    ''' far in lpNumberofBytesTransferred.
    ''' </summary>
    Private Declare Function GetOverlappedResult Lib "kernel32.dll" (ByVal hFile As Integer, ByRef lpOverlapped As OVERLAPPED, ByRef lpNumberofBytesTransferred As Integer, ByVal bWait As Integer) As Integer
    Private Declare Function PurgeComm Lib "kernel32.dll" (ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer
    Private Declare Function ReadFile Lib "kernel32.dll" (ByVal hFile As Integer, ByVal Buffer() As Byte, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByRef lpOverlapped As OVERLAPPED) As Integer
    Private Declare Function SetCommTimeouts Lib "kernel32.dll" (ByVal hFile As Integer, ByRef lpCommTimeouts As COMMTIMEOUTS) As Integer
    Private Declare Function SetCommState Lib "kernel32.dll" (ByVal hCommDev As Integer, ByRef lpDCB As DCB) As Integer
    Private Declare Function SetupComm Lib "kernel32.dll" (ByVal hFile As Integer, ByVal dwInQueue As Integer, ByVal dwOutQueue As Integer) As Integer
    Private Declare Function SetCommMask Lib "kernel32.dll" (ByVal hFile As Integer, ByVal lpewtmask As Integer) As Integer
    Private Declare Function WaitCommEvent Lib "kernel32.dll" (ByVal hFile As Integer, ByRef Mask As EventMasks, ByRef lOverlap As OVERLAPPED) As Integer
    Private Declare Function WaitForSingleObject Lib "kernel32.dll" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer
    Private Declare Function WriteFile Lib "kernel32.dll" (ByVal hFile As Integer, ByVal Buffer() As Byte, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByRef lpOverlapped As OVERLAPPED) As Integer
    ''' <summary>
    ''' Same WriteFile entry point, but the buffer is a String that is converted to ANSI bytes
    ''' during marshalling; the string Write overload uses it.
    ''' </summary>
    Private Declare Function WriteFileString Lib "kernel32.dll" Alias "WriteFile" (ByVal hFile As Integer, ByVal Buffer As String, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByRef lpOverlapped As OVERLAPPED) As Integer
    ''' <summary>
    ''' Print-spooler port enumeration, called twice by AvailablePorts: first to learn the buffer
    ''' size, then to fill the buffer.
    ''' </summary>
    Private Declare Function EnumPorts Lib "winspool.drv" Alias "EnumPortsA" (ByVal pName As String, ByVal Level As Integer, ByVal lpbPorts As IntPtr, ByVal cbBuf As Integer, ByRef pcbNeeded As Integer, ByRef pcReturned As Integer) As Integer
    Private Declare Sub CopyMem Lib "kernel32.dll" Alias "RtlMoveMemory" (ByVal pTo As String, ByVal uFrom As IntPtr, ByVal lSize As Integer)
    Private Declare Function HeapAlloc Lib "kernel32.dll" (ByVal hHeap As Integer, ByVal dwFlags As Integer, ByVal dwBytes As Integer) As Long
    Private Declare Function lstrlenW Lib "kernel32.dll" (ByVal lpString As Integer) As Integer
#End Region

#Region " Structures "

    ''' <summary>
    ''' Bits1 carries all packed DCB flag bits as one Integer, so a single flag is changed with a
    ''' mask, as Open does with ABORT_ON_ERROR_BIT.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Private Structure DCB
        Dim DCBlength As Integer
        Dim Baudrate As Integer
        Dim Bits1 As Integer
        Dim wReserved As Int16
        Dim wXonLim As Int16
        Dim wXoffLim As Int16
        Dim Bytesize As Byte
        Dim Parity As Byte
        Dim StopBits As Byte
        Dim XOnChar As Byte
        Dim XOffChar As Byte
        Dim ErrorChar As Byte
        Dim EofChar As Byte
        Dim EvtChar As Byte
        Dim wReserved1 As Int16
    End Structure

    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Private Structure COMMCONFIG
        Dim dwSize As Integer
        Dim wVersion As Int16
        Dim wReserved As Int16
        Dim dcb As DCB
        Dim dwProviderSubType As Integer
        Dim dwProviderOffset As Integer
        Dim dwProviderSize As Integer
        Dim dwProviderData As Byte
    End Structure

    ''' <summary>
    ''' All values are milliseconds; Open and pSetTimeout each fill a fresh instance and pass it to
    ''' SetCommTimeouts.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Private Structure COMMTIMEOUTS
        Dim ReadIntervalTimeout As Integer
        Dim ReadTotalTimeoutMultiplier As Integer
        Dim ReadTotalTimeoutConstant As Integer
        Dim WriteTotalTimeoutMultiplier As Integer
        Dim WriteTotalTimeoutConstant As Integer
    End Structure

    ''' <summary>
    ''' Because the port is opened with FILE_FLAG_OVERLAPPED, ReadFile and WriteFile need this
    ''' record; hEvent stays 0, so no event object is attached.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Private Structure OVERLAPPED
        Dim Internal As Integer
        Dim InternalHigh As Integer
        Dim OffSet As Integer
        Dim OffSetHigh As Integer
        Dim hEvent As Integer
    End Structure

#End Region

#Region " Enums "

    ''' <summary>
    ''' Function codes passed to EscapeCommFunction by the Dtr and Rts setters.
    ''' </summary>
    Private Enum Lines
        SetRts = 3
        ClearRts = 4
        SetDtr = 5
        ClearDtr = 6
        ResetDev = 7
        SetBreak = 8
        ClearBreak = &H9
    End Enum

    Private Enum PurgeBuffers
        RXAbort = &H2
        RXClear = &H8
        TXAbort = &H1
        TXClear = &H4
    End Enum

    ''' <summary>
    ''' Flag values as returned by GetCommModemStatus; several can be set at once, and
    ''' CheckLineStatus tests one of them with And.
    ''' </summary>
    <Flags()>
    Public Enum ModemStatusBit
        ClearToSendOn = 16
        DataSetReadyOn = 32
        RingIndicatorOn = 64
        CarrierDetect = 128
    End Enum

    ''' <summary>
    ''' Settings and GetParity map each value to a letter instead of passing the number; Description
    ''' takes the letter that follows "Parity_" in the member name.
    ''' </summary>
    Public Enum DataParity
        Parity_None
        Parity_Odd
        Parity_Even
        Parity_Mark
    End Enum

    Public Enum DataStopBit
        StopBit_1 = 1
        StopBit_2 = 2
    End Enum

    ''' <summary>
    ''' Bit mask values for comm events; WaitCommEvent is declared with this type.
    ''' </summary>
    <Flags()>
    Public Enum EventMasks
        RxChar = &H1
        RxFlag = &H2
        TxBufferEmpty = &H4
        ClearToSend = &H8
        DataSetReady = &H10
        ReceiveLine = &H20
        [Break] = &H40
        StatusError = &H80
        Ring = &H100
    End Enum

#End Region

#End Region

#Region " RS232 Constants "

    Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

    Const PURGE_RXABORT As Integer = &H2
    Const PURGE_RXCLEAR As Integer = &H8
    Const PURGE_TXABORT As Integer = &H1
    Const PURGE_TXCLEAR As Integer = &H4

    ''' <summary>
    ''' As an Integer this value is negative, but Or with GENERIC_WRITE still combines the two bits
    ''' as CreateFile expects.
    ''' </summary>
    Const GENERIC_READ As Integer = &H80000000
    Const GENERIC_WRITE As Integer = &H40000000
    Const OPEN_EXISTING As Integer = &H3
    ''' <summary>
    ''' Every ReadFile and WriteFile on the handle must therefore be overlapped, which is why Read
    ''' and Write pass mOverlapped and poll for completion.
    ''' </summary>
    Const FILE_FLAG_OVERLAPPED As Integer = &H40000000
    ''' <summary>
    ''' Serves as the closed marker in both modes; Open sets a real handle or 1, and Close puts this
    ''' value back.
    ''' </summary>
    Const INVALID_HANDLE_VALUE As Integer = -1
    Const IO_BUFFER_SIZE As Integer = 1024

    Const ERROR_IO_PENDING As Integer = 997
    Const WAIT_OBJECT_0 As Integer = 0
    Const ERROR_IO_INCOMPLETE As Integer = 996
    Const WAIT_TIMEOUT As Integer = &H102

    Const INFINITE As Integer = -1

    ''' <summary>
    ''' 16384 is 2^14, the single bit that Open clears in DCB.Bits1 before calling SetCommState.
    ''' </summary>
    Const ABORT_ON_ERROR_BIT As Integer = 16384

#End Region

#Region " Class Variables "

    ''' <summary>
    ''' Holds -1 while closed, the Win32 handle in serial mode, or 1 after a socket connects;
    ''' IsOpen, Read, Write, Purge and the line setters all test it.
    ''' </summary>
    Private mhRS As Integer 'Handle alla risorsa seriale
    Private miPort As Integer
    ''' <summary>
    ''' A value of 0 or more makes both Write overloads prefix the outgoing data with the address as
    ''' decimal digits; -1 sends data unchanged.
    ''' </summary>
    Private mi485Address As Integer = -1
    Private miTimeout As Integer
    Private miBaudrate As Integer
    Private meParity As DataParity
    Private meStopBit As DataStopBit
    Private miDataBit As Integer
    Private miBufferSize As Integer
    ''' <summary>
    ''' Replaced by every Read with an array sized to the bytes received, or a one-element array
    ''' when nothing arrived.
    ''' </summary>
    Private mabtRXbuf() As Byte
    ''' <summary>
    ''' Shared by every serial read and write on this instance; ResetOverlapped clears its offsets
    ''' and event before the port is opened.
    ''' </summary>
    Private mOverlapped As OVERLAPPED
    ''' <summary>
    ''' Stall limit in milliseconds for the polling loops in Read and Write; 0 or less lets them
    ''' poll until the operation completes.
    ''' </summary>
    Private mRxTxTimeout As Integer
    Private mIPAddress As String
    Private mTCPPort As Integer
    Private mUDP As Boolean
    ''' <summary>
    ''' Set from the BeginConnect callback, which runs on another thread, and polled by Open to end
    ''' its connect wait.
    ''' </summary>
    Private mConnectionTerminated As Boolean
    ''' <summary>
    ''' These three values are stored, serialized and written by AppendConfigurationToLog; nothing
    ''' else here reads them.
    ''' </summary>
    Private mLockBaud As Boolean
    Private mMaxPacketSize As Integer
    Private mPacketsInterval As Integer

    ''' <summary>
    ''' Shared by all instances, so every port with Log on appends to the same file next to the
    ''' executable.
    ''' </summary>
    Private Shared LOG_FILE As String = System.Windows.Forms.Application.StartupPath & "\Datalog.log"
    Private mLog As Boolean
    ''' <summary>
    ''' Nothing until a socket-mode Open runs; CheckServerConnection and the socket branches of Read
    ''' and Write dereference it.
    ''' </summary>
    Private mSocket As System.Net.Sockets.Socket
    Private mServer As System.Net.EndPoint
    Private ipRemoteEndPoint As IPEndPoint
    Private ipLocalEndPoint As IPEndPoint
    ''' <summary>
    ''' Both flags start True; because they are excluded from XML, a deserialized or cloned instance
    ''' always starts with them True again.
    ''' </summary>
    Private mAdd485Address As Boolean = True
    Private mRemove485Address As Boolean = True

#End Region

#Region " Class Properties "
#Region " Read Only "
    ''' <summary>
    ''' Example: COM 1 at 9600 baud, no parity, 8 data bits, 1 stop bit gives "COM =1 Baud =9600
    ''' parity =N data =8 stop =1".
    ''' </summary>
    Public ReadOnly Property Description() As String
        Get

            Dim parita As String = "NOEM"

            ' "Parity_" is seven characters long, so index 7 is the first letter after it:
            ' Parity_Even gives "E" and Parity_Mark gives "M".
            parita = meParity.ToString().Substring(7, 1)
            Return String.Format("COM ={0} Baud ={1} parity ={2} data ={3} stop ={4}", miPort, miBaudrate, parita, miDataBit, CInt(meStopBit))
        End Get
    End Property
    ''' <summary>Velocità di trasmissione della porta COM</summary>
    Property BaudRate() As Integer
        Get
            Return (miBaudrate)
        End Get
        Set(ByVal value As Integer)
            miBaudrate = value
        End Set
    End Property
    ''' <summary>Flag LockBaud</summary>
    Property LockBaudRate() As Boolean
        Get
            Return mLockBaud
        End Get
        Set(ByVal value As Boolean)
            mLockBaud = value
        End Set
    End Property
    ''' <summary>Dimensione massima del pacchetto dati </summary>
    Property MaxPacketSize() As Integer
        Get
            Return mMaxPacketSize
        End Get
        Set(ByVal value As Integer)
            mMaxPacketSize = value
        End Set
    End Property
    ''' <summary>Intervallo tra i pacchetti</summary>
    Property PacketsInterval() As Integer
        Get
            Return mPacketsInterval
        End Get
        Set(ByVal value As Integer)
            mPacketsInterval = value
        End Set
    End Property

#End Region

#Region " Read and Write "
    ''' <summary>Lunghezza del buffer</summary>
    Property BufferSize() As Integer
        Get
            Return miBufferSize
        End Get
        Set(ByVal value As Integer)
            miBufferSize = value
        End Set
    End Property
    ''' <summary>Numero dei bit dati</summary>
    Public Property DataBit() As Integer
        Get
            Return miDataBit
        End Get
        Set(ByVal value As Integer)
            miDataBit = value
        End Set
    End Property
    ''' <summary>Stato della gestione contatto di DTR</summary>
    WriteOnly Property Dtr() As Boolean
        Set(ByVal value As Boolean)
            ' Does nothing while the port is closed, and the result of EscapeCommFunction is not
            ' checked.
            If mhRS <> INVALID_HANDLE_VALUE Then
                If value = True Then
                    EscapeCommFunction(mhRS, Lines.SetDtr)
                Else
                    EscapeCommFunction(mhRS, Lines.ClearDtr)
                End If
            End If
        End Set
    End Property
    ''' <summary>Attiva o disabilita il salvataggio di log</summary>
    Property Log() As Boolean
        Get
            Return mLog
        End Get
        Set(ByVal value As Boolean)
            mLog = value
        End Set
    End Property

    ''' <summary>Stringa di risposta della porta COM</summary>
    Public Overridable ReadOnly Property InputStream() As Byte()
        Get
            ' Returns the array field itself, not a copy, so the caller's reference points to
            ' stale data after the next Read replaces the field.
            Return mabtRXbuf
        End Get
    End Property
    ''' <summary>Stringa di risposta della porta COM, listata in alfanumerica</summary>
    Public Overridable ReadOnly Property InputStreamString() As String
        Get
            Dim stream As String = ""
            Dim i As Integer
            ' Each byte becomes the character with the same code, so bytes 0 to 255 map to U+0000
            ' to U+00FF with no decoding; an empty read still gives one U+0000 character, because
            ' Read leaves a one-element array.
            For i = 0 To mabtRXbuf.Length - 1
                stream = stream & ChrW(mabtRXbuf(i))
            Next
            ' Every call logs the decoded text when Log is on, so reading this property twice
            ' writes it twice.
            InsertLog(stream)

            Return stream
        End Get
    End Property

    ''' <summary>Indica se una porta è aperta o chiusa</summary>
    ReadOnly Property IsOpen() As Boolean
        Get
            ' Also True in socket mode after a successful connect, because Open stores 1 in mhRS.
            Return mhRS <> INVALID_HANDLE_VALUE
        End Get
    End Property
    ''' <summary>Restituisce lo stato delle linee di controllo</summary>
    ReadOnly Property ModemStatus() As ModemStatusBit
        Get
            ' Unlike Dtr and Rts, which do nothing when closed, this getter throws, and so does
            ' CheckLineStatus, which calls it.
            If mhRS = INVALID_HANDLE_VALUE Then Throw New ApplicationException("Please Initialize and open port before using this method")
            Dim lngStatus As Integer

            If GetCommModemStatus(mhRS, lngStatus) = False Then
                Throw New ApplicationException("Unable to get modem Status")
            End If
            ' The raw status word is cast straight to the flags enum, so bits outside the four
            ' named values are kept as well.
            Return CType(lngStatus, ModemStatusBit)
        End Get
    End Property

    ReadOnly Property Settings() As String
        Get
            ' Builds the mode string that Open passes to BuildCommDCB; defaults give "9600,n,8,1",
            ' and even parity with 2 stop bits at 19200 gives "19200,e,8,2".
            Dim out As String = BaudRate.ToString() + ","
            Select Case Parity
                Case DataParity.Parity_Even
                    out = out + "e,"
                Case DataParity.Parity_Mark
                    out = out + "m,"
                Case DataParity.Parity_None
                    out = out + "n,"
                Case DataParity.Parity_Odd
                    out = out + "o,"
            End Select
            out = out + DataBit.ToString() + ","

            ' Only the two enum values produce a digit; any other StopBit value leaves the string
            ' ending in a comma.
            Select Case StopBit
                Case DataStopBit.StopBit_1
                    out = out + "1"
                Case DataStopBit.StopBit_2
                    out = out + "2"
            End Select
            Return out
        End Get
    End Property

    ''' <summary>Parità della porta COM. 0 = None, 1 = Odd, 2 = even</summary>
    Property Parity() As DataParity
        Get
            Return (meParity)
        End Get
        Set(ByVal value As DataParity)
            meParity = value
        End Set
    End Property
    ''' <summary>Porta COM usata</summary>
    Property Port() As Integer
        Get
            Return (miPort)
        End Get
        Set(ByVal value As Integer)
            miPort = value
        End Set
    End Property
    ''' <summary>
    ''' Indirizzo 485 della periferica. -1 = Nessun indirizzo
    ''' </summary>
    Property Address485() As Integer
        Get
            Return (mi485Address)
        End Get
        Set(ByVal value As Integer)
            mi485Address = value
        End Set
    End Property

    ''' <summary>Stato della gestione contatto di RTS</summary>
    WriteOnly Property Rts() As Boolean
        Set(ByVal value As Boolean)
            If mhRS <> INVALID_HANDLE_VALUE Then
                If value = True Then
                    EscapeCommFunction(mhRS, Lines.SetRts)
                Else
                    EscapeCommFunction(mhRS, Lines.ClearRts)
                End If
            End If
        End Set
    End Property
    ''' <summary>Numero dei bit di stop</summary>
    Public Property StopBit() As DataStopBit
        Get
            Return meStopBit
        End Get
        Set(ByVal value As DataStopBit)
            meStopBit = value
        End Set
    End Property
    ''' <summary>Timeout di attesa della risposta (ms)</summary>
    Public Overridable Property Timeout() As Integer
        Get
            Return (miTimeout)
        End Get
        Set(ByVal value As Integer)
            ' Zero is replaced by 400 ms, so the stored timeout is never 0 unless a later
            ' assignment changes it.
            If value = 0 Then
                miTimeout = 400
            Else
                miTimeout = value
            End If
            ' Applies the new read timeout at once when the port is open; when it is closed, the
            ' value is only stored.
            pSetTimeout()
        End Set
    End Property
#End Region
#End Region

#Region " Public Methods "

    Function CheckLineStatus(ByVal Line As ModemStatusBit) As Boolean
        ' Any shared bit gives True: a status of 48 (CTS and DSR on) tested with CarrierDetect
        ' (128) gives 48 And 128 = 0, so False.
        Return CType(ModemStatus And Line, Boolean)
    End Function

    ''' <summary>Il buffer di ricezione viene svuotato</summary>
    Sub ClearInputBuffer()
        If mhRS <> INVALID_HANDLE_VALUE Then
            ' Clears only the receive queue and does not abort a pending read; does nothing while
            ' closed.
            PurgeComm(mhRS, PURGE_RXCLEAR)
        End If
    End Sub

    ''' <summary>Chiude la comunicazione seriale</summary>
    Sub Close()
        If mhRS <> INVALID_HANDLE_VALUE Then
            ' Serial mode closes the Win32 handle; socket mode shuts the socket down in both
            ' directions before closing it.
            If miPort > 0 Then
                CloseHandle(mhRS)
                mhRS = INVALID_HANDLE_VALUE
            Else
                ' Errors from shutting down an already-broken socket are discarded, so Close
                ' always ends with mhRS marked closed.
                Try
                    mSocket.Shutdown(SocketShutdown.Both)
                    mSocket.Close()
                Catch ex As Exception
                End Try
                mhRS = INVALID_HANDLE_VALUE
            End If

        End If
    End Sub

    ''' <summary>
    ''' Resets only the offset and event fields; Internal and InternalHigh are left for the system
    ''' to set on the next call.
    ''' </summary>
    Private Sub ResetOverlapped()
        mOverlapped.OffSet = 0
        mOverlapped.OffSetHigh = 0
        mOverlapped.hEvent = 0
    End Sub

    ''' <summary>Apertura della comunicazione seriale</summary>
    Sub Open(Optional ByVal retries As Integer = 3)
        Dim Retval As Integer
        ' The serial branch runs for Port greater than 0; anything else takes the socket branch
        ' further down.
        If miPort > 0 Then

            Dim ct As COMMTIMEOUTS
            Dim myDCB As DCB
            ResetOverlapped()
            Try
                Do
                    ' The "\\.\COM" prefix lets port numbers above 9 open, and share mode 0 asks
                    ' for exclusive access to the port.
                    mhRS = CreateFile("\\.\COM" & miPort.ToString, GENERIC_READ Or GENERIC_WRITE, 0, 0, OPEN_EXISTING, FILE_FLAG_OVERLAPPED, 0)
                    If mhRS <= 0 Then
                        ' Each failed attempt uses up one retry: with retries = 3 there are at
                        ' most three CreateFile calls and two 250 ms pauses. A value of 0 or less
                        ' still makes one attempt, because the loop tests at the end.
                        retries -= 1
                        If retries > 0 Then
                            Thread.Sleep(250)
                        End If
                    End If
                Loop While (retries > 0 AndAlso mhRS <= 0)
            Catch ee As Exception
                InsertLog("Unable to opne COM " & ee.Message & miPort.ToString & vbCrLf)
                Throw New CIOChannelException("Unable to opne COM " & ee.Message & miPort.ToString)
            End Try

            If mhRS <> INVALID_HANDLE_VALUE Then

                Try
                    ' Imposto i buffer di scambio
                    Retval = SetupComm(mhRS, 2048, 2048)

                    ' Aborts and empties both queues so no stale bytes from an earlier session are
                    ' read after opening.
                    Retval = PurgeComm(mhRS, PURGE_TXABORT Or PURGE_TXCLEAR Or PURGE_RXABORT Or PURGE_RXCLEAR)

                    ' mi assicuro che i timeout fissati siano rispettati
                    ct.ReadIntervalTimeout = -1
                    ' ReadIntervalTimeout -1 (MAXDWORD) with both read totals at 0 makes ReadFile
                    ' return at once with whatever is buffered. These values stay in force until
                    ' Timeout is assigned, because Open does not call pSetTimeout.
                    ct.ReadTotalTimeoutMultiplier = 0
                    ct.ReadTotalTimeoutConstant = 0
                    ct.WriteTotalTimeoutMultiplier = 0
                    ct.WriteTotalTimeoutConstant = 0

                    ' The return values of SetupComm, PurgeComm, SetCommTimeouts, GetCommState and
                    ' BuildCommDCB are stored but not checked; only SetCommState is tested below.
                    Retval = SetCommTimeouts(mhRS, ct)

                    ' Modifico i parametri indicati nella struttura DCB del driver
                    Retval = GetCommState(mhRS, myDCB)

                    ' evito che si verifichino interruzioni di trasmissioni in seguito ad errori
                    myDCB.Bits1 = myDCB.Bits1 And Not (ABORT_ON_ERROR_BIT)

                    ' Com-Status
                    Retval = BuildCommDCB(Me.Settings, myDCB)
                    ' Impostazioni della char device

                    Retval = SetCommState(mhRS, myDCB)
                    ' A zero result means the driver rejected the DCB built from Settings, for
                    ' example an unsupported baud rate or data bit count.
                    If Retval = 0 Then
                        Dim lastErr As String
                        ' GetLastError is read straight away so the code still belongs to the
                        ' failed SetCommState call.
                        lastErr = pErr2Text(GetLastError)
                        InsertLog("Unable to Set COM state0" & lastErr & vbCrLf)
                        ' This exception is caught by the Catch below and replaced with a message
                        ' that names only the port, so the system error text reaches just the log.
                        Throw New CIOChannelException("Unable to Set COM state0" & lastErr)
                    End If

                Catch ee As Exception
                    ' The port is released, so it stays free and IsOpen reports it closed.
                    CloseHandle(mhRS)
                    mhRS = INVALID_HANDLE_VALUE
                    InsertLog("Unable to set COM" & miPort.ToString & vbCrLf)
                    Throw New CIOChannelException("Unable to set COM" & miPort.ToString)
                End Try

            Else
                ' Reached when all CreateFile attempts returned INVALID_HANDLE_VALUE.
                InsertLog("Unable to open COM" & miPort.ToString & vbCrLf)
                Throw New CIOChannelException("Unable to open COM" & miPort.ToString)
            End If
        Else
            ' Socket branch: connects to IPAddress on TCPPort, and the Udp flag chooses a datagram
            ' or a stream socket.
            Dim remoteAdd As System.Net.IPAddress = Nothing
            ' If mIPAddress is Nothing or cannot be parsed, remoteAdd stays Nothing and the
            ' IPEndPoint constructor on the next line throws ArgumentNullException, which is not
            ' caught here.
            System.Net.IPAddress.TryParse(mIPAddress, remoteAdd)
            ipRemoteEndPoint = New IPEndPoint(remoteAdd, mTCPPort)
            ' Built with the same port number as the remote endpoint.
            ipLocalEndPoint = New IPEndPoint(System.Net.IPAddress.Any, mTCPPort)

            Dim success As Boolean = True
            If mUDP Then
                ' Connecting a datagram socket only records the default remote endpoint; Connected
                ' becomes True without any exchange with the server.
                mSocket = New System.Net.Sockets.Socket(ipRemoteEndPoint.AddressFamily, SocketType.Dgram, ProtocolType.Udp)
            Else
                mSocket = New System.Net.Sockets.Socket(ipRemoteEndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
            End If
            ' Non-blocking while the connection is attempted; the wait below bounds how long Open
            ' can take.
            mSocket.Blocking = False
            mConnectionTerminated = False
            Try
                ' The callback only raises mConnectionTerminated; whether the attempt succeeded is
                ' decided afterwards from mSocket.Connected.
                mSocket.BeginConnect(ipRemoteEndPoint, AddressOf SubAsyncCallback, mSocket)
                ' DateAndTime.Timer counts seconds since midnight with fractions, so the loop
                ' gives up a little after 3 seconds, about 300 checks spaced 10 ms apart.
                Dim t As Double = DateAndTime.Timer
                While Not mConnectionTerminated
                    Thread.Sleep(10)
                    If DateAndTime.Timer - t > 3 Then
                        success = False
                        mSocket.Shutdown(SocketShutdown.Both)
                        mSocket.Close()
                        Exit While
                    End If
                End While
            Catch ex As Exception
                success = False
            End Try
            ' The callback may have fired for a refused or failed connect, so Connected must also
            ' be True before the channel counts as open.
            If success AndAlso mSocket.Connected Then
                ' Marker only: no Win32 handle exists in socket mode, but IsOpen and the mhRS
                ' checks in I/O members need a value other than -1.
                mhRS = 1
                ' Blocking is restored so that Send in Write blocks until the data is queued.
                mSocket.Blocking = True
            Else
                ' The failure path always throws, so callers never see a half-open socket with
                ' mhRS set.
                mhRS = INVALID_HANDLE_VALUE
                mSocket.Close()
                InsertLog("Connection with server failed. IP: " & mIPAddress & " Port: " & mTCPPort.ToString & vbCrLf)
                Throw New CIOChannelException("Connection error")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread when the connect attempt ends, whether it succeeded or failed.
    ''' </summary>
    Private Sub SubAsyncCallback(ByVal ar As IAsyncResult)
        If ar.IsCompleted Then
            mConnectionTerminated = True
        End If
    End Sub
    ''' <summary> 
    ''' Open the COM PORT
    ''' </summary> 
    ''' <param name="Port">
    ''' The COMM PORT
    ''' </param>
    ''' <param name="Baudrate">
    ''' Transmission Rate Bit/Seconds 9600 15200 etc
    ''' </param>
    ''' <param name="Databit">
    ''' 7 or 8 
    ''' </param>
    ''' <param name="Parity">
    ''' None odd even mark space
    ''' </param>
    ''' <param name="Stopbit">
    ''' 1 or 2 
    ''' </param>
    Sub Open(ByVal Port As Integer, ByVal BaudRate As Integer, ByVal DataBit As Integer, ByVal Parity As DataParity, ByVal StopBit As DataStopBit, ByVal BufferSize As Integer)
        ' Stores the arguments in the properties first, because Open(3) reads only the fields and
        ' the Settings string.
        Me.Port = Port
        Me.BaudRate = BaudRate
        Me.DataBit = DataBit
        Me.Parity = Parity
        Me.StopBit = StopBit
        Me.BufferSize = BufferSize
        Open(3)

    End Sub
    ''' <summary>Modifica la velocita di trasmissione della seriale (ed applica la modifica)</summary>
    Sub SetBaudRate(ByVal BaudRate As Integer)

        ' In socket mode mhRS is 1 while open, so this branch also closes the socket and
        ' reconnects it, with the new baud rate stored but unused there.
        If mhRS >= 0 Then ' Cerco di cambiare BaudRate solo se il COM è aperto
            Close()
            Me.BaudRate = BaudRate
            Try
                ' Reopens with the default of 3 CreateFile attempts, and Settings now carries the
                ' new rate into BuildCommDCB.
                Open()
            Catch ex As Exception
                ' A failed reopen leaves the port closed and the exception is discarded; callers
                ' must check IsOpen afterwards.
                Close()
            End Try
        Else
            ' When closed, the rate is only stored and takes effect at the next Open; LockBaudRate
            ' is not consulted in either branch.
            InsertLog("--------- BUAD RATE = " & BaudRate.ToString & " ---------------------" + vbCrLf)
            Me.BaudRate = BaudRate

        End If
    End Sub
    ''' <summary>Ricava la descrizione dell'errore</summary>
    Function pErr2Text(ByVal lCode As Integer) As String

        ' Buffer di memorizzazione dei messaggi di errore
        Dim sError As New System.Text.StringBuilder(256)

        ' Variabile utilizzata per memorizzare il risultato parziale
        Dim lRetVal As Integer

        ' Richiamo la funzione preposta
        lRetVal = FormatMessage(&H1000, 0, lCode, 0, sError, 256, 0)

        ' Controllo il valore di ritorno della funzione 
        If lRetVal > 0 Then
            ' FormatMessage is called with &H1000 (FORMAT_MESSAGE_FROM_SYSTEM) and returns the
            ' number of characters written, or 0 when the code has no system text.
            Return sError.ToString()
        Else
            Return "Error not Found"
        End If
    End Function

    ''' <summary>
    ''' Overrides the return-at-once read timeouts that Open sets: a read now waits up to miTimeout
    ''' ms in total, and a write may take 10 ms per byte plus 100 ms, so a 20-byte write allows 300
    ''' ms.
    ''' </summary>
    Private Sub pSetTimeout()
        If mhRS = INVALID_HANDLE_VALUE Then Exit Sub
        Dim ct As COMMTIMEOUTS

        ct.ReadIntervalTimeout = 0
        ct.ReadTotalTimeoutMultiplier = 0
        ct.ReadTotalTimeoutConstant = miTimeout
        ct.WriteTotalTimeoutMultiplier = 10
        ct.WriteTotalTimeoutConstant = 100
        SetCommTimeouts(mhRS, ct)


    End Sub
    ''' <summary>
    ''' Used by Read and Write as the no-progress limit in ms; it does not change the COMMTIMEOUTS
    ''' values that Open or pSetTimeout set.
    ''' </summary>
    Public Property RxTxTimeout() As Integer
        Get
            Return mRxTxTimeout
        End Get
        Set(ByVal value As Integer)
            mRxTxTimeout = value
        End Set
    End Property
    ''' <summary>Lettura dei dati dalla seriale (it sets the proper dimension to the internal rx buffer)
    ''' </summary>
    ''' <param name="Bytes2Read">Numero di bytes da leggere</param>
    ''' <returns>Bytes effettivamente letti</returns>
    Public Function Read(ByVal Bytes2Read As Integer) As Integer
        Dim NBytesRead As Integer
        Dim RetVal As Integer
        Dim LastRead As Integer = 0
        Dim Timer As Integer = 0
        ' Zero means read up to BufferSize bytes, 2048 by default.
        If Bytes2Read = 0 Then
            Bytes2Read = miBufferSize
        End If
        ' When closed, returns 0 and leaves the previous receive array in place.
        If mhRS = INVALID_HANDLE_VALUE Then
            Return 0
        End If
        Thread.Sleep(1)
        ' Allocates the full request up front; the array is trimmed after the read to the count
        ' actually received.
        ReDim mabtRXbuf(Bytes2Read - 1)
        ' la disponibilita' "potrebbe" essere inferiore ad 1K
        If miPort > 0 Then
            Try

                ' The call can complete at once (nonzero result), or return 0 with
                ' ERROR_IO_PENDING and finish in the background.
                RetVal = ReadFile(mhRS, mabtRXbuf, Bytes2Read, NBytesRead, mOverlapped)

                If (RetVal = 0) Then
                    ' LastRead is the progress baseline for the stall counter in the polling loop.
                    LastRead = NBytesRead ' Cerco di capire se le letture sono cambiate nell'ultimo loop
                    Dim lastError As Integer = GetLastError
                    If lastError = ERROR_IO_PENDING Then
                        Do
                            ' Polls without waiting; RetVal turns nonzero once the read completes,
                            ' and NBytesRead then holds the final count.
                            RetVal = GetOverlappedResult(mhRS, mOverlapped, NBytesRead, 0)
                            If RetVal = 0 AndAlso mRxTxTimeout > 0 Then
                                If NBytesRead = LastRead Then
                                    ' The counter grows 5 ms per poll with no progress and resets
                                    ' when bytes arrive. With RxTxTimeout = 100, twenty stalled
                                    ' polls, about 100 ms, end the loop with RetVal still 0.
                                    Timer += 5
                                    If Timer >= mRxTxTimeout Then
                                        Exit Do
                                    End If
                                    Thread.Sleep(5)

                                Else
                                    Timer = 0
                                End If
                                LastRead = NBytesRead
                            End If
                        Loop While (RetVal = 0)

                    Else
                        ' Any error other than ERROR_IO_PENDING is treated as a completed read
                        ' with the count ReadFile reported.
                        RetVal = 1
                    End If
                End If

                ' The array is trimmed to what arrived, so InputStream.Length equals the bytes
                ' read whenever at least one byte came in.
                If NBytesRead > 0 Then
                    If NBytesRead <> Bytes2Read Then
                        ReDim Preserve mabtRXbuf(0 To NBytesRead - 1)
                    End If
                Else
                    ' With nothing received, the array still holds one zero byte rather than being
                    ' empty.
                    ReDim mabtRXbuf(0)
                End If

                ' A read that ended on the stall limit returns 0 even when some bytes arrived;
                ' those bytes are still kept in the trimmed array.
                If RetVal = 0 Then 'Errore
                    Read = 0
                    Exit Function
                End If
                Read = NBytesRead


            Catch ee As Exception
                ' Only managed exceptions reach here, for example from ReDim; Win32 failures are
                ' reported through the return value.
                Throw New ApplicationException("Read Error :" & ee.Message, ee)
            End Try
        Else
            ' A closed or dropped connection returns 0 instead of throwing.
            If CheckServerConnection() Then
                Try
                    ' The socket path never waits: it takes only what has already arrived, at most
                    ' Bytes2Read bytes, and returns 0 otherwise. Timeout and RxTxTimeout play no
                    ' part here.
                    If mSocket.Available > 0 Then
                        NBytesRead = mSocket.Receive(mabtRXbuf, Math.Min(mSocket.Available, Bytes2Read), SocketFlags.None)
                    Else
                        NBytesRead = 0
                    End If
                Catch ex As Exception
                    NBytesRead = 0
                End Try
            Else
                NBytesRead = 0
            End If
            ' Same trimming rule as the serial branch: the exact count, or one zero byte when
            ' nothing was read.
            If NBytesRead > 0 Then
                If NBytesRead <> Bytes2Read Then
                    ReDim Preserve mabtRXbuf(0 To NBytesRead - 1)
                End If
            Else
                ReDim mabtRXbuf(0)
            End If
            Return NBytesRead
        End If
    End Function
    ''' <summary>Scrittura dei dati sulla seriale</summary>
    ''' <param name="buffer">Dati da scrivere</param>
    Public Function Write(ByVal buffer As Byte()) As Boolean
        ' Returns False on a closed channel, a short or failed write, or a socket error; serial
        ' managed exceptions are rethrown.
        Dim nbytes As Integer
        Dim RetVal As Integer
        Dim LastNBytes As Integer
        Dim ElapsedTime As Integer = 0

        ' Both logs record the attempt on a closed channel before returning False.
        If mhRS = INVALID_HANDLE_VALUE Then
            InsertLog("WRITE ERROR 1: NO FILE HANDLE" & vbCrLf)
            CommCommandFunctions.FileLog("WRITE ERROR 1: NO FILE HANDLE")
            Return False
        End If

        ' sleep(1) è allocate il tempo per il SO
        Thread.Sleep(1)
        ' Example: address 7 gives the bytes '0' and '7' ahead of the data. Only 0 to 99 give two
        ' digits, since the tens digit is addr \ 10 added to the code of '0'.
        If mAdd485Address = True And mi485Address >= 0 Then
            ' Dim NewB(Length + 1) makes Length + 2 elements, so the two address bytes fit ahead
            ' of the copied data.
            Dim NewB(buffer.Length + 1) As Byte
            buffer.CopyTo(NewB, 2)
            NewB(0) = (mi485Address \ 10) + AscW("0")
            NewB(1) = (mi485Address Mod 10) + AscW("0")
            buffer = NewB
        End If
        If miPort > 0 Then
            Try
                CommCommandFunctions.FileLog("PURGE BEGIN 1.1")
                ' Discards any received bytes not yet read as well as pending output, so replies
                ' must be read before the next Write.
                PurgeComm(mhRS, PURGE_TXABORT Or PURGE_TXCLEAR Or PURGE_RXABORT Or PURGE_RXCLEAR)
                CommCommandFunctions.FileLog("PURGE END 1.1")
                CommCommandFunctions.FileLog("WRITE BEGIN 1")
                ' The log shows the outgoing bytes decoded with the system's default code page.
                InsertLog("TX: " & System.Text.Encoding.Default.GetString(buffer))

                ' The same shared mOverlapped is used here as in Read; a read and a write must not
                ' be pending on it at once.
                RetVal = WriteFile(mhRS, buffer, buffer.Length, nbytes, mOverlapped)

                LastNBytes = nbytes
                If (RetVal = 0) Then
                    Dim lasterror As Integer = GetLastError
                    If lasterror = ERROR_IO_PENDING Then
                        Do
                            RetVal = GetOverlappedResult(mhRS, mOverlapped, nbytes, 0)
                            ' Same stall rule as Read: on reaching RxTxTimeout with no progress,
                            ' the pending write is aborted by the purge and the loop exits with
                            ' RetVal 0.
                            If RetVal = 0 AndAlso mRxTxTimeout > 0 Then
                                If LastNBytes = nbytes Then
                                    ElapsedTime += 5
                                    If ElapsedTime >= mRxTxTimeout Then
                                        CommCommandFunctions.FileLog("PURGE BEGIN 1.2")

                                        PurgeComm(mhRS, PURGE_TXABORT Or PURGE_TXCLEAR Or PURGE_RXABORT Or PURGE_RXCLEAR)
                                        CommCommandFunctions.FileLog("PURGE END 1.2")
                                        Exit Do
                                    End If
                                    Thread.Sleep(5)

                                Else
                                    ElapsedTime = 0
                                End If
                                LastNBytes = nbytes
                            End If

                        Loop While (RetVal = 0)
                    Else
                        ' As in Read, any other error code is taken as completion and judged by
                        ' the byte count below.
                        RetVal = 1
                    End If

                End If
                CommCommandFunctions.FileLog("WRITE END 1")

                ' Success requires every byte written; a partial write after a stall returns
                ' False.
                If RetVal = 0 OrElse nbytes <> buffer.Length Then ' Errore
                    InsertLog("WRITE ERROR 1" & vbCrLf)
                    Return False
                End If
            Catch ee As Exception

                ' Rethrows with the original stack, unlike Read, which wraps its exception.
                Throw
            End Try
        Else
            If CheckServerConnection() Then
                Try
                    ' Blocking Send returns the bytes accepted; only a zero result is treated as
                    ' failure here.
                    nbytes = mSocket.Send(buffer, buffer.Length, SocketFlags.None)
                    If nbytes = 0 Then
                        InsertLog("SERVER ERROR" & vbCrLf)
                        Return False
                    End If
                Catch ex As Exception
                    InsertLog("SERVER ERROR" & vbCrLf)
                    Return False
                End Try
            Else
                InsertLog("SERVER ERROR" & vbCrLf)
                Return False
            End If

        End If
        Return True

    End Function
    ''' <summary>Scrittura dei dati sulla seriale</summary>
    ''' <param name="Buffer">Stringa da scrivere</param>
    Public Function Write(ByVal Buffer As String) As Boolean
        ' String form of Write; the RS-485 prefix and the serial and socket paths work like the
        ' byte-array overload.
        Dim nbytes As Integer
        Dim RetVal As Integer
        Dim LastNBytes As Integer
        Dim ElapsedTime As Integer = 0
        If mhRS = INVALID_HANDLE_VALUE Then
            InsertLog("WRITE ERROR 2: NO FILE HANDLE" & vbCrLf)
            CommCommandFunctions.FileLog("WRITE ERROR 2: NO FILE HANDLE")
            Return False
        End If
        ' sleep(1) è allocate il tempo per il SO
        Thread.Sleep(1)
        If mAdd485Address = True And mi485Address >= 0 Then
            ' Format with "00" pads to at least two digits: address 7 gives "07", and 123 gives
            ' "123", three characters.
            Buffer = Format(mi485Address, "00") & Buffer
        End If
        If miPort > 0 Then
            CommCommandFunctions.FileLog("PURGE BEGIN 2.1")
            ' As in the byte overload, unread received data is discarded before sending.
            PurgeComm(mhRS, PURGE_TXABORT Or PURGE_TXCLEAR Or PURGE_RXABORT Or PURGE_RXCLEAR)
            CommCommandFunctions.FileLog("PURGE END 2.1")
            CommCommandFunctions.FileLog("WRITE BEGIN 2")
            InsertLog(Buffer)
            ' nbytes counts the ANSI bytes produced during marshalling and is compared with the
            ' string length below.
            RetVal = WriteFileString(mhRS, Buffer, Buffer.Length, nbytes, mOverlapped)
            LastNBytes = nbytes
            If (RetVal = 0) Then
                Dim lastError As Integer = GetLastError
                If lastError = ERROR_IO_PENDING Then
                    Do
                        RetVal = GetOverlappedResult(mhRS, mOverlapped, nbytes, 0)
                        If RetVal = 0 AndAlso mRxTxTimeout > 0 Then
                            If LastNBytes = nbytes Then
                                ElapsedTime += 5
                                If ElapsedTime >= mRxTxTimeout Then
                                    CommCommandFunctions.FileLog("PURGE BEGIN 1.2")
                                    PurgeComm(mhRS, PURGE_TXABORT Or PURGE_TXCLEAR Or PURGE_RXABORT Or PURGE_RXCLEAR)
                                    CommCommandFunctions.FileLog("PURGE END 1.2")
                                    Exit Do
                                End If
                                Thread.Sleep(5)

                            Else
                                ElapsedTime = 0
                            End If
                            LastNBytes = nbytes
                        End If

                    Loop While (RetVal = 0)
                Else
                    RetVal = 1
                End If
            End If
            CommCommandFunctions.FileLog("WRITTEN " & nbytes & " BYTES")
            CommCommandFunctions.FileLog("WRITE END 2")


            ' A short count after a stall or a failed write returns False.
            If RetVal = 0 OrElse nbytes <> Buffer.Length Then ' Errore
                InsertLog("WRITE ERROR 2" & vbCrLf)
                Return False

            End If
        Else
            If CheckServerConnection() Then
                Try
                    ' The array has Length + 1 elements but only Length bytes are sent. CByte
                    ' throws OverflowException for any character above U+00FF, which the Catch
                    ' turns into a False result.
                    Dim cbuf(Buffer.Length) As Byte
                    For i As Integer = 0 To Buffer.Length - 1
                        cbuf(i) = CByte(AscW(Buffer(i)))
                    Next

                    nbytes = mSocket.Send(cbuf, Buffer.Length, SocketFlags.None)
                    If nbytes = 0 Then
                        InsertLog("SERVER ERROR" & vbCrLf)
                        Return False
                    End If
                Catch ex As Exception
                    InsertLog("SERVER ERROR" & vbCrLf)
                    Return False
                End Try
            Else
                InsertLog("SERVER ERROR" & vbCrLf)
                Return False
            End If

        End If
        Return True

    End Function

    Public Function CheckServerConnection() As Boolean
        ' Reads mSocket.Connected directly, so mSocket must already exist from a socket-mode Open,
        ' otherwise the call raises NullReferenceException.
        Return (mSocket.Connected)
    End Function
    ''' <summary>Purges the Buffers</summary>
    ''' <returns>Operation result (yes or no)</returns>
    Function Purge() As Boolean

        ' Returns False only when closed; the result of PurgeComm itself is not checked.
        If mhRS = INVALID_HANDLE_VALUE Then
            CommCommandFunctions.FileLog("PURGE ERROR 3: NO FILE HANDLE")
            Return False
        End If
        CommCommandFunctions.FileLog("PURGE BEGIN 3")
        PurgeComm(mhRS, PURGE_TXABORT Or PURGE_TXCLEAR Or PURGE_RXABORT Or PURGE_RXCLEAR)
        CommCommandFunctions.FileLog("PURGE END 3")

        Return True

    End Function

    ''' <summary>
    ''' Set the default parameters for communication
    ''' </summary>
    Public Sub New()
        ' imposto i valori di default
        mhRS = INVALID_HANDLE_VALUE ' Inizialmente l'handle è inesistente
        ' Defaults describe COM1 at 9600 baud, 8 data bits, no parity, 1 stop bit, with a 500 ms
        ' read timeout; XmlSerializer also starts from these values.
        miPort = 1 ' ed inoltre vuoto tutti i campi
        miTimeout = 500 ' Inizializzo il Timeout; il valore va settato su base
        ' della documentazione ricavata durante lo sviluppo del progetto.
        ' indicativamente è consigliabile un valore di 500 ms
        miBaudrate = 9600 ' Per default (nella maggior parte dei casi...) BaudRate a 9600 bps
        meParity = DataParity.Parity_None ' No Parità
        meStopBit = DataStopBit.StopBit_1 ' 1 Bit di stop
        miDataBit = 8 ' 8 Bit di Dati
        ' Also the byte count Read uses when it is called with 0.
        miBufferSize = 2048 ' Lunghezza del buffer 
        mLockBaud = False
        mMaxPacketSize = 100
        mPacketsInterval = 5
    End Sub
    ''' <summary>
    ''' duplicate rs232 object 
    ''' </summary>
    Function Clone() As Rs232
        Dim serialized As String
        Dim p2 As Rs232
        ' Copies only the serialized properties; the new object starts closed with no socket or
        ' receive data. If serialization fails, the empty string deserializes to a fresh default
        ' instance.
        serialized = SerializePortToXml()
        p2 = DeSerializePortFromStream(serialized)
        Return p2
    End Function
    ''' <summary>
    ''' Returns the parity used
    ''' </summary>
    Function GetParity() As String
        Dim par As String

        ' Any value outside the four enum members gives an empty string, which drops the parity
        ' letter from ToString.
        Select Case meParity
            Case DataParity.Parity_None
                par = "N"
            Case DataParity.Parity_Even
                par = "E"
            Case DataParity.Parity_Odd
                par = "O"
            Case DataParity.Parity_Mark
                par = "M"
            Case Else
                par = ""
        End Select
        Return par
    End Function

    Public Overrides Function ToString() As String

        If Me.miPort > 0 Then
            ' Example: defaults give "COM1 9600 N81", formed from parity letter, data bits and
            ' stop bits with no separators.
            Return "COM" & Me.miPort.ToString & " " & Me.miBaudrate.ToString & " " & Me.GetParity() & Me.miDataBit.ToString & CInt(Me.meStopBit).ToString
        Else
            Dim ss As String
            If mUDP Then
                ss = "UDP "
            Else
                ss = "TCP "
            End If
            ' Socket mode prints the protocol, the stored address, a colon and TCPPort.
            ss &= mIPAddress & ":" & mTCPPort
            Return ss
        End If

    End Function

    Public Shared Function DeSerializePort(Optional ByVal config_file As String = "Port.xml") As Rs232
        ' Construct an instance of the XmlSerializer with the type 
        ' of object that is being deserialized.
        Dim mySerializer As XmlSerializer
        ' To read the file, create a FileStream.

        Dim myFileStream As FileStream = Nothing
        Try

            ' The file name is taken relative to the application startup folder, not the current
            ' directory.
            If File.Exists(System.Windows.Forms.Application.StartupPath & "\" & config_file) = True Then
                myFileStream = New FileStream(System.Windows.Forms.Application.StartupPath & "\" & config_file, FileMode.Open)
                Dim p As Rs232

                mySerializer = New XmlSerializer(GetType(Rs232))
                ' Deserialization runs the property setters, so Timeout maps 0 to 400 and
                ' IPAddress ignores text that is not an IP address.
                p = CType(mySerializer.Deserialize(myFileStream), Rs232)
                Return p
            Else
                Return New Rs232
            End If
        Catch ex As Exception
            ' Any failure, such as malformed XML or a locked file, silently gives a default
            ' instance.
            Return New Rs232
        Finally
            If myFileStream IsNot Nothing Then
                myFileStream.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Import serialized port stream
    ''' </summary>
    Public Shared Function DeSerializePortFromStream(ByVal strstream As String) As Rs232
        ' Construct an instance of the XmlSerializer with the type 
        ' of object that is being deserialized.
        Dim mySerializer As XmlSerializer

        ' Accepts the XML text produced by SerializePortToXml; Clone uses this pair.
        Dim myReader As New StringReader(strstream)

        Try

            Dim p As Rs232

            mySerializer = New XmlSerializer(GetType(Rs232))
            p = CType(mySerializer.Deserialize(myReader), Rs232)
            Return p

        Catch ex As Exception
            ' Invalid or empty XML gives a default instance rather than an exception.
            Return New Rs232
        Finally
            myReader.Close()
        End Try
    End Function

    Public Sub SerializePort(Optional ByVal config_file As String = "Port.xml")
        ' Construct an instance of the XmlSerializer with the type 
        ' of object that is being serialized.
        Dim mySerializer As XmlSerializer
        ' To write to a file, create a FileStream object.
        Dim myFileStream As FileStream = Nothing
        Try
            mySerializer = New XmlSerializer(GetType(Rs232))
            ' FileMode.Create replaces any existing file; errors while writing are swallowed and
            ' leave no message.
            myFileStream = New FileStream(System.Windows.Forms.Application.StartupPath & "\" & config_file, FileMode.Create)
            ' Only public read/write properties are written; read-only ones such as Description
            ' and Settings, and the two XmlIgnore flags, are skipped.
            mySerializer.Serialize(myFileStream, Me)

        Catch exx As Exception
        Finally
            If myFileStream IsNot Nothing Then
                myFileStream.Close()
            End If
        End Try
    End Sub
    ''' <summary>realize the rs232 object as an xml string</summary>
    ''' <returns>The serialized rs object as a string</returns>
    Public Function SerializePortToXml() As String
        ' Construct an instance of the XmlSerializer with the type 
        ' of object that is being serialized.
        Dim mySerializer As XmlSerializer
        ' To write to a string, create a StringWriter object.
        Dim myWriter As StringWriter = Nothing
        ' The XML goes into this builder through the StringWriter, so the returned text is the
        ' complete document.
        Dim sb As New StringBuilder(4096)

        Try
            myWriter = New StringWriter(sb)

            mySerializer = New XmlSerializer(GetType(Rs232))

            mySerializer.Serialize(myWriter, Me)
            Return sb.ToString

        Catch exx As Exception
            ' An empty string signals failure to callers such as Clone.
            Return ""
        Finally
            If myWriter IsNot Nothing Then
                myWriter.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' return the current port list
    ''' </summary>
    ''' <returns>an array of strings containing all COM ports</returns>
    Public Shared Function AvailablePorts() As String()

        'declaration of various variables
        Dim need, inum, ret As Integer
        Dim ptr As IntPtr
        Dim Retval(0) As String
        Try
            'how many port size do we need
            ret = EnumPorts("", 2, ptr, 0, need, inum)
            ' The first EnumPorts call, with size 0, only reports in need how many bytes the
            ' level-2 array requires; one extra byte is allocated.
            ptr = Marshal.AllocHGlobal(need + 1)
            ' The second call fills the buffer and sets inum to the number of PORT_INFO_2 entries.
            ret = EnumPorts("", 2, ptr, need, need, inum)
            ' A nonzero result counts as success; with inum = 0 the ReDim below makes an empty
            ' array.
            If ret Then
                ReDim Retval(0 To inum - 1)
                Dim tmpPtr As IntPtr = ptr
                Dim i As Integer
                For i = 0 To inum - 1
                    Try
                        ' Each entry is copied out of unmanaged memory and only its port name is
                        ' kept, in the order EnumPorts returned them.
                        Retval(i) = CType(Marshal.PtrToStructure(tmpPtr, GetType(PORT_INFO_2)), PORT_INFO_2).pPortName

                        ' Entries lie back to back, so the pointer advances by the marshalled size
                        ' of one PORT_INFO_2.
                        tmpPtr = tmpPtr + Marshal.SizeOf(GetType(PORT_INFO_2))
                    Catch ex As Exception
                        ' A failed entry keeps its slot as an empty string so later indexes still
                        ' line up.
                        Retval(i) = ""
                    End Try
                Next
                Marshal.FreeHGlobal(ptr)
            ElseIf ret = 0 Then
                ' A failed second call gives a single empty string, the same shape as the
                ' exception path.
                ReDim Retval(0)
                Retval(0) = ""
            End If
        Catch ex As Exception
            ReDim Retval(0)
            Retval(0) = ""
        End Try
        Return Retval
    End Function
    ''' <summary>
    ''' Level-1 layout, holding only a port name pointer marshalled as a platform string.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
    Structure PORT_INFO_1
        <MarshalAs(UnmanagedType.LPTStr)> _
        Public pName As String
    End Structure
    ''' <summary>
    ''' Field order follows the Win32 PORT_INFO_2 record; with no CharSet given, the strings are
    ''' marshalled as ANSI, which matches EnumPortsA.
    ''' </summary>
    Structure PORT_INFO_2
        Public pPortName As String
        Public pMonitorName As String
        Public pDescription As String
        Public fPortType As Integer
        Public Reserved As Integer
    End Structure
    ''' <summary>Indirizzo del Server</summary>
    Property IPAddress() As String
        Get
            Return mIPAddress
        End Get
        Set(ByVal value As String)
            ' Only parsable addresses are stored, in normalized text form; anything else leaves
            ' the previous value unchanged.
            Dim ip As System.Net.IPAddress = Nothing
            If System.Net.IPAddress.TryParse(value, ip) Then
                mIPAddress = ip.ToString()
            End If

        End Set
    End Property
    ''' <summary>numero di porta del Server</summary>
    Property TCPPort() As Integer
        Get
            Return mTCPPort
        End Get
        Set(ByVal value As Integer)
            ' Used as both the remote and the local port number in the socket branch of Open.
            mTCPPort = value
        End Set
    End Property
    ''' <summary>
    ''' Se true, richiede una connesione UDP, in caso di false richiede TCP
    ''' </summary>
    Property Udp() As Boolean
        Get
            Return mUDP
        End Get
        Set(ByVal value As Boolean)
            ' Read only by Open and ToString; changing it on an open channel has no effect until
            ' the next Open.
            mUDP = value
        End Set
    End Property

#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Writes only when Log is on; the text is written as given, so callers add their own line
    ''' ends.
    ''' </summary>
    Private Sub InsertLog(ByVal value As String)
        If mLog Then
            ' Opens the file in append mode and closes it on every call, so each entry is on disk
            ' as soon as the call returns.
            Dim sw As TextWriter = New StreamWriter(LOG_FILE, True)
            sw.Write(value)
            sw.Close()
        End If
    End Sub

#End Region

#Region " Rs232 "
    ''' <summary>
    ''' These flags are excluded from XML, so Clone, DeSerializePort and DeSerializePortFromStream
    ''' always return both as True.
    ''' </summary>
    <XmlIgnore()>
    Public Property Add485Address() As Boolean
        Get
            Return mAdd485Address
        End Get
        Set(ByVal value As Boolean)
            mAdd485Address = value
        End Set
    End Property
    <XmlIgnore()>
    Public Property Remove485Address() As Boolean
        Get
            Return mRemove485Address
        End Get
        Set(ByVal value As Boolean)
            mRemove485Address = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Each setting goes to the log on its own line through InsertLog, so nothing is written unless
    ''' Log is on.
    ''' </summary>
    Public Sub AppendConfigurationToLog()

        InsertLog(" COM: " & Me.Port.ToString & vbCrLf)
        InsertLog(" Baud-rate: " & Me.BaudRate.ToString & vbCrLf)
        InsertLog(" Data: " & Me.DataBit.ToString & vbCrLf)
        InsertLog(" Stop: " & Me.StopBit.ToString & vbCrLf)
        InsertLog(" Lock baud-rate: " & Me.LockBaudRate.ToString & vbCrLf)
        InsertLog(" 485 address: " & Me.Address485.ToString & vbCrLf)
        InsertLog(" Server: " & Me.IPAddress & vbCrLf)
        InsertLog(" TCP port: " & Me.TCPPort.ToString & vbCrLf)
        InsertLog(" Packet size: " & Me.MaxPacketSize.ToString() & vbCrLf)
        InsertLog(" Packets interval: " & Me.PacketsInterval.ToString() & vbCrLf)
    End Sub

End Class

' Adapts an Rs232 object to the CommPort interface that CommCommand uses. Every setting, open,
' close, read and write is handed on to the private rs field. Constructors build rs from a
' configuration file, an XML string, explicit line settings or an Rs232 the caller supplies.
' CommCommand's exchange first calls Read until it returns "", then passes itself to
' Write(CommCommand). That overload splits the command's Value into fragments no longer than the
' port's MaxPacketSize, waits PacketsInterval ms between them and adds the RS-485 address only to
' the first. Config and ReloadProperties replace rs outright, so settings changed through
' properties beforehand do not carry over.
Imports Dallaza, Dallaza.Dictionary, System.Threading

Public Class SerialPort
    Inherits CommPort


    ''' <summary>
    ''' Every property and operation of this class reads or changes this one object; replacing it
    ''' swaps the whole port configuration at once.
    ''' </summary>
    Private rs As Rs232
    ''' <summary>
    ''' Passed to rs.Open as its retry count on every Open call.
    ''' </summary>
    Private mOpenRetries As Integer = 3
    ' Conctructors


    ' standard constructor, set is file
    ' isfile == true => cfg it's the serial port config file
    ' isfile == false => cfg it's the serial port config xml
    ' 
    Public Sub New(Optional ByVal config_file As String = "Port.xml")

        rs = Rs232.DeSerializePort(config_file)

    End Sub

    ''' <summary>
    ''' The caller's Rs232 is kept as it is rather than copied, so setting BufferSize here also
    ''' changes the caller's object.
    ''' </summary>
    Public Sub New(ByRef NewRs232 As Rs232)

        rs = NewRs232

        rs.BufferSize = 2048

    End Sub

    Public Sub New(ByVal Port As Integer, ByVal Baudrate As Integer, ByVal DataBit As Integer, ByVal Parity As Rs232.DataParity, ByVal StopBit As Rs232.DataStopBit)

        rs = New Rs232
        rs.Port = Port
        rs.BaudRate = Baudrate
        rs.DataBit = DataBit
        rs.Parity = Parity
        rs.StopBit = StopBit
        rs.BufferSize = 2048
        ' A 50 ms timeout is set only by the two constructors that take explicit line settings;
        ' the file and XML constructors keep whatever the configuration holds.
        rs.Timeout = 50

    End Sub

    Public Sub New(ByVal Port As Integer, ByVal Baudrate As Integer, ByVal DataBit As Integer, ByVal Parity As Rs232.DataParity, ByVal StopBit As Rs232.DataStopBit, ByVal IpAddress As String, ByVal TcpPort As Integer)

        rs = New Rs232
        rs.Port = Port
        rs.BaudRate = Baudrate
        rs.DataBit = DataBit
        rs.Parity = Parity
        rs.StopBit = StopBit
        rs.BufferSize = 2048
        rs.Timeout = 50
        rs.IPAddress = IpAddress
        rs.TCPPort = TcpPort

    End Sub


    ''' <summary>
    ''' cfg is a file path when isfile is True, and the XML text itself otherwise.
    ''' </summary>
    Public Sub New(ByVal cfg As String, ByVal isfile As Boolean)

        If isfile = True Then
            ' create a com port from a configuration file
            rs = Rs232.DeSerializePort(cfg)
        Else
            ' create com port from xml stream
            rs = Rs232.DeSerializePortFromStream(cfg)
        End If

    End Sub

    Public Function Clone() As SerialPort

        ' The new port is first built from Port.xml, and its Rs232 is then replaced by a clone of
        ' this port's, so the result takes its settings from this instance.
        Dim p As New SerialPort("Port.xml")

        p.rs = rs.Clone()

        Return p

    End Function

    Public Property OpenRetries() As Integer

        Get
            Return mOpenRetries
        End Get

        Set(ByVal Value As Integer)
            mOpenRetries = Value
        End Set

    End Property

    Public Overrides Sub SetBaudRate(ByVal BaudRate As Integer)

        rs.SetBaudRate(BaudRate)

    End Sub


    Public ReadOnly Property Port() As Integer

        Get
            Return rs.Port
        End Get

    End Property

    Public ReadOnly Property Port232() As Rs232
        Get
            Return rs
        End Get
    End Property


    ' serialization of actual state
    Public Sub Serialize()

        rs.SerializePort("Port.xml")

    End Sub

    Public Function SerializeToXml() As String

        Return rs.SerializePortToXml()

    End Function


    Public Property BufferSize() As Integer

        Get
            Return rs.BufferSize
        End Get

        Set(ByVal Value As Integer)
            rs.BufferSize = Value
        End Set

    End Property

    Public ReadOnly Property Description() As String

        Get
            Return rs.Description
        End Get

    End Property

    ''' <summary>
    ''' The base Open runs first. A throwing rs.Open leaves State at Closed, so the caller sees
    ''' False instead of an exception.
    ''' </summary>
    Public Overrides Function Open() As Boolean

        MyBase.Open()
        Try
            rs.Open(mOpenRetries)
        Catch ex As Exception
            State = CommPortState.Closed
        End Try
        Return IsOpen()

    End Function


    Public Overrides Function Close() As Boolean

        ' Returns True whatever rs.Close does.
        MyBase.Close()
        rs.Close()
        Return True

    End Function


    ''' <summary>
    ''' An empty string stands for "nothing received", whether the port is closed, rs.Read returns
    ''' no bytes or it throws. CommCommand's purge loop relies on this to stop.
    ''' </summary>
    Public Overrides Function Read() As String


        If IsOpen() = True Then

            Try

                If rs.Read(rs.BufferSize) > 0 Then
                    Read = rs.InputStreamString
                    Exit Function
                End If
                Read = ""

            Catch ex As Exception

                Read = ""
            End Try

        Else

            Return ""

        End If

    End Function


    ''' <summary>
    ''' Returns the result of the last rs.Write attempt. A closed port returns False and sends
    ''' nothing.
    ''' </summary>
    Public Overrides Function Write(ByVal Command As CommCommand) As Boolean

        Dim write_done As Boolean
        Dim tries As Long = 0
        Dim ret_ok As Boolean = False
        Dim ptr As Integer = 0
        Dim sent_bytes As Integer = 0
        Dim str_to_send As String
        Dim val, port_max_pkt_size, port_pkt_interval As Integer


        ' store actual 485 add status
        Dim addr485 As Boolean = rs.Add485Address

        ' Fragmenting and inter-packet pauses apply only when Port is above zero; otherwise the
        ' whole Value goes out in one write.
        If Port232.Port > 0 Then
            port_max_pkt_size = Port232.MaxPacketSize
            port_pkt_interval = Port232.PacketsInterval
        Else
            port_max_pkt_size = 0
            port_pkt_interval = 0
        End If


        If IsOpen() = True Then

            While Not write_done

                ' reset sent bytes
                sent_bytes = 0

                Try

                    ' loop until the full command has been written
                    If ptr < Command.Value.Length Then

                        ' check if the command has to be sent in a fragmented form and if the actual fragment size is fine
                        If port_max_pkt_size > 0 AndAlso Command.Value.Substring(ptr).Length > port_max_pkt_size Then


                            ' With MaxPacketSize 10 and a 25-character Value, the fragments start
                            ' at 0, 10 and 20. If the character at index 9 is vbCr, the next
                            ' character joins that fragment, 11 characters are sent and ptr moves
                            ' to 11, so a CR is never sent without the character that follows it.
                            str_to_send = Command.Value.Substring(ptr, port_max_pkt_size)


                            If Command.Value(ptr + port_max_pkt_size - 1) = vbCr Then
                                str_to_send += Command.Value.Substring(ptr + port_max_pkt_size, 1)
                                sent_bytes = 1
                            End If


                        Else

                            str_to_send = Command.Value.Substring(ptr)

                        End If

                        Dim data(str_to_send.Length - 1) As Byte

                        ' Each character's code becomes one byte of the packet.
                        For val = 0 To data.Length - 1
                            data(val) = AscW(str_to_send.Substring(val, 1))
                        Next val

                        ' The RS-485 address goes in front of the first fragment only; later
                        ' fragments are sent without it, and the saved setting is restored after
                        ' each write.
                        If ptr = 0 Then
                            rs.Add485Address = addr485
                        Else
                            ' to avoid problem in rs.write in the case the buffer is > datapacket max size
                            rs.Add485Address = False
                        End If


                        ' send the command
                        ret_ok = rs.Write(data)
                        ' restore 485 add status
                        rs.Add485Address = addr485

                        If ret_ok Then

                            ' sent_bytes adds the extra character carried over after a trailing
                            ' CR.
                            If port_max_pkt_size > 0 Then

                                ptr += port_max_pkt_size + sent_bytes

                            Else

                                ptr += Command.Value.Length

                            End If

                            tries = 0

                            ' The pause comes between fragments, so nothing waits after the last
                            ' one here. The final pause happens when the loop finds ptr at the
                            ' end.
                            If ptr < Command.Value.Length AndAlso port_pkt_interval > 0 Then

                                Thread.Sleep(port_pkt_interval)

                            End If


                        Else
                            ' A rejected write starts the whole command again from its first
                            ' fragment, which carries the address again. After four consecutive
                            ' rejections the loop gives up with ret_ok False.
                            tries += 1
                            ptr = 0
                        End If

                        If tries > 3 Then Exit While

                    Else

                        write_done = True
                        If port_pkt_interval > 0 Then Thread.Sleep(port_pkt_interval)

                    End If


                Catch ex As Exception

                    ' An exception retries the same fragment after 10 ms and counts toward the
                    ' failure limit.
                    Thread.Sleep(10)
                    ' Unlike a rejected write, an exception keeps ptr, so the same fragment is
                    ' sent again.
                    tries += 1
                    If tries > 3 Then Exit While

                End Try

            End While

        End If

        Return ret_ok

    End Function

    ''' <summary>
    ''' Sends the bytes unchanged, with no fragmenting or address handling. The loop ends on the
    ''' first write that does not throw, or once tries passes 10.
    ''' </summary>
    Public Overloads Function Write(ByVal bytes() As Byte) As Boolean

        Dim ret_ok As Boolean
        Dim tries As Long = 0
        Dim ret As Boolean = False

        If Me.IsOpen = True Then
            While Not ret_ok

                Try

                    ret = rs.Write(bytes)
                    ret_ok = True
                    tries += 1

                    If tries > 10 Then

                        Exit While
                    End If

                Catch ex As Exception

                    ' Retries continue every 10 ms while rs.Write throws, at most 10 times.
                    Thread.Sleep(10)
                    tries += 1
                    If tries > 10 Then Exit While

                End Try

            End While
        End If

        Write = ret

    End Function

    ''' <summary>
    ''' Same retry scheme as the byte overload, with the string handed to rs.Write as it is.
    ''' </summary>
    Public Overloads Function Write(ByVal str As String) As Boolean

        Dim ret_ok As Boolean
        Dim tries As Long = 0
        Dim ret As Boolean = False
        If Me.IsOpen() = True Then
            While ret_ok = False
                Try
                    ret = rs.Write(str)
                    ret_ok = True
                    tries += 1
                    If tries > 10 Then
                        Exit While
                    End If
                Catch ex As Exception
                    Thread.Sleep(10)
                    tries += 1
                    If tries > 10 Then Exit While
                End Try
            End While
        End If
        Write = ret

    End Function

    Public Overrides Function Purge() As Boolean

        Purge = rs.Purge()

    End Function

    <CLSCompliant(False)> _
    Public Sub Config(ByVal dict As Dallaza.Dictionary.Dictionary, Optional ByVal edit_enabled As Boolean = True, Optional ByVal config_file As String = "Port.xml", Optional ByVal use_stream As Boolean = False)

        ' The dialog is modal, so rs is reloaded only after the user closes it.
        Dim mydialog As New FSerialPortConfig(dict, edit_enabled, config_file, use_stream)
        mydialog.ShowDialog()

        ' Without use_stream, rs is left as it is even if the dialog changed the configuration.
        If use_stream Then

            rs = Rs232.DeSerializePortFromStream(mydialog.SerializedXml())

        End If

    End Sub


    ''' <summary>
    ''' str is XML text when use_stream is True and a file path otherwise. In both cases a new Rs232
    ''' replaces the current one.
    ''' </summary>
    Public Sub ReloadProperties(ByVal str As String, ByVal use_stream As Boolean)

        If use_stream = True Then

            Me.rs = Rs232.DeSerializePortFromStream(str)

        Else

            rs = Dallaza.Communication.Rs232.DeSerializePort(str)

        End If

    End Sub


    Public Overrides Function ToString() As String

        Return rs.ToString()

    End Function

    Public Property RxTxTimeout As Integer
        Get
            Return rs.RxTxTimeout
        End Get

        Set(value As Integer)
            rs.RxTxTimeout = value
        End Set
    End Property

    Public Property IPAddress As String
        Get
            Return rs.IPAddress
        End Get

        Set(value As String)
            rs.IPAddress = value
        End Set
    End Property

    Public Property TCPPort As Integer
        Get
            Return rs.TCPPort
        End Get

        Set(value As Integer)
            rs.TCPPort = value
        End Set
    End Property

End Class

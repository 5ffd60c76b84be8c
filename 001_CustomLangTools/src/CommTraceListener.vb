' Sends trace output to a shared ULogTrace display without blocking the caller. Each write is
' queued under a lock on the queue. A background thread appends each message to LogTrace.Text,
' refreshes the display, and pauses 50 ms. Messages are dropped when LogTrace is Nothing or not
' Visible, so LogTrace must be set and shown before tracing starts.
Imports System.Threading
Imports System.Diagnostics

Public Class CommTraceListener
    Inherits TraceListener

    Private m_MessageQueue As Queue
    Private m_Thread As Thread

    Private Class TraceMessage
        Public Message As String
        Public Detail As String
        Public Sub New(ByVal NewMessage As String, ByVal NewDetail As String)
            Message = NewMessage
            Detail = NewDetail
        End Sub
    End Class

    ''' <summary>
    ''' This is shared by all instances, so every listener writes into the same display.
    ''' </summary>
    Public Shared LogTrace As ULogTrace

    Public Overrides Sub Write(ByVal message As String)
        PushMessage(message)
    End Sub
    Public Overrides Sub WriteLine(ByVal message As String)
        ' Only WriteLine adds CRLF, so consecutive Write calls run together on one line.
        PushMessage(message & vbCrLf)
    End Sub

    Public Overrides Sub Fail(ByVal message As String)
        PushMessage(message)
    End Sub


    Private Sub PushMessage(ByVal Message As String, Optional ByVal Detail As String = "")
        Dim msg As New TraceMessage(Message, Detail)
        If LogTrace IsNot Nothing AndAlso LogTrace.Visible Then
            ' A drain thread starts only when the queue goes from empty to one item. While it
            ' runs, later messages just join the queue: it dequeues a message only after
            ' appending it.
            SyncLock m_MessageQueue
                m_MessageQueue.Enqueue(msg)
                If m_MessageQueue.Count = 1 Then
                    m_Thread = New Thread(AddressOf DeQueuerThread)
                    m_Thread.Start()
                End If
            End SyncLock
        End If

    End Sub

    Private Sub DeQueuerThread()
        Dim more As Boolean = True
        While more
            Dim msg As TraceMessage
            SyncLock m_MessageQueue
                msg = CType(m_MessageQueue.Peek, TraceMessage)
            End SyncLock
            If LogTrace IsNot Nothing Then
                LogTrace.Text &= msg.Message
                LogTrace.Refresh()

            End If
            ' At 50 ms per message, a backlog of 20 messages takes at least one second to appear.
            Thread.Sleep(50)
            SyncLock m_MessageQueue
                m_MessageQueue.Dequeue()
                more = m_MessageQueue.Count > 0
            End SyncLock
        End While
    End Sub


    Public Sub New()
        MyBase.New()
        ' The queue must exist before any write, because PushMessage locks on it.
        m_MessageQueue = New Queue
    End Sub
End Class

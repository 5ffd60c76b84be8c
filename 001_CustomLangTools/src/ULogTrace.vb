''' <summary>
''' The text box of the communication log window. CommTraceListener appends to Text from its own
''' thread, so Text and Refresh are carried over to the thread that owns the control.
''' </summary>
Public Class ULogTrace
    Inherits System.Windows.Forms.TextBox

    Public Sub New()
        MyBase.New()
        Multiline = True
        [ReadOnly] = True
        ScrollBars = System.Windows.Forms.ScrollBars.Vertical
    End Sub

    Public Overrides Property Text() As String
        Get
            If InvokeRequired Then Return CStr(Invoke(New Func(Of String)(Function() MyBase.Text)))
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            If InvokeRequired Then
                Invoke(New Action(Sub() MyBase.Text = value))
            Else
                MyBase.Text = value
            End If
        End Set
    End Property

    Public Overrides Sub Refresh()
        If InvokeRequired Then
            Invoke(New Action(AddressOf MyBase.Refresh))
        Else
            MyBase.Refresh()
        End If
    End Sub
End Class

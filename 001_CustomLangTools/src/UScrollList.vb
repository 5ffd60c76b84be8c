''' <summary>
''' A ListBox that raises VScrolled whenever it scrolls vertically, by its scroll bar, the mouse
''' wheel or the keyboard, so FMain can keep its two lists level.
''' </summary>
Public Class UScrollList
    Inherits System.Windows.Forms.ListBox

    Private Const WM_VSCROLL As Integer = &H115
    Private Const WM_MOUSEWHEEL As Integer = &H20A
    Private mLastTopIndex As Integer

    Public Event VScrolled(ByVal sender As Object, ByVal msg As System.Windows.Forms.Message)

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)
        ' Where the scroll bar is drawn by the toolkit rather than by the system, no WM_VSCROLL
        ' arrives, so a change of the first visible row counts as a scroll too.
        If m.Msg = WM_VSCROLL OrElse m.Msg = WM_MOUSEWHEEL OrElse TopIndex <> mLastTopIndex Then
            mLastTopIndex = TopIndex
            RaiseEvent VScrolled(Me, m)
        End If
    End Sub
End Class

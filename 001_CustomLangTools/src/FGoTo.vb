''' <summary>
''' Small dialog that asks for a numeric index and returns it through Index, which stays at -1
''' unless the typed text parses as an integer when OK is clicked or Enter is pressed. Captions come
''' from FMain's dictionary, with English fallbacks.
''' </summary>
Public Class FGoTo

#Region "Local vars"
    Private mDictionary As Dallaza.Dictionary.Dictionary
    Private mIndex As Integer
#End Region

#Region "Constants"
    Private Const DTXT_GOTO_FNAME As String = "Go To"
    Private Const DTXT_GOTO_LBL As String = "Go To indexed text"
#End Region

#Region "New"
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
#End Region

    Private Sub FGoTo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mDictionary = FMain.Dictionary
        Me.Text = mDictionary.GetText("TXT_GOTO_FNAME", DTXT_GOTO_FNAME)
        Me.lblGoTo.Text = mDictionary.GetText("TXT_GOTO_LBL", DTXT_GOTO_LBL)

        'Preset index
        mIndex = -1
    End Sub

#Region "Exported properties"
    Public ReadOnly Property Index() As Integer
        Get
            ' Read after the dialog closes; on Load it is -1.
            Return mIndex
        End Get
    End Property
#End Region

#Region "Control events"
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim index As Integer
        ' Text that does not parse, such as "12a" or an empty box, keeps -1; "7" gives 7. A typed
        ' "-1" is stored as well.
        If Integer.TryParse(Me.txtIndex.Text, index) Then
            mIndex = index
        End If
        Me.Close()
    End Sub

    Private Sub txtIndex_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtIndex.KeyDown
        ' Enter does the same as OK, so the value can be confirmed from the keyboard.
        If e.KeyCode = Keys.Enter Then
            Dim index As Integer
            If Integer.TryParse(Me.txtIndex.Text, index) Then
                mIndex = index
            End If
            Me.Close()
        End If
    End Sub
#End Region

End Class

''' <summary>
''' Dialog that collects three find options (whole words only, case matching and search direction)
''' and hands them back to the caller after it closes. On Load it takes the shared dictionary and
''' setup from FMain, fills each caption from the dictionary with an English fallback, and seeds
''' both the controls and the private fields from the setup. The caller reads WholeWords,
''' UppercaseWord and UpDirection once the dialog has closed: OK copies the control states into the
''' fields, while Cancel or closing the window leaves the setup values in place.
''' </summary>
Public Class FFind

#Region "Local vars"
    Private mDictionary As Dallaza.Dictionary.Dictionary
    Private mSetup As Configuration
    Private mWholeWords As Boolean
    Private mUppercaseWord As Boolean
    Private mUpDirection As Boolean
#End Region

#Region "Constants"
    Private Const DTXT_FIND_FNAME As String = "FIND"
    Private Const DTXT_FIND_WHOLEWORDS As String = "Whole words only"
    Private Const DTXT_FIND_UPPERCASE As String = "Uppercase/Tiny"
    Private Const DTXT_FIND_DIRECTION As String = "Direction"
    Private Const DTXT_FIND_DIR_UP As String = "Up"
    Private Const DTXT_FIND_DIR_DOWN As String = "Down"
#End Region

#Region "New"
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
#End Region

    Private Sub FFind_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mDictionary = FMain.Dictionary
        mSetup = FMain.Setup
        ' Each caption is looked up by key, and the constant is passed as the text to fall back
        ' on.
        Me.Text = mDictionary.GetText("TXT_FIND_FNAME", DTXT_FIND_FNAME)
        Me.checkboxWholeWords.Text = mDictionary.GetText("TXT_FIND_WHOLEWORDS", DTXT_FIND_WHOLEWORDS)
        Me.checkboxUppercase.Text = mDictionary.GetText("TXT_FIND_UPPERCASE", DTXT_FIND_UPPERCASE)
        Me.GroupBox1.Text = mDictionary.GetText("TXT_FIND_DIRECTION", DTXT_FIND_DIRECTION)
        Me.rbtnUp.Text = mDictionary.GetText("TXT_FIND_DIR_UP", DTXT_FIND_DIR_UP)
        Me.rbtnDown.Text = mDictionary.GetText("TXT_FIND_DIR_DOWN", DTXT_FIND_DIR_DOWN)
        'Set values
        Me.checkboxWholeWords.Checked = mSetup.WholeWords
        Me.checkboxUppercase.Checked = mSetup.UppercaseWord
        ' Only the Up button is set from the setup; Down is not set by this code.
        Me.rbtnUp.Checked = mSetup.UpDirection
        ' Seeding the fields here lets a cancelled dialog still report the setup's current
        ' options.
        mWholeWords = mSetup.WholeWords
        mUppercaseWord = mSetup.UppercaseWord
        mUpDirection = mSetup.UpDirection
    End Sub

#Region "Exported properties"
    Public ReadOnly Property WholeWords() As Boolean
        Get
            Return mWholeWords
        End Get
    End Property
    Public ReadOnly Property UppercaseWord() As Boolean
        Get
            Return mUppercaseWord
        End Get
    End Property
    Public ReadOnly Property UpDirection() As Boolean
        Get
            Return mUpDirection
        End Get
    End Property
#End Region

#Region "Controls events"
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        mWholeWords = Me.checkboxWholeWords.Checked
        mUppercaseWord = Me.checkboxUppercase.Checked
        ' Direction is read from the Up button alone, so the result is up only when Up is checked
        ' and down otherwise.
        mUpDirection = Me.rbtnUp.Checked
        Me.Close()
    End Sub
#End Region

End Class

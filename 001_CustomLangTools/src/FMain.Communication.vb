' Handles the main form's startup, its localized captions and the exchange with a connected
' instrument over the port described by the stored Rs232 settings. Load builds the configuration,
' then the dictionary, then the window title and icons. btnNew_Click drives the main path:
' AskSave, ComOpen (which checks the firmware version), then GetSections, GetLang, GetCodepages,
' GetCustomLanguage and ReadTexts, and finally ComClose. Each instrument command is started,
' polled with Sleep(10) until Done, and judged by LastException.Number. Any failure clears the
' shared flag mComEnabled, so each later Get step that checks the flag exits at once, and the flag
' then decides TextsOk.
Imports Dallaza.Instruments
Imports Dallaza.Dictionary
Imports System.IO.Path
Imports Dallaza.Communication

Partial Public Class FMain
    Inherits System.Windows.Forms.Form

#Region " Controlli "

#End Region

#Region " Variabili Private "

    ''' <summary>
    ''' Set True only when ComOpen's setup check succeeds, and cleared by ComClose or by any failed
    ''' command in GetLang, GetNumTexts or GetSections.
    ''' </summary>
    Private mComEnabled As Boolean = False

    ''' <summary>
    ''' When True, ComOpen accepts whatever firmware answers instead of requiring it to match
    ''' StringVersion. btnNew_Click sets it and ComClose clears it, so it lasts for one connection.
    ''' </summary>
    Private mResetVersion As Boolean = False
    Private NumTexts As Integer = 0 'Numero di testi File Language
    Private TextsOk As Boolean = False ' indicates if texts were imported correctly from scale.
    Private NumSections As Integer = 0 'Numero di sezioni in file Language
    Private ChangeSectionEvent As Boolean = True
    Public DefaultLang As Integer = 0 ' save here the EN language if it exists, or always the first language index
    Private DefaultCodePage As String = "1252"
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Proprietà "

    ''' <summary>
    ''' These shared properties return the objects currently held in the shared fields, so other
    ''' forms can reach the dictionary, port and setup without an FMain instance. CommunicationPort
    ''' returns the port built by the most recent ComOpen.
    ''' </summary>
    <CLSCompliant(False)> Public Shared ReadOnly Property Dictionary() As Dictionary
        Get
            Return mDictionary
        End Get
    End Property

    <CLSCompliant(False)> Public Shared ReadOnly Property CommunicationPort() As SerialPort
        Get
            Return m_SC
        End Get
    End Property

    <CLSCompliant(False)> Public Shared ReadOnly Property Setup() As Configuration
        Get
            Return mConfig
        End Get
    End Property

#End Region

#Region " Gestione Form "

    Private Sub FMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' The configuration must be deserialized before LoadLanguage, because the dictionary path
        ' and flag icon both come from mConfig.Language.
        Dallaza.Product.LoadProduct()

        mConfig = Configuration.DeSerializeConfiguration()

        LoadLanguage()

        Dim version As System.Version
        ' The zero prefixes pad each part so that Strings.Right cuts a fixed width. For version
        ' 1.2.3 the builders hold "01", "002" and "003", and the title gains " 1.02.03". Only the
        ' last digit of Major is kept, so 12 shows as 2.
        Dim sNumber As New System.Text.StringBuilder("0")
        Dim sRelease As New System.Text.StringBuilder("00")
        Dim sBugRelease As New System.Text.StringBuilder("00")

        version = New System.Version(Application.ProductVersion)

        sNumber.Append(version.Major.ToString)
        sRelease.Append(version.Minor.ToString)
        sBugRelease.Append(version.Build.ToString)
        Me.Text = Me.Text & Chr(32) & Strings.Right(sNumber.ToString, 1) & "." & Strings.Right(sRelease.ToString, 2) & "." & Strings.Right(sBugRelease.ToString, 2)

        StatusBar1.Text = mDictionary.GetText("TXT_COMMUNICATION_DISABLED", DTXT_COMMUNICATION_DISABLED)

        pctSerialPortState.Text = ""
        ' Index 3 is the same image ComClose sets. ComOpen sets index 0 on success and index 2
        ' while retrying.
        pctSerialPortState.Image = ImageList1.Images(3)

        ' search for new save command line option
        If Not My.Application.CommandLineArgs Is Nothing Then
            ' Each argument is compared whole against "-SAVERES", and only that switch shows
            ' btnSaveRes.
            If My.Application.CommandLineArgs.Count > 0 Then
                Dim s As String
                For Each s In My.Application.CommandLineArgs
                    Select Case s
                        Case "-SAVERES"
                            btnSaveRes.Visible = True
                    End Select
                Next
            End If
        End If
    End Sub

    Private Sub LoadLanguage()

        ' Loads Language\<name>.ini under the startup folder. Every GetText call below passes a
        ' key together with a second default text.
        mDictionary = New Dictionary(Application.StartupPath & "\Language\" & mConfig.Language & ".ini", mConfig.Language)

        LoadLanguageIcon()

        btnExit.ToolTipText = mDictionary.GetText("TXT_TOOLTIP_EXIT", DTXT_TOOLTIP_EXIT)
        btnNew.ToolTipText = mDictionary.GetText("TXT_TOOLTIP_NEW", DTXT_TOOLTIP_NEW)
        btnLanguage.ToolTipText = mDictionary.GetText("TXT_TOOLTIP_LANGUAGE", DTXT_TOOLTIP_LANGUAGE)
        btnOpen.ToolTipText = mDictionary.GetText("TXT_TOOLTIP_OPEN", DTXT_TOOLTIP_OPEN)
        btnAbout.ToolTipText = mDictionary.GetText("TXT_TOOLTIP_ABOUT", DTXT_TOOLTIP_ABOUT)
        btnSave.ToolTipText = mDictionary.GetText("TXT_TOOLTIP_SAVE", DTXT_TOOLTIP_SAVE)
        btnSaveAs.ToolTipText = mDictionary.GetText("TXT_TOOLTIP_SAVE_AS", DTXT_TOOLTIP_SAVE_AS)
        btnFind.ToolTipText = mDictionary.GetText("TXT_TOOLTIP_FIND", "Find")
        btnSerialPortConfiguration.ToolTipText = mDictionary.GetText("TXT_TOOLTIP_COMMUNICATION", DTXT_TOOLTIP_COMMUNICATION)
        GroupBox1.Text = mDictionary.GetText("TXT_GROUPBOX1", DTXT_GROUPBOX1)
        GroupBox2.Text = mDictionary.GetText("TXT_GROUPBOX2", DTXT_GROUPBOX2)
        btnReadTexts.Text = mDictionary.GetText("TXT_GET_TEXTS_BUTTON", DTXT_GET_TEXTS_BUTTON)
        btnCpySrcLang.Text = mDictionary.GetText("TXT_COPY_BUTTON", DTXT_COPY_BUTTON)
        btnCpyAllSrcLang.Text = mDictionary.GetText("TXT_COPY_ALL_BUTTON", DTXT_COPY_ALL_BUTTON)
        btnSearchSrcLang.Text = mDictionary.GetText("TXT_FIND_BUTTON", "Find")
        btnVerify.Text = mDictionary.GetText("TXT_VERIFY_BUTTON", DTXT_VERIFY_BUTTON)
        btnImport.Text = mDictionary.GetText("TXT_IMPORT_BUTTON", DTXT_IMPORT_BUTTON)
        btnExport.Text = mDictionary.GetText("TXT_EXPORT_BUTTON", DTXT_EXPORT_BUTTON)
        btnReplace.Text = mDictionary.GetText("TXT_REPLACE_BUTTON", DTXT_REPLACE_BUTTON)
        btnGoTo.Text = mDictionary.GetText("TXT_GOTO_BUTTON", DTXT_GOTO_BUTTON)
        btnRemove.Text = mDictionary.GetText("TXT_REMOVE_BUTTON", DTXT_REMOVE_BUTTON)
        btnGetCustomTexts.Text = mDictionary.GetText("TXT_GET_TEXTS_BUTTON", DTXT_GET_TEXTS_BUTTON)
        btnSendCustomTexts.Text = mDictionary.GetText("TXT_SEND_TEXTS_BUTTON", DTXT_SEND_TEXTS_BUTTON)
        btnSearchCustomLang.Text = mDictionary.GetText("TXT_FIND_BUTTON", "Find")
        lblCustomLangLabel.Text = mDictionary.GetText("TXT_LABEL_LBL", DTXT_LABEL_LBL)
        lblCustomLangDescr.Text = mDictionary.GetText("TXT_DESCRIPTION_LBL", DTXT_DESCRIPTION_LBL)
        lblCodePage.Text = mDictionary.GetText("TXT_CODEPAGE_LBL", DTXT_CODEPAGE_LBL)

        lblMaxLenght.Text = ""
        lblSearchSrcLang.Text = ""
        lblSearchCustomLang.Text = ""
        rbtnBoth.Text = mDictionary.GetText("TXT_BOTH_RADIOBUTTON", DTXT_BOTH_RADIOBUTTON)
        Dim Template As String
        ' The errors and warnings captions are format templates. Their {0} is filled with "0"
        ' because no texts have been checked yet.
        Template = mDictionary.GetText("TXT_ERRORS_RADIOBUTTON", DTXT_ERRORS_RADIOBUTTON)
        Dim FormattedText As String
        FormattedText = String.Format(Template, "0")
        rbtnErrors.Text = FormattedText
        Template = mDictionary.GetText("TXT_WARNINGS_RADIOBUTTON", DTXT_WARNINGS_RADIOBUTTON)
        FormattedText = String.Format(Template, "0")
        rbtnWarnings.Text = FormattedText

    End Sub

    ''' <summary>
    ''' Maps the configured language name to a flag image. Names not listed, including a misspelt
    ''' one, get the England flag.
    ''' </summary>
    Public Sub LoadLanguageIcon()

        Dim Img As Image

        Select Case mConfig.Language
            Case "English"

                Img = ImageListFlags.Images.Item(FLAG.ENGLAND)

            Case "Italiano"

                Img = ImageListFlags.Images.Item(FLAG.ITALY)

            Case "Deutsch"

                Img = ImageListFlags.Images.Item(FLAG.GERMANY)

            Case "Español"

                Img = ImageListFlags.Images.Item(FLAG.SPAIN)

            Case "Français"

                Img = ImageListFlags.Images.Item(FLAG.FRANCE)

            Case Else

                Img = ImageListFlags.Images.Item(FLAG.ENGLAND)

        End Select

        btnLanguage.Image = Img

    End Sub

#End Region

#Region " Gestione Comunicazione "

    ''' <summary>
    ''' Opens the port and reads the firmware version, allowing three retries after an empty answer,
    ''' so at most four reads. When a version answers, Tentativi returns to 0 and the outer loop
    ''' runs no more. It returns True with the port still open only after CommCommandVers succeeds,
    ''' and that command is itself tried at most four times. Every other path ends in ComClose and
    ''' returns False, so a caller that gets True must call ComClose itself.
    ''' </summary>
    Private Function ComOpen() As Boolean

        Dim Tentativi As Integer = 0
        Dim Tentativi2 As Integer = 0
        Dim VersionNumeric As String
        Dim SetupCheck As CommCommandVers
        Dim Msg, FinalMsg As String

        Dim Port = Rs232.DeSerializePort()

        m_SC = New SerialPort(Port)

        m_SC.Open()

        If m_SC.IsOpen Then

            Do

                m_ver = New Version(False)

                m_ver.Retry = 1
                m_ver.Read(m_SC)

                If m_ver.Answer.Trim <> "" Then

                    Tentativi = 0

                    ' Builds the comparison key: the firmware name right-padded with spaces to
                    ' FirmwareNameLen, then release, sub-release and bug release run together. A
                    ' name already at or over that length is not padded. WriteFirmwareName later
                    ' splits this key at FirmwareNameLen.
                    VersionNumeric = m_ver.Firmware_Name

                    If m_ver.Firmware_Name.Length < FirmwareNameLen Then

                        VersionNumeric = VersionNumeric & New String(" "c, FirmwareNameLen - m_ver.Firmware_Name.Length)

                    End If

                    VersionNumeric = VersionNumeric & m_ver.Firmware_Release & m_ver.Firmware_SubRelease & m_ver.Firmware_BugRelease

                    ' The connection is accepted if a reset was requested, if no version is stored
                    ' yet, or if the same firmware answers. A different firmware triggers the
                    ' error branch instead, which offers to save, clears the page and forgets the
                    ' stored version.
                    If mResetVersion Or StringVersion = "" Or StringVersion = VersionNumeric Then
                        StatusBar1.Text = m_ver.Firmware_Name & " Ver:" & m_ver.Firmware_Release & "." & m_ver.Firmware_SubRelease & "." & m_ver.Firmware_BugRelease

                        Do

                            SetupCheck = New CommCommandVers(m_SC)

                            SetupCheck.Start()

                            ' Blocks the UI thread until the command sets Done. The same wait
                            ' appears after every command in this class.
                            Do While SetupCheck.Done = False
                                System.Threading.Thread.Sleep(10)
                            Loop

                            ' A LastException.Number of zero is treated as success, here and in
                            ' every Get routine.
                            If SetupCheck.LastException.Number = 0 Then

                                pctSerialPortState.Image = ImageList1.Images(0)

                                mComEnabled = True
                                StringVersion = VersionNumeric

                                ' Lets the new status icon paint before control returns to the
                                ' caller.
                                Application.DoEvents()

                                Return True

                            Else

                                If Tentativi2 < 3 Then

                                    Tentativi2 = Tentativi2 + 1

                                    pctSerialPortState.Image = ImageList1.Images(2)

                                Else

                                    Msg = mDictionary.GetText("TXT_SCALE_NO_SETUP", DTXT_SCALE_NO_SETUP)

                                    MessageBox.Show(Msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                                    ' Exit Do leaves only the inner loop. The outer loop then ends
                                    ' because Tentativi is 0, so the function falls through to
                                    ' ComClose and returns False.
                                    Exit Do

                                End If

                            End If

                            Application.DoEvents()

                        Loop While Tentativi2 <> 0

                    Else

                        MessageBox.Show(mDictionary.GetText("TXT_CHECK_VERSION_ERROR", DTXT_CHECK_VERSION_ERROR), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                        If TextsOk Then

                            If MessageBox.Show(mDictionary.GetText("TXT_CHECK_VERSION_ASK_SAVE", DTXT_CHECK_VERSION_ASK_SAVE), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                                SavePage()

                            End If

                        End If

                        InitNewPage()
                        StringVersion = ""

                    End If
                Else

                    If Tentativi < 3 Then

                        Tentativi = Tentativi + 1
                        StatusBar1.Text = mDictionary.GetText("TXT_SEARCH", DTXT_SEARCH)

                        pctSerialPortState.Image = ImageList1.Images(2)

                    Else

                        MessageBox.Show(mDictionary.GetText("TXT_ST_SCALE_NOT_CONNECTED", DTXT_SCALE_NO_CONNECTED), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                        Exit Do
                    End If
                End If

                Application.DoEvents()

            Loop While Tentativi <> 0

        Else

            ' Port 0 is reported with IPAddress and TCPPort, so it stands for the network
            ' connection. Any other value is shown as a COM port number.
            If m_SC.Port > 0 Then

                Msg = mDictionary.GetText("TXT_COM_OPEN_ERROR", DTXT_COM_OPEN_ERROR)
                FinalMsg = String.Format(Msg, m_SC.Port.ToString)

            Else

                Msg = mDictionary.GetText("TXT_CONNECTION_SERVER_ERROR", DTXT_CONNECTION_SERVER_ERROR)
                FinalMsg = String.Format(Msg, m_SC.IPAddress, m_SC.TCPPort.ToString)

            End If


            MessageBox.Show(FinalMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

        ComClose()

        Return False

    End Function

    ''' <summary>
    ''' Clears both connection flags. The status bar then shows the remembered firmware if
    ''' StringVersion is set, or the disabled text if it is empty.
    ''' </summary>
    Private Sub ComClose()
        m_SC.Close()

        mComEnabled = False
        mResetVersion = False

        If StringVersion = "" Then

            StatusBar1.Text = mDictionary.GetText("TXT_COMMUNICATION_DISABLED", DTXT_COMMUNICATION_DISABLED)

        Else

            WriteFirmwareName()

        End If

        pctSerialPortState.Image = ImageList1.Images(3)

    End Sub

    Private Sub WriteFirmwareName()

        Dim TempName As String
        ' Reverses the key built in ComOpen. With a version part of "010203", the name is the
        ' trimmed prefix, and the two Inserts turn the part into "01.02.03". This holds only if
        ' each number has two characters.
        TempName = StringVersion.Remove(FirmwareNameLen, StringVersion.Length - FirmwareNameLen).Trim

        TempName = TempName & " Ver:" & StringVersion.Substring(FirmwareNameLen).Insert(2, ".").Insert(5, ".")

        StatusBar1.Text = TempName

    End Sub

    ''' <summary>
    ''' Returns True when the caller may go on. CBool(-1) is True, so there is no prompt when
    ''' TextsOk is False, and Yes (after saving) or No also continue. Only Cancel sets 0 and returns
    ''' False.
    ''' </summary>
    Private Function AskSave() As Boolean

        Dim Answer As Integer = -1

        If TextsOk Then

            Dim Result As Integer = MessageBox.Show(mDictionary.GetText("TXT_ASK_SAVE", DTXT_ASK_SAVE), Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

            If Result = DialogResult.Cancel Then
                Answer = 0
            ElseIf Result = DialogResult.Yes Then
                SavePage()
            End If

        End If

        Return CBool(Answer)

    End Function

#End Region

#Region " Gestione Pulsanti ToolStrip1"

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExit.Click

        Me.Close()

    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNew.Click

        Dim AnswerSave As Boolean

        AnswerSave = AskSave()
        If AnswerSave Then

            ' Lets ComOpen accept any firmware, which then becomes the stored version for later
            ' checks.
            mResetVersion = True
            If ComOpen() Then

                InitNewPage()

                ' Sections come first, then languages, code pages, the custom language and texts.
                ' If any step clears mComEnabled, the steps after it are skipped, and the flag
                ' then sets TextsOk and chooses the success or error message.
                GetSections()
                GetLang()
                GetCodepages()
                GetCustomLanguage()

                ReadTexts(MODELANG.ENGLISH)
                ReadTexts(MODELANG.CUSTOM)

                TextsOk = mComEnabled
                If mComEnabled Then

                    MessageBox.Show(mDictionary.GetText("TXT_RXALL_SUCCESSFULLY", DTXT_RXALL_SUCCESSFULLY), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

                    EnableGroupBox()

                Else
                    MessageBox.Show(mDictionary.GetText("TXT_COMMUNICATION_ERR", DTXT_COMMUNICATION_ERR), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                    ClearAll()

                End If

                ' Closes the port on both the success and the failure branch, since ComOpen left
                ' it open.
                ComClose()

            End If

        End If

    End Sub

    Private Sub btnFind_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFind.Click

        Dim Search As New FFind

        Search.ShowDialog(Me)

        ' The search options are copied back and saved however the dialog was closed.
        mConfig.WholeWords = Search.WholeWords
        mConfig.UppercaseWord = Search.UppercaseWord
        mConfig.UpDirection = Search.UpDirection
        mConfig.SerializeConfiguration()

    End Sub

    Private Sub btnLanguage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLanguage.Click

        Dim SelectLang As New FLanguage

        SelectLang.ShowDialog(Me)

        If mConfig.Language <> SelectLang.Language Then

            If MessageBox.Show(mDictionary.GetText("TXT_ASK_RESTART", DTXT_ASK_RESTART), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                ' The new language is saved before Application.Restart, so the restarted instance
                ' loads it in FMain_Load.
                mConfig.Language = SelectLang.Language

                mConfig.SerializeConfiguration()

                Application.Restart()

                Me.Close()

            End If

        End If

    End Sub

    Private Sub SerialPortConfiguration_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSerialPortConfiguration.Click

        Dim TempCom As SerialPort

        ' Port settings can be changed only while no connection is active. The settings are
        ' deserialized again after PortConfiguration.Config returns.
        If mComEnabled = False Then

            Dim Port = Rs232.DeSerializePort()

            ' per vedere se lo strumento è collegato mi serve ad impostare l'icona sulla barra
            TempCom = New SerialPort(Port)

            Port = Rs232.DeSerializePort()

            ' per fare l'analisi
            Dim PortConfiguration As New SerialPort(Port)

            PortConfiguration.Config(mDictionary)

            Port = Rs232.DeSerializePort()
            TempCom = New SerialPort(Port)

        End If

    End Sub

    Private Sub btnAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAbout.Click
        Dim info As New FInfo

        info.Apri(False)

    End Sub

    Private Sub ClearAll()

        cmbSections.Items.Clear()

        cmbLanguages.Items.Clear()
        ListBox1.Items.Clear()
        txtSrcLangText.Text = ""
        txtSearchSrcLang.Text = ""
        lblSearchSrcLang.Text = ""

        txtCustomLangLbl.Text = ""
        txtCustomLangDescr.Text = ""
        cmbCodepages.Items.Clear()
        ListBox2.Items.Clear()
        txtCustomLangText.Text = ""
        lblMaxLenght.Text = ""
        txtSearchCustomLang.Text = ""
        lblSearchCustomLang.Text = ""

    End Sub

    Private Sub EnableGroupBox()

        GroupBox1.Enabled = True
        GroupBox2.Enabled = True

    End Sub

    Private Sub DisableGroupBox()

        GroupBox1.Enabled = False
        GroupBox2.Enabled = False

    End Sub

    ''' <summary>
    ''' The read and send buttons take value, and btnVerify always takes the opposite state.
    ''' </summary>
    Private Sub SetButtons(ByVal value As Boolean)

        btnReadTexts.Enabled = value
        btnGetCustomTexts.Enabled = value
        btnSendCustomTexts.Enabled = value
        btnVerify.Enabled = Not value

    End Sub

    ''' <summary>
    ''' Resets the page to an empty, disabled state with no texts loaded. ComOpen also calls it
    ''' after a firmware mismatch.
    ''' </summary>
    Private Sub InitNewPage()

        DisableGroupBox()

        ClearAll()
        SetButtons(True)
        NumTexts = 0
        ResetTextError()
        TextsOk = False

    End Sub

    Private Sub GetLang()

        If mComEnabled = False Then Exit Sub

        Dim ComLang As New CommCommandGetLang(m_SC)

        If m_SC.Port232.Port = 0 Then
            ComLang.Start(5000)
        Else
            ComLang.Start(500)
        End If

        Do While ComLang.Done = False
            System.Threading.Thread.Sleep(10)
        Loop

        If ComLang.LastException.Number = 0 Then

            Dim SplitLang, SplitResult As String()
            Dim i As Integer

            ' The answer is split on ';', and the part before the first ';' is skipped. Each later
            ' entry is "code,name,codepage", so "h;EN,English,1252;IT,Italiano,1252" fills two
            ' combo items, and Codepages gets indices 0 and 1, aligned with the combo items.
            SplitLang = ComLang.Languages.Split(";"c)

            ReDim Codepages(SplitLang.Length - 2)
            ' Without an "EN" entry the first language is the default.
            DefaultLang = 0

            For i = 1 To SplitLang.Length - 1
                SplitResult = SplitLang(i).Split(","c)
                cmbLanguages.Items.Add(SplitResult(1))
                Codepages(i - 1) = CType(Val(SplitResult(2)), Integer)
                ' With several "EN" entries the last one wins. With none, DefaultCodePage keeps
                ' its previous value.
                If SplitResult(0) = "EN" Then
                    DefaultLang = i - 1
                    DefaultCodePage = SplitResult(2)
                End If

            Next

            cmbLanguages.SelectedIndex = DefaultLang

            NumTexts = ComLang.NumTexts
            ResetTextError()


            ' The progress bar gets one step per text reported by the instrument.
            ToolStripProgressBar1.Maximum = NumTexts

        Else

            mComEnabled = False

        End If

    End Sub

    ''' <summary>
    ''' Sends the same language command as GetLang but keeps only the text count and progress
    ''' maximum, leaving the combo and code pages as they are.
    ''' </summary>
    Private Sub GetNumTexts()

        If mComEnabled = False Then Exit Sub

        Dim ComLang As New CommCommandGetLang(m_SC)

        If m_SC.Port232.Port = 0 Then
            ComLang.Start(5000)
        Else
            ComLang.Start(500)
        End If

        Do While ComLang.Done = False
            System.Threading.Thread.Sleep(10)
        Loop

        If ComLang.LastException.Number = 0 Then

            NumTexts = ComLang.NumTexts
            ToolStripProgressBar1.Maximum = NumTexts

        Else

            mComEnabled = False

        End If

    End Sub

    ''' <summary>
    ''' Works in two stages: first the number of sections, then one command per section index. Each
    ''' answer is "name,startIndex". SectionStartText(I) keeps the first text index of the section
    ''' shown at combo position I. A failure partway leaves the entries read so far and clears
    ''' mComEnabled.
    ''' </summary>
    Private Sub GetSections()

        If mComEnabled = False Then Exit Sub

        Dim ComNumSect As New CommCommandNumTextSections(m_SC)

        If m_SC.Port232.Port = 0 Then
            ComNumSect.Start(5000)
        Else
            ComNumSect.Start(500)
        End If

        Do While ComNumSect.Done = False
            System.Threading.Thread.Sleep(10)
        Loop

        If ComNumSect.LastException.Number = 0 Then

            Dim I As Integer
            Dim SplitSect As String()

            NumSections = ComNumSect.NumSections

            ' A count of zero makes an empty array, and the loop below does not run.
            ReDim SectionStartText(NumSections - 1)

            For I = 0 To NumSections - 1

                Dim ComSection As New CommCommandTextSection(m_SC, I)

                If m_SC.Port232.Port = 0 Then
                    ComSection.Start(5000)
                Else
                    ComSection.Start(500)
                End If


                Do While ComSection.Done = False
                    System.Threading.Thread.Sleep(10)
                Loop

                If ComSection.LastException.Number = 0 Then

                    SplitSect = ComSection.Section.Split(","c)
                    cmbSections.Items.Add(SplitSect(0))
                    ' Selects the first section again after every item is added, so index 0 stays
                    ' selected once loading ends.
                    cmbSections.SelectedIndex = 0
                    SectionStartText(I) = CType(Val(SplitSect(1)), Integer)

                Else

                    mComEnabled = False
                    Exit For

                End If

            Next I

        Else

            mComEnabled = False

        End If

    End Sub

#End Region

End Class

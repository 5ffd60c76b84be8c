' Reads a device's built-in language texts and its custom-language texts over a serial or modem
' link, lets the user edit the custom texts beside the source texts, checks them and writes them
' back. Every device step builds a command object, starts it with a timeout, polls Done with short
' sleeps and then checks LastException.Number. Any failure clears mComEnabled, and each device
' method returns at once when it is False, so the first error ends the whole chain. ListBox1
' (source) and ListBox2 (custom) are paired index by index. TextError gives each index a status,
' which drives the warning labels and the error summary.
Imports Dallaza.Dictionary

Imports Dallaza.Communication

Partial Public Class FMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when the device rejects a CUSTOM selection with error number 3, which
    ''' ReadTexts treats as an empty custom slot. Every other path returns False, whether it
    ''' succeeded or failed, so callers must use mComEnabled to detect failure. Each attempt that
    ''' fails uses up one of three tries. After the third failure mComEnabled is cleared.
    ''' </summary>
    Private Function SetLanguage(ByVal value As Integer) As Boolean
        If Not mComEnabled Then Return False
        System.Threading.Thread.Sleep(500)
        Dim trycnt As Integer = 3
        While trycnt > 0
            Dim langIndex As Integer
            ' langIndex is worked out again on each try. ENGLISH, RESET and any unknown value all
            ' map to DefaultLang, and the RESET branch below does not use it at all.
            Select Case value
                Case MODELANG.ENGLISH
                    langIndex = DefaultLang
                Case MODELANG.COMBO
                    langIndex = cmbLanguages.SelectedIndex
                Case MODELANG.CUSTOM
                    ' CUSTOM selects the slot one past the last entry of cmbLanguages. With 5
                    ' built-in languages (indexes 0 to 4), index 5 is the custom language.
                    langIndex = cmbLanguages.Items.Count
                Case MODELANG.RESET
                    langIndex = DefaultLang
                Case Else
                    langIndex = DefaultLang
            End Select
            If value = MODELANG.RESET Then
                Dim cmd As New CommCommandResetLang(m_SC)

                '<= Send command to G250 (RS232 or Modem) step 1
                If m_SC.Port232.Port = 0 Then
                    cmd.Start(5000)
                Else
                    cmd.Start(5000)
                End If

                '<= Receive answer from G250 step 2
                While Not cmd.Done
                    System.Threading.Thread.Sleep(10)
                End While

                If cmd.LastException.Number <> 0 Then
                    trycnt -= 1
                    If trycnt = 0 Then
                        mComEnabled = False
                    End If
                Else
                    ' Setting trycnt to 0 is how success leaves the retry loop, and it ends at the
                    ' final Return False.
                    trycnt = 0
                End If
            Else
                Dim cmd As New CommCommandSetLang(m_SC, langIndex)

                '<= Send command to G250 (RS232 or Modem) step 1
                If m_SC.Port232.Port = 0 Then
                    cmd.Start(5000)
                Else
                    cmd.Start(5000)
                End If

                '<= Receive answer from G250 step 2
                While Not cmd.Done
                    System.Threading.Thread.Sleep(10)
                End While

                If cmd.LastException.Number <> 0 Then
                    ' Error 3 on a CUSTOM request returns at once. It uses up no try and leaves
                    ' mComEnabled set, so ReadTexts goes on and fills the custom list with blanks.
                    If cmd.LastException.Number = 3 AndAlso value = MODELANG.CUSTOM Then Return True
                    trycnt -= 1
                    If trycnt = 0 Then
                        mComEnabled = False
                    End If
                Else
                    trycnt = 0
                End If
            End If
        End While

        Return False
    End Function
    Private Sub ResetTextError()
        If NumTexts > 0 Then
            ' A new Integer array holds NumTexts zeros, so any earlier statuses are dropped. When
            ' NumTexts is 0 the previous array is kept as it is.
            TextError = New Integer(NumTexts - 1) {}
        End If
        SetErrorsGroupBox()
        lblWarningImg.Visible = False
        lblWarningText.Visible = False
    End Sub
    ''' <summary>
    ''' Fills ListBox2 (CUSTOM) or ListBox1 (any other mode) with NumTexts texts, read one at a time
    ''' and converted from the device code page. In CUSTOM mode each index also gets a TextError
    ''' status by comparing it with ListBox1. ListBox1 must therefore already hold NumTexts items,
    ''' because it is indexed directly.
    ''' </summary>
    Private Sub ReadTexts(ByVal value As Integer)
        ' The language is switched on the device before any text is read. The result is True only
        ' for an empty custom slot, and then no read commands are sent.
        Dim CustomSlotEmpty As Boolean = SetLanguage(value)
        If Not mComEnabled Then Exit Sub

        Dim index As Integer = 0
        Dim rdCodePage As Integer = 1252
        ToolStripProgressBar1.Value = 0
        If value = MODELANG.CUSTOM Then
            StatusBar2.Text = mDictionary.GetText("TXT_CUSTOMLANG_TEXTS_RECEIVING", DTXT_CUSTOMLANG_TEXTS_RECEIVING)
            ListBox2.Items.Clear()
            ' The code page is the numeric prefix, CodepageLen characters long, of the selected
            ' combo item, which GetCodepages builds as "<codepage> (<name>)". A code page must be
            ' selected, or SelectedIndex is -1 and the item lookup fails.
            rdCodePage = Val(cmbCodepages.Items.Item(cmbCodepages.SelectedIndex).ToString.Substring(0, CodepageLen))
            ResetTextError()
        Else
            StatusBar2.Text = mDictionary.GetText("TXT_SRCLANG_TEXTS_RECEIVING", DTXT_SRCLANG_TEXTS_RECEIVING)
            ListBox1.Items.Clear()
            ' Source texts use the code page stored in Codepages at the position selected in
            ' cmbLanguages.
            rdCodePage = Codepages(cmbLanguages.SelectedIndex)
        End If
        System.Threading.Thread.Sleep(500)
        While index < NumTexts
            If CustomSlotEmpty Then
                ListBox2.Items.Add("")
                ' With an empty slot, every non-blank source text becomes a warning, because its
                ' translation is missing. Blank source texts count as OK.
                If RTrim(ListBox1.Items.Item(index)) <> "" Then
                    TextError(index) = TEXTSTAT.WRN
                Else
                    TextError(index) = TEXTSTAT.OK
                End If
            Else
                '<= Send command to G250 (RS232 or Modem) step 1
                Dim cmd As New CommCommandReadTexts(m_SC, index, 1)
                cmd.CheckErr = False
                ' The timeout depends on Port232.Port: 5000 ms when it is 0, and 500 ms for each
                ' single-text read otherwise.
                If m_SC.Port232.Port = 0 Then
                    cmd.Start(5000)
                Else
                    cmd.Start(500)
                End If

                '<= Receive answer from G250 step 2
                While Not cmd.Done
                    System.Threading.Thread.Sleep(10)
                End While
                If cmd.LastException.Number = 0 Then
                    Dim txt As String = CText.CodePageToUnicode(cmd.Text, rdCodePage)
                    If value = MODELANG.CUSTOM Then
                        ListBox2.Items.Add(txt)
                        ' A warning is given only when the translation is blank after trimming and
                        ' the source is not. Both blank, or both filled, counts as OK.
                        If RTrim(txt) = "" AndAlso RTrim(ListBox1.Items.Item(index)) <> "" Then
                            TextError(index) = TEXTSTAT.WRN
                        Else
                            TextError(index) = TEXTSTAT.OK
                        End If
                    Else
                        ListBox1.Items.Add(txt)
                    End If
                Else
                    ' The first failed read stops the loop. The list is left shorter than
                    ' NumTexts, and the click handlers clear it when mComEnabled is False.
                    mComEnabled = False
                    Exit While
                End If
            End If
            index += 1
            ToolStripProgressBar1.Value += 1
            ' DoEvents repaints the progress bar and status text during the long loop. Other UI
            ' events can also run, which is why the callers disable the group boxes first.
            Application.DoEvents()
        End While
        SetErrorsGroupBox()

        ToolStripProgressBar1.Value = 0
        StatusBar2.Text = ""
        ' This switches the device language back. SetLanguage's own guard skips it if a read
        ' failure already cleared mComEnabled.
        SetLanguage(MODELANG.RESET)
    End Sub
    ''' <summary>
    ''' The device answers with comma-separated code page numbers. Each is added as "&lt;number&gt;
    ''' (&lt;name&gt;)", and other methods later parse the number back from the item's leading
    ''' characters or match it with FindString. Items are appended without clearing the combo first.
    ''' </summary>
    Private Sub GetCodepages()
        If Not mComEnabled Then Exit Sub
        Dim index As Integer = 0
        '<= Send command to G250 (RS232 or Modem) step 1
        Dim cmd As New CommCommandCodepage(m_SC)
        If m_SC.Port232.Port = 0 Then
            cmd.Start(5000)
        Else
            cmd.Start(500)
        End If

        '<= Receive answer from G250 step 2
        While Not cmd.Done
            System.Threading.Thread.Sleep(10)
        End While
        If cmd.LastException.Number = 0 Then
            Dim aCodepages() As String = cmd.CodePages.Split(","c)
            For index = 0 To aCodepages.Length - 1
                Dim item As String = aCodepages(index) & _
                    " (" & CodePageStruct.Text(Val(aCodepages(index))) & ")"
                cmbCodepages.Items.Add(item)
            Next
        Else
            mComEnabled = False
        End If
    End Sub
    ''' <summary>
    ''' The reply is split on commas into label, description and code page, in that order. The first
    ''' two are trimmed into the text boxes, and the third selects the code page that
    ''' ReadTexts(CUSTOM) later uses.
    ''' </summary>
    Private Sub GetCustomLanguage()
        If Not mComEnabled Then Exit Sub

        '<= Send command to G250 (RS232 or Modem) step 1
        Dim cmd As New CommCommandGetCustomLang(m_SC)
        If m_SC.Port232.Port = 0 Then
            cmd.Start(5000)
        Else
            cmd.Start(500)
        End If

        '<= Receive answer from G250 step 2
        While Not cmd.Done
            System.Threading.Thread.Sleep(10)
        End While
        If cmd.LastException.Number = 0 Then
            Dim aGetCustomLanguage() As String = cmd.GetCustomLang.Split(","c)
            txtCustomLangLbl.Text = RTrim(aGetCustomLanguage(0))
            txtCustomLangDescr.Text = RTrim(aGetCustomLanguage(1))

            ' FindString matches the start of an item without regard to case, so a code page field
            ' such as "1252" selects the "1252 (...)" item. When nothing matches, DefaultCodePage
            ' is searched instead.
            Dim pos As Integer = cmbCodepages.FindString(aGetCustomLanguage(2))
            If pos >= 0 Then
                cmbCodepages.SelectedIndex = pos
            Else
                cmbCodepages.SelectedIndex = cmbCodepages.FindString(DefaultCodePage)
            End If
        Else
            mComEnabled = False
        End If
    End Sub
    ''' <summary>
    ''' Sends the custom label, description and code page. Label and description are padded on the
    ''' right with spaces to LabelLen and DescriptionLen. For example, a 3-character label gets
    ''' LabelLen - 3 spaces. Longer values are sent unchanged.
    ''' </summary>
    Private Sub SetCustomLanguage()
        If Not mComEnabled Then Exit Sub

        Dim codepage As Integer
        Dim newlbl As String = txtCustomLangLbl.Text
        Dim newdescr As String = txtCustomLangDescr.Text
        codepage = Val(cmbCodepages.Items.Item(cmbCodepages.SelectedIndex).ToString.Substring(0, CodepageLen))

        '<= build strings corresponding to G700 response
        If newlbl.Length < LabelLen Then
            newlbl += New String(" "c, LabelLen - newlbl.Length)
        End If
        If newdescr.Length < DescriptionLen Then
            newdescr += New String(" "c, DescriptionLen - newdescr.Length)
        End If

        '<= Send command to G250 (RS232 or Modem) step 1
        Dim cmd As New CommCommandSetCustomLang(m_SC, newlbl, newdescr, codepage)
        If m_SC.Port232.Port = 0 Then
            cmd.Start(5000)
        Else
            cmd.Start(500)
        End If

        '<= Receive answer from G250 step 2
        While Not cmd.Done
            System.Threading.Thread.Sleep(10)
        End While
        If cmd.LastException.Number <> 0 Then
            mComEnabled = False
        End If
    End Sub
    ''' <summary>
    ''' Checks the custom language before it is sent (send True) or verified (send False), and
    ''' returns whether the user may go on. The label and description must not be blank.
    ''' Confirmation prompts appear only when send is True. Then each text is marked ERR if it is
    ''' longer than its source or its placeholders differ from the source's.
    ''' </summary>
    Private Function CheckCustomLanguage(Optional ByVal send As Boolean = True) As Boolean
        Dim isValid As Boolean = True
        If txtCustomLangLbl.Text.Trim = "" Or txtCustomLangDescr.Text.Trim = "" Then
            MessageBox.Show(mDictionary.GetText("TXT_CUSTOMLANG_DESCR_ERROR", DTXT_CUSTOMLANG_DESCR_ERROR), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            isValid = False
        Else
            ' When CheckTexts(TEXTSTAT.OK) is False, the user is asked whether to send anyway.
            ' Otherwise the user is asked to confirm an ordinary send. Answering No to either
            ' prompt cancels.
            If Not CheckTexts(TEXTSTAT.OK) Then
                If send Then
                    If MessageBox.Show(mDictionary.GetText("TXT_CUSTOMLANG_WARNING", DTXT_CUSTOMLANG_WARNING), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                        isValid = False
                    End If
                End If
            Else
                If send Then
                    If MessageBox.Show(mDictionary.GetText("TXT_CUSTOMLANG_ASK_SEND", DTXT_CUSTOMLANG_ASK_SEND), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        isValid = False
                    End If
                End If
            End If
            If isValid Then
                ' Both lists must hold NumTexts items here. The loop does not stop at the first
                ' bad text, so every offending index is marked ERR, but only the first one shows a
                ' message box.
                For n = 0 To NumTexts - 1
                    If ListBox2.Items(n).ToString.Length > ListBox1.Items(n).ToString.Length Or _
                        CheckString(ListBox2.Items(n).ToString, ListBox1.Items(n).ToString) <> "" Then
                        TextError(n) = TEXTSTAT.ERR
                        ' isValid is always True on entry to this loop, so it also serves as a
                        ' "first error not yet reported" flag.
                        If isValid Then
                            isValid = False
                            If send Then
                                MessageBox.Show(mDictionary.GetText("TXT_CUSTOMLANG_TEXTS_ERROR", DTXT_CUSTOMLANG_TEXTS_ERROR), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                            Else
                                MessageBox.Show(mDictionary.GetText("TXT_CUSTOMLANG_TEXTS_ERROR_ONLY", DTXT_CUSTOMLANG_TEXTS_ERROR_ONLY), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                            End If
                        End If
                    End If
                Next
                ' Statuses only move up to ERR here. Entries that were already ERR stay that way,
                ' even if the text is now fine.
                SetErrorsGroupBox()
            End If
        End If
        Return isValid
    End Function
    ''' <summary>
    ''' With init True this sends the start-translate command, and with False the stop-translate
    ''' command. Both use a 5000 ms timeout on either port. btnSendCustomTexts_Click puts the label
    ''' and text writes between the two. If an earlier step failed, the stop command is skipped by
    ''' the mComEnabled guard.
    ''' </summary>
    Private Sub SetCustomLangSend(ByVal init As Boolean)
        If Not mComEnabled Then Exit Sub

        If init Then
            Dim cmd As New CommCommandStartTranslate(m_SC)

            If m_SC.Port232.Port = 0 Then
                cmd.Start(5000)
            Else
                cmd.Start(5000)
            End If

            '<= Receive answer from G250 step 2
            While Not cmd.Done
                System.Threading.Thread.Sleep(10)
            End While

            If cmd.LastException.Number <> 0 Then
                mComEnabled = False
            End If
        Else
            Dim cmd As New CommCommandStopTranslate(m_SC)

            If m_SC.Port232.Port = 0 Then
                cmd.Start(5000)
            Else
                cmd.Start(5000)
            End If

            '<= Receive answer from G250 step 2
            While Not cmd.Done
                System.Threading.Thread.Sleep(10)
            End While

            If cmd.LastException.Number <> 0 Then
                mComEnabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes every custom text to the device in list order. Each write command carries only the
    ''' text and no index, so the order of ListBox2 is the order sent. The first failed write stops
    ''' the loop.
    ''' </summary>
    Private Sub CustomTexts()
        If Not mComEnabled Then Exit Sub
        Dim index As Integer = 0
        ToolStripProgressBar1.Value = 0
        StatusBar2.Text = mDictionary.GetText("TXT_CUSTOMLANG_TEXTS_TRANSMITTING", DTXT_CUSTOMLANG_TEXTS_TRANSMITTING)
        While index < NumTexts
            '<= Send command to G250 (RS232 or Modem) step 1
            Dim txt As String = CStr(ListBox2.Items.Item(index))
            Dim srclen As Integer = ListBox1.Items.Item(index).ToString.Length
            Dim codepage As Integer = Val(cmbCodepages.Text.Substring(0, CodepageLen))
            ' Short translations are padded with spaces to their source length. For example, "Off"
            ' against a 6-character source is sent as "Off" plus three spaces. Longer texts are
            ' not cut here, because CheckCustomLanguage rejects them before sending.
            If txt.Length < srclen Then
                txt += New String(" "c, srclen - txt.Length)
            End If
            ' The padded text is converted from Unicode to the selected code page before it is
            ' sent, which is the reverse of ReadTexts.
            Dim rec As String = CText.ToCodePage(txt, codepage)
            Dim cmd As New CommCommandWriteText(m_SC, rec)
            If m_SC.Port232.Port = 0 Then
                cmd.Start(5000)
            Else
                cmd.Start(500)
            End If

            '<= Receive answer from G250 step 2
            While Not cmd.Done
                System.Threading.Thread.Sleep(10)
            End While
            If cmd.LastException.Number <> 0 Then
                mComEnabled = False
                Exit While
            End If
            index += 1
            ToolStripProgressBar1.Value += 1
            System.Windows.Forms.Application.DoEvents()
        End While

        ToolStripProgressBar1.Value = 0
        StatusBar2.Text = ""
    End Sub
    ''' <summary>
    ''' Loads the source language chosen in cmbLanguages into ListBox1, and sets TextsOk to whether
    ''' the transfer succeeded. On failure the partly filled list is cleared and the custom-text
    ''' group is disabled. ComClose runs whenever ComOpen succeeded.
    ''' </summary>
    Private Sub btnReadTexts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadTexts.Click
        If ComOpen() Then
            DisableGroupBox()
            ' Clearing ListBox2's selection also clears ListBox1's through
            ' ListBox2_SelectedIndexChanged, so neither list holds a selection while ListBox1 is
            ' refilled.
            ListBox2.SelectedIndex = -1
            ReadTexts(MODELANG.COMBO)
            TextsOk = mComEnabled
            If Not mComEnabled Then
                MessageBox.Show(mDictionary.GetText("TXT_COMMUNICATION_ERR", DTXT_COMMUNICATION_ERR), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ListBox1.Items.Clear()
                GroupBox2.Enabled = False
            Else
                MessageBox.Show(mDictionary.GetText("TXT_RXALL_SUCCESSFULLY", DTXT_RXALL_SUCCESSFULLY), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                ListBox2.TopIndex = ListBox1.TopIndex
                GroupBox2.Enabled = True
                btnVerify.Enabled = False
            End If
            GroupBox1.Enabled = True
            ComClose()
        End If
    End Sub
    ''' <summary>
    ''' Shows or hides the warning for one index. A status above OK shows a message: WRN uses image
    ''' 1. Any other raised status uses image 0, with a length message when the custom text is
    ''' longer than its source and the missing-format message otherwise. Passing -1 hides both
    ''' labels.
    ''' </summary>
    Private Sub TextErrorVis(ByVal index As Integer)
        Dim visible As Boolean = False
        If index >= 0 AndAlso TextError(index) > TEXTSTAT.OK Then
            If TextError(index) = TEXTSTAT.WRN Then
                lblWarningText.Text = mDictionary.GetText("TXT_WARNING_TRANSL", DTXT_WARNING_TRANSL)
                lblWarningImg.Image = ImageList3.Images(1)
            Else
                If ListBox2.Items.Item(index).ToString.Length > ListBox1.Items.Item(index).ToString.Length Then
                    lblWarningText.Text = mDictionary.GetText("TXT_WARNING_LEN", DTXT_WARNING_LEN)
                Else
                    lblWarningText.Text = mDictionary.GetText("TXT_WARNING_MISSING", DTXT_WARNING_MISSING)
                End If
                lblWarningImg.Image = ImageList3.Images(0)
            End If
            visible = True
        End If
        lblWarningImg.Visible = visible
        lblWarningText.Visible = visible
    End Sub
    ''' <summary>
    ''' Selects the last section whose start index is at or below index, scanning from the end, so
    ''' SectionStartText must rise in order. For example, with starts {0, 10, 25}, index 12 selects
    ''' section 1. ChangeSectionEvent is False only while this programmatic selection is made.
    ''' </summary>
    Private Sub TextSectionVis(ByVal index As Integer)
        Dim secidx As Integer = cmbSections.Items.Count - 1
        ChangeSectionEvent = False
        If index >= 0 Then
            While secidx >= 0
                If index >= SectionStartText(secidx) Then
                    cmbSections.SelectedIndex = secidx
                    Exit While
                End If
                secidx -= 1
            End While
        Else
            cmbSections.SelectedIndex = 0
        End If
        ChangeSectionEvent = True
    End Sub
    ''' <summary>
    ''' Shows the selected source text and limits the custom editor to its length. The limit is
    ''' shown in two digits, so a 7-character source gives "07". The selection is mirrored into
    ''' ListBox2 only when ListBox2 has items, or when clearing the selection.
    ''' </summary>
    Private Sub ListBox1SelIdxChanged()
        If ListBox1.SelectedIndex >= 0 Then
            txtSrcLangText.Text = CStr(ListBox1.Items(ListBox1.SelectedIndex))
            txtCustomLangText.MaxLength = txtSrcLangText.Text.Length
            Dim msg As String = mDictionary.GetText("TXT_MAX_LENGHT_LBL", DTXT_MAX_LENGHT_LBL)
            Dim text As String = String.Format(msg, Format(txtSrcLangText.Text.Length, "00"))
            lblMaxLenght.Text = text
        Else
            txtSrcLangText.Text = ""
            txtCustomLangText.MaxLength = 0
            lblMaxLenght.Text = ""
        End If
        If ListBox1.SelectedIndex = -1 Or _
            (ListBox1.SelectedIndex >= 0 AndAlso _
             ListBox2.Items.Count > 0) Then
            ' The two lists set each other's SelectedIndex. The echo stops because setting a
            ' ListBox to the index it already has raises no SelectedIndexChanged.
            ListBox2.SelectedIndex = ListBox1.SelectedIndex
        End If
        TextErrorVis(ListBox1.SelectedIndex)
        TextSectionVis(ListBox1.SelectedIndex)
    End Sub
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ListBox1SelIdxChanged()
    End Sub
    Private Sub ListBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.SelectedIndexChanged
        If ListBox2.SelectedIndex >= 0 Then
            ' Device texts are padded with trailing spaces, so they are trimmed before editing.
            ' The whole text is then selected so typing replaces it.
            txtCustomLangText.Text = RTrim(ListBox2.Items(ListBox2.SelectedIndex).ToString)
        Else
            txtCustomLangText.Text = ""
        End If
        txtCustomLangText.Focus()
        txtCustomLangText.SelectAll()
        ListBox1.SelectedIndex = ListBox2.SelectedIndex
    End Sub
    ''' <summary>
    ''' Reads the custom label, description and code page, then the custom texts. GetCustomLanguage
    ''' must come first, because ReadTexts(CUSTOM) reads the code page from the combo selection that
    ''' it sets. ListBox1 must already hold the source texts for the status comparison.
    ''' </summary>
    Private Sub btnGetCustomTexts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetCustomTexts.Click
        If ComOpen() Then
            DisableGroupBox()
            ListBox1.SelectedIndex = -1
            GetCustomLanguage()
            ReadTexts(MODELANG.CUSTOM)
            TextsOk = mComEnabled
            If Not mComEnabled Then
                MessageBox.Show(mDictionary.GetText("TXT_COMMUNICATION_ERR", DTXT_COMMUNICATION_ERR), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ListBox2.Items.Clear()
                btnSendCustomTexts.Enabled = False
            Else
                MessageBox.Show(mDictionary.GetText("TXT_RXALL_SUCCESSFULLY", DTXT_RXALL_SUCCESSFULLY), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                ListBox1.TopIndex = ListBox2.TopIndex
                btnSendCustomTexts.Enabled = True
            End If
            EnableGroupBox()
            ComClose()
        End If
    End Sub
    Private Sub btnSendCustomTexts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendCustomTexts.Click
        ' AndAlso means the port is opened only when validation passes. The four steps below then
        ' run in order, and each returns at once after a failure in an earlier one.
        If CheckCustomLanguage() AndAlso ComOpen() Then
            DisableGroupBox()
            SetCustomLangSend(True)
            SetCustomLanguage()
            CustomTexts()
            SetCustomLangSend(False)
            If Not mComEnabled Then
                MessageBox.Show(mDictionary.GetText("TXT_COMMUNICATION_ERR", DTXT_COMMUNICATION_ERR), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(mDictionary.GetText("TXT_TXALL_SUCCESSFULLY", DTXT_TXALL_SUCCESSFULLY), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            EnableGroupBox()
            ComClose()
        End If
    End Sub
    ''' <summary>
    ''' Returns the printf-style placeholders of a string in order, or Nothing when there are none.
    ''' A placeholder starts at % and ends at the first d, u, i, f, c, s or %. For example, "T=%5.1f
    ''' %s" gives {"%5.1f","%s"} and "100%%" gives {"%%"}. Other letters do not end one, so "%x
    ''' items" gives {"%x i"}, and a trailing "50%" gives {"%"}.
    ''' </summary>
    Private Function GetStringCmp(ByVal StringData As String) As String()
        Dim inPlaceholder As Boolean = False
        Dim strData() As Char = StringData.ToCharArray()
        Dim index As Integer
        Dim cindex As Integer = 0
        Dim strarray() As String = Nothing
        For index = 0 To strData.Length - 1
            If Not inPlaceholder Then
                If CStr(strData(index)) = "%" Then
                    If cindex = 0 Then
                        ' A ReDim with no Preserve is used only for the first placeholder. Later
                        ' ones grow the array while keeping the earlier entries.
                        ReDim strarray(cindex)
                    Else
                        ReDim Preserve strarray(cindex)
                    End If
                    strarray(cindex) = CStr(strData(index))
                    inPlaceholder = True
                End If
            Else
                Dim cm As Char = strData(index)
                If Not strarray Is Nothing Then
                    If cindex < strarray.Length Then
                        strarray(cindex) &= cm
                        If cm = "d" Or _
                            cm = "u" Or _
                            cm = "i" Or _
                            cm = "f" Or _
                            cm = "c" Or _
                            cm = "s" Or _
                            cm = "%" Then
                            inPlaceholder = False
                            cindex += 1
                        End If
                    End If
                End If
            End If
        Next
        Return strarray
    End Function
    ''' <summary>
    ''' Returns "" when translation carries the same placeholders as source, in the same order. Otherwise
    ''' it returns the message to show.
    ''' "%s %d" against "%d %s" fails on the first pair.
    ''' </summary>
    Private Function CheckString(ByVal translation As String, ByVal source As String) As String
        Dim index As Integer
        Dim res As String = ""
        Dim resstr As String = mDictionary.GetText("TXT_FMTSTR_MISSING", DTXT_FMTSTR_MISSING)
        Dim sourceFormats() As String = GetStringCmp(source)
        Dim translationFormats() As String = GetStringCmp(translation)
        If Not sourceFormats Is Nothing Then
            If translationFormats Is Nothing Then
                ' A translation with no placeholders at all is reported as missing the source's
                ' first one.
                res = String.Format(resstr, sourceFormats(0))
            Else
                If translationFormats.Length <> sourceFormats.Length Then
                    res = mDictionary.GetText("TXT_FMTSTR_ERROR", DTXT_FMTSTR_ERROR)
                Else
                    For index = 0 To translationFormats.Length - 1
                        ' Placeholders are compared as exact text, so "%5.1f" and "%.1f" count as
                        ' different.
                        If translationFormats(index) <> sourceFormats(index) Then
                            res = String.Format(resstr, sourceFormats(index))
                            Exit For
                        End If
                    Next
                End If
            End If
        Else
            If Not translationFormats Is Nothing Then
                res = mDictionary.GetText("TXT_FMTSTR_DELETE", DTXT_FMTSTR_DELETE)
            End If
        End If
        Return res
    End Function
    Private Sub txtCustomLangText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCustomLangText.KeyDown
        ' Enter commits the editor text to ListBox2 only when both lists have a selection and the
        ' placeholders match the source. Otherwise the error message is shown and the list is left
        ' unchanged.
        If ListBox1.SelectedIndex >= 0 AndAlso _
            ListBox2.SelectedIndex >= 0 AndAlso _
            e.KeyCode = Keys.Enter Then
            Dim errorMessage As String = CheckString(txtCustomLangText.Text, ListBox1.Items.Item(ListBox1.SelectedIndex).ToString)
            If errorMessage = "" Then
                ' Any raised status goes back to OK once the text fits the source length, even
                ' when the committed text is blank.
                If TextError(ListBox2.SelectedIndex) > TEXTSTAT.OK AndAlso _
                    txtCustomLangText.Text.Length <= ListBox1.Items.Item(ListBox1.SelectedIndex).ToString.Length Then
                    TextError(ListBox2.SelectedIndex) = TEXTSTAT.OK
                End If
                ' Replacing the item can shift ListBox2's scroll position, so ListBox1 is
                ' realigned and repainted afterwards.
                ListBox2.Items(ListBox2.SelectedIndex) = txtCustomLangText.Text
                ListBox1.TopIndex = ListBox2.TopIndex
                ListBox1.Refresh()
                TextErrorVis(ListBox2.SelectedIndex)
                SetErrorsGroupBox()
            Else
                MessageBox.Show(errorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Counts every match in ListBox1 and selects the first one found in the search direction. The
    ''' search starts just past the current selection and wraps around. For example, with 5 items,
    ''' item 3 selected and searching down, the order is 4, 0, 1, 2, 3. Matching ignores case unless
    ''' UppercaseWord is set. WholeWords means the whole trimmed entry must be equal.
    ''' </summary>
    Private Sub ListBox1Search()
        If txtSearchSrcLang.Text.Length <> 0 AndAlso ListBox1.Items.Count > 0 Then
            Dim found As Integer = 0
            Dim foundstr As String
            Dim trycnt As Integer = 0
            Dim listIndex As Integer = 0
            Dim incIndex As Integer
            Dim rstr As String
            Dim sstr As String
            If Not mConfig.UpDirection Then
                incIndex = 0
                If ListBox1.SelectedIndex >= 0 AndAlso _
                    ListBox1.SelectedIndex <> ListBox1.Items.Count - 1 Then
                    incIndex = ListBox1.SelectedIndex + 1
                End If
            Else
                incIndex = ListBox1.Items.Count - 1
                If ListBox1.SelectedIndex > 0 Then
                    incIndex = ListBox1.SelectedIndex - 1
                End If
            End If

            listIndex = incIndex
            While trycnt < ListBox1.Items.Count
                rstr = RTrim(ListBox1.Items(listIndex).ToString)
                sstr = txtSearchSrcLang.Text
                If Not mConfig.UppercaseWord Then
                    rstr = rstr.ToUpper
                    sstr = sstr.ToUpper
                End If
                If mConfig.WholeWords Then
                    If rstr = sstr Then
                        If found = 0 Then
                            ListBox1.SelectedIndex = listIndex
                        End If
                        found += 1
                    End If
                Else
                    ' InStr returns the 1-based position of the match, or 0, so any match counts
                    ' as True.
                    If InStr(rstr, sstr) Then
                        If found = 0 Then
                            ListBox1.SelectedIndex = listIndex
                        End If
                        found += 1
                    End If
                End If
                trycnt += 1
                If Not mConfig.UpDirection Then
                    listIndex += 1
                Else
                    listIndex -= 1
                End If
                ' The index wraps at both ends. trycnt stops the loop after exactly Items.Count
                ' entries, so each entry is checked once.
                If listIndex >= ListBox1.Items.Count Then
                    listIndex = 0
                ElseIf listIndex < 0 Then
                    listIndex = ListBox1.Items.Count - 1
                End If
            End While
            Dim msg As String = mDictionary.GetText("TXT_FOUND_LBL", DTXT_FOUND_LBL)
            foundstr = String.Format(msg, found.ToString)
            lblSearchSrcLang.Text = foundstr
            If found = 0 Then
                MessageBox.Show(mDictionary.GetText("TXT_STRING_NOT_FOUND", DTXT_STRING_NOT_FOUND), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            lblSearchSrcLang.Text = ""
        End If
    End Sub
    Private Sub btnSearchSrcLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearchSrcLang.Click
        ListBox1Search()
    End Sub
    Private Sub txtSearchSrcLang_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSearchSrcLang.KeyDown
        If e.KeyCode = Keys.Enter Then
            ListBox1Search()
        End If
    End Sub
    ''' <summary>
    ''' Works the same way as ListBox1Search, but on ListBox2 with its own search box and label.
    ''' Selecting a match runs ListBox2_SelectedIndexChanged, which loads the editor and mirrors the
    ''' selection into ListBox1.
    ''' </summary>
    Private Sub ListBox2Search()
        If txtSearchCustomLang.Text.Length <> 0 AndAlso ListBox2.Items.Count > 0 Then
            Dim found As Integer = 0
            Dim foundstr As String
            Dim trycnt As Integer = 0
            Dim listIndex As Integer = 0
            Dim incIndex As Integer
            Dim rstr As String
            Dim sstr As String
            If Not mConfig.UpDirection Then
                incIndex = 0
                If ListBox2.SelectedIndex >= 0 AndAlso _
                    ListBox2.SelectedIndex <> ListBox2.Items.Count - 1 Then
                    incIndex = ListBox2.SelectedIndex + 1
                End If
            Else
                incIndex = ListBox2.Items.Count - 1
                If ListBox2.SelectedIndex > 0 Then
                    incIndex = ListBox2.SelectedIndex - 1
                End If
            End If

            listIndex = incIndex
            While trycnt < ListBox2.Items.Count
                rstr = RTrim(ListBox2.Items(listIndex).ToString)
                sstr = txtSearchCustomLang.Text
                If Not mConfig.UppercaseWord Then
                    rstr = rstr.ToUpper
                    sstr = sstr.ToUpper
                End If
                If mConfig.WholeWords Then
                    If rstr = sstr Then
                        If found = 0 Then
                            ListBox2.SelectedIndex = listIndex
                        End If
                        found += 1
                    End If
                Else
                    If InStr(rstr, sstr) Then
                        If found = 0 Then
                            ListBox2.SelectedIndex = listIndex
                        End If
                        found += 1
                    End If
                End If
                trycnt += 1
                If Not mConfig.UpDirection Then
                    listIndex += 1
                Else
                    listIndex -= 1
                End If
                If listIndex >= ListBox2.Items.Count Then
                    listIndex = 0
                ElseIf listIndex < 0 Then
                    listIndex = ListBox2.Items.Count - 1
                End If
            End While
            Dim msg As String = mDictionary.GetText("TXT_FOUND_LBL", DTXT_FOUND_LBL)
            foundstr = String.Format(msg, found.ToString)
            lblSearchCustomLang.Text = foundstr
            If found = 0 Then
                MessageBox.Show(mDictionary.GetText("TXT_STRING_NOT_FOUND", DTXT_STRING_NOT_FOUND), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            lblSearchCustomLang.Text = ""
        End If
    End Sub
    Private Sub btnSearchCustomLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearchCustomLang.Click
        ListBox2Search()
    End Sub
    Private Sub txtSearchCustomLang_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSearchCustomLang.KeyDown
        If e.KeyCode = Keys.Enter Then
            ListBox2Search()
        End If
    End Sub
    ''' <summary>
    ''' Scrolling is synchronised one way only, from ListBox1's VScrolled event into ListBox2.
    ''' </summary>
    Private Sub ListBox1_VScrolled(ByVal sender As System.Object, ByVal msg As System.Windows.Forms.Message) Handles ListBox1.VScrolled
        ListBox2.TopIndex = ListBox1.TopIndex
    End Sub
End Class

' Lets the user edit a custom-language translation table that pairs source texts in ListBox1 with
' translations in ListBox2, row by row. The table is saved to and loaded from a project file, can
' be swapped with a CSV file, and can be checked against the texts read back over communication. A
' per-row status array, TextError, is shared by every path: each loader or editor sets OK, WRN or
' ERR per row. The owner-drawn list boxes colour each row from that status, and SetErrorsGroupBox
' counts it to update the filter radio buttons. TextsOk gates save, export and import until a
' table has been loaded.
Imports Dallaza.Dictionary
Imports Dallaza
Imports Dallaza.Communication
Imports Dallaza.Instruments
Imports System.Text
Imports System.IO

Partial Public Class FMain
    Inherits System.Windows.Forms.Form

#Region "Module Function and Subroutine"

#Region "General Functions"

#Region "ListBox"

#Region "ListBox1"


    ''' <summary>
    ''' Keeps the source list scrolled level with the translation list, so row i on the left always
    ''' faces row i on the right.
    ''' </summary>
    Private Sub ListBox2_VScrolled(ByVal sender As Object, ByVal msg As System.Windows.Forms.Message) Handles ListBox2.VScrolled

        ListBox1.TopIndex = ListBox2.TopIndex

    End Sub

#End Region

#Region "ListBox2"


#End Region

#End Region

#End Region

#Region "Texts and Check"

    ''' <summary>
    ''' Stores text as the translation of the selected row and marks the row OK or ERR. Both lists
    ''' need a selection; otherwise nothing happens.
    ''' </summary>
    Private Sub CopyToRight(ByVal text As String)
        If ListBox1.SelectedIndex >= 0 AndAlso ListBox2.SelectedIndex >= 0 Then

            ' A translation is OK only when CheckString finds nothing to report (returns an empty
            ' string) and the translation is not longer than its source. For example, with source
            ' "Start" (5 chars), "Begin" can pass but "Beginning" (9 chars) is marked ERR.
            If CheckString(text, ListBox1.Items(ListBox1.SelectedIndex).ToString) = "" AndAlso text.Length <= ListBox1.Items(ListBox1.SelectedIndex).ToString().Length Then
                TextError(ListBox2.SelectedIndex) = TEXTSTAT.OK
            Else
                TextError(ListBox2.SelectedIndex) = TEXTSTAT.ERR
            End If

            txtCustomLangText.Text = text

            ' Writes into the row of ListBox2 through the text box, so the list and the edit field
            ' show the same value.
            ListBox2.Items(ListBox2.SelectedIndex) = txtCustomLangText.Text

            ' Re-aligns and repaints the left list so the new status colour appears at once, then
            ' refreshes the error counters.
            ListBox1.TopIndex = ListBox2.TopIndex
            ListBox1.Refresh()

            TextErrorVis(ListBox2.SelectedIndex)

            SetErrorsGroupBox()
        End If
    End Sub

    ''' <summary>
    ''' Copies the source text unchanged, which always meets the length rule in CopyToRight.
    ''' </summary>
    Private Sub btnCpySrcLang_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCpySrcLang.Click
        CopyToRight(txtSrcLangText.Text)
    End Sub


#Region "SaveProject"

    ''' <summary>
    ''' Writes the project as plain lines: version, languages with codepages, codepage list,
    ''' sections with start offsets, label/description/selected codepage, selected language with
    ''' text count, then one "source;translation" line per text. A final line holds a checksum. Does
    ''' nothing when no project name is set.
    ''' </summary>
    Private Sub SaveProject()
        If ProjectName <> "" Then
            Dim ProjectFile As TextWriter = New StreamWriter(ProjectName)
            ' Sums the character lengths of every line written, without line breaks. OpenProject
            ' recomputes the same sum and rejects the file on mismatch. For example, lines of
            ' length 4, 20 and 9 give a last line of "33".
            Dim cpleng As Integer = 0
            Dim i As Integer

            ProjectFile.WriteLine(StringVersion)
            cpleng += StringVersion.Length

            ' Languages and Codepages
            Dim tmpString As String = ""
            For i = 0 To cmbLanguages.Items.Count - 1
                If (i > 0) Then
                    tmpString += ";"
                End If
                ' Pairs each language name with its codepage at the same index, e.g.
                ' "English;1252;German;1250". OpenProject relies on this name/number alternation.
                tmpString = tmpString & cmbLanguages.Items(i) & ";" & Codepages(i).ToString()
            Next i
            ProjectFile.WriteLine(tmpString)
            cpleng += tmpString.Length

            ' Codepages
            tmpString = ""
            For i = 0 To cmbCodepages.Items.Count - 1
                If (i > 0) Then
                    tmpString += ";"
                End If
                ' Only the first CodepageLen characters of each combo entry are kept, i.e. the
                ' codepage number without the descriptive text that OpenProject appends in
                ' brackets.
                tmpString += cmbCodepages.Items(i).ToString().Substring(0, CodepageLen)
            Next i
            ProjectFile.WriteLine(tmpString)
            cpleng += tmpString.Length

            ' Setcions and Offset
            tmpString = ""
            For i = 0 To cmbSections.Items.Count - 1
                If (i > 0) Then
                    tmpString += ";"
                End If
                tmpString = tmpString & cmbSections.Items(i) & ";" & SectionStartText(i).ToString()
            Next i
            ProjectFile.WriteLine(tmpString)
            cpleng += tmpString.Length

            ' Uses the selected codepage entry; a codepage must therefore be selected when saving.
            tmpString = txtCustomLangLbl.Text & ";" & txtCustomLangDescr.Text & ";" & _
                cmbCodepages.Items(cmbCodepages.SelectedIndex).ToString().Substring(0, CodepageLen)
            ProjectFile.WriteLine(tmpString)
            cpleng += tmpString.Length


            tmpString = cmbLanguages.Items(cmbLanguages.SelectedIndex) & ";" & NumTexts.ToString()
            ProjectFile.WriteLine(tmpString)
            cpleng += tmpString.Length

            ' Rows come from the list boxes by index, so both must hold at least NumTexts items.
            For i = 0 To NumTexts - 1
                tmpString = ListBox1.Items(i) & ";" & ListBox2.Items(i)
                ProjectFile.WriteLine(tmpString)
                cpleng += tmpString.Length
            Next i

            ' The checksum line must be last: OpenProject parses the final line as this integer.
            ProjectFile.WriteLine(cpleng.ToString())

            ProjectFile.Close()

            ' Result writen
        End If
    End Sub

    ''' <summary>
    ''' Always asks for a file name, then saves under it; ignored until a table has been loaded.
    ''' </summary>
    Private Sub btnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        If TextsOk Then


            SaveFileDialog1.Filter = DTXT_FILTER_PRJ

            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                ProjectName = SaveFileDialog1.FileName
                SaveProject()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks for a file name only when the project has none yet, so later saves go silently to the
    ''' same file.
    ''' </summary>
    Private Sub SavePage()
        SaveFileDialog1.Filter = DTXT_FILTER_PRJ

        If ProjectName = "" Then
            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                ProjectName = SaveFileDialog1.FileName
                SaveProject()
            End If
        Else
            SaveProject()
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If TextsOk Then
            SavePage()
        End If
    End Sub

#End Region

#Region "OpenProject"

    ''' <summary>
    ''' Loads a project written by SaveProject and rebuilds the UI from it. Returns True on success.
    ''' Returns False after showing a message when the checksum fails or reading throws. With no
    ''' project name it returns the default False.
    ''' </summary>
    Private Function OpenProject() As Boolean
        If ProjectName <> "" Then
            Dim ProjectFile As TextReader
            Dim tmpString As String
            Dim StrArray() As String
            Dim Start As Integer
            Dim cnt As Integer
            Dim tmpInt As Integer
            Dim secCnt As Integer
            Dim verify As Boolean
            Dim allCpLen As Integer = 0
            Dim allCpCnt As Integer = 0
            Dim lines() As String

            Try
                ProjectFile = New StreamReader(ProjectName)

                cnt = 0
                tmpInt = 0
                allCpLen = 0
                verify = True

                ' The whole file is read separately to check the checksum before any UI state is
                ' cleared. A rejected file therefore leaves the current page intact.
                lines = File.ReadAllLines(ProjectName)
                allCpCnt = lines.Length

                ' The file needs at least MinFileLines lines, and its last line must parse as an
                ' integer. That integer must equal the summed lengths of all preceding lines. Only
                ' then is verify cleared; verify = True means rejection.
                If allCpCnt >= MinFileLines Then
                    If Integer.TryParse(lines(allCpCnt - 1), tmpInt) Then
                        For Start = 0 To allCpCnt - 2
                            allCpLen += lines(Start).Length
                        Next Start

                        If allCpLen = tmpInt Then
                            verify = False
                        End If
                    End If
                End If

                If verify Then
                    ProjectFile.Close()
                    MessageBox.Show(mDictionary.GetText("TXT_OPEN_ERROR", DTXT_OPEN_ERROR), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If

                ' Clears the page before filling the combos and lists, since the loops below only
                ' Add items.
                InitNewPage()

                '  Version
                StringVersion = ProjectFile.ReadLine()


                ' Languages and Codepages
                tmpString = ProjectFile.ReadLine()

                StrArray = tmpString.Split(";")

                ' Sizes Codepages to half the field count, one slot per language/codepage pair.
                ' For example, 4 fields give indices 0 to 1.
                ReDim Codepages((StrArray.Length / 2) - 1)

                For Start = 0 To StrArray.Length - 1
                    ' Even fields are language names; odd fields are codepage numbers, stored in
                    ' order through cnt.
                    If Start Mod 2 = 0 Then
                        cmbLanguages.Items.Add(StrArray(Start))
                    Else
                        Codepages(cnt) = Val(StrArray(Start))
                        cnt += 1
                    End If
                Next

                ' Codepages
                tmpString = ProjectFile.ReadLine()

                StrArray = tmpString.Split(";")

                For Start = 0 To StrArray.Length - 1
                    ' Rebuilds each combo entry as "number (description)". SaveProject and the
                    ' lookups below read back only the first CodepageLen characters.
                    tmpString = StrArray(Start) & " (" & CodePageStruct.Text(Val(StrArray(Start))) & ")"
                    cmbCodepages.Items.Add(tmpString)
                Next

                ' Sections and Offset
                tmpString = ProjectFile.ReadLine()

                StrArray = tmpString.Split(";")

                ' Same pairing as the languages line: even fields are section names, odd fields
                ' are their start offsets.
                ReDim SectionStartText((StrArray.Length / 2) - 1)

                secCnt = 0
                For Start = 0 To StrArray.Length - 1
                    If Start Mod 2 = 0 Then
                        cmbSections.Items.Add(StrArray(Start))
                    Else
                        SectionStartText(secCnt) = Val(StrArray(Start))
                        secCnt += 1
                    End If
                Next

                ' Selects the first section; this assumes the sections line held at least one
                ' name.
                cmbSections.SelectedIndex = 0

                tmpString = ProjectFile.ReadLine()

                StrArray = tmpString.Split(";")

                ' Fields are label, description and codepage prefix. Trailing blanks are trimmed
                ' from the first two.
                txtCustomLangLbl.Text = RTrim(StrArray(0))
                txtCustomLangDescr.Text = RTrim(StrArray(1))

                For Start = 0 To cmbCodepages.Items.Count - 1
                    ' Selects the codepage whose entry prefix equals the saved one. If none
                    ' matches, the selection is left unchanged.
                    If cmbCodepages.Items(Start).ToString().Substring(0, CodepageLen) = StrArray(2) Then
                        cmbCodepages.SelectedIndex = Start
                        Exit For
                    End If
                Next Start

                ' Language and numbre of texts
                tmpString = ProjectFile.ReadLine()

                StrArray = tmpString.Split(";")

                ' Val takes the leading number of the count field. NumTexts then bounds the row
                ' loop and the progress bar.
                NumTexts = Val(StrArray(1))

                ToolStripProgressBar1.Maximum = NumTexts

                For Start = 0 To cmbLanguages.Items.Count - 1
                    If cmbLanguages.Items(Start) = StrArray(0) Then
                        cmbLanguages.SelectedIndex = Start
                        Exit For
                    End If
                Next

                ' Clears the status array before rows are added, so each loaded row gets a fresh
                ' status below.
                ResetTextError()

                For Start = 0 To NumTexts - 1
                    tmpString = ProjectFile.ReadLine()

                    StrArray = tmpString.Split(";")
                    ListBox1.Items.Add(StrArray(0))
                    ListBox2.Items.Add(StrArray(1))
                    ' An empty translation for a non-empty source is only a warning. Length and
                    ' CheckString are not re-checked on load, so every other row starts as OK.
                    If RTrim(StrArray(1)) = "" AndAlso RTrim(StrArray(0)) <> "" Then
                        TextError(Start) = TEXTSTAT.WRN
                    Else
                        TextError(Start) = TEXTSTAT.OK
                    End If
                Next

                ProjectFile.Close()

                ' Marks the table as loaded, which enables save, export and import, and unlocks
                ' the controls.
                TextsOk = True
                SetErrorsGroupBox()

                EnableGroupBox()

                btnImport.Enabled = True
                btnExport.Enabled = True

                WriteFirmwareName()

                If btnSaveRes.Visible Then
                    btnSaveRes.Enabled = True
                End If

                Return True
            Catch ex As Exception
                ' ProjectFile is Nothing only if the StreamReader constructor itself threw.
                If ProjectFile IsNot Nothing Then ProjectFile.Close()
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try

        End If
    End Function

    ''' <summary>
    ''' Asks to save pending work first, then opens the chosen project. The FileName is cleared so
    ''' the dialog does not start on a previous name.
    ''' </summary>
    Private Sub btnOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        ' open file
        If AskSave() Then
            OpenFileDialog1.Filter = DTXT_FILTER_PRJ

            OpenFileDialog1.FileName = ""

            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                ProjectName = OpenFileDialog1.FileName
                If OpenProject() Then
                    CheckCustomLanguage(False)
                    SetButtons(False)
                End If
            End If
        End If
    End Sub

#End Region

#Region "Font Version and Texts"

    ''' <summary>
    ''' After confirmation, replaces every translation with its source text and marks every row OK.
    ''' This is why the warning labels can be hidden unconditionally.
    ''' </summary>
    Private Sub btnCpyAllSrcLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCpyAllSrcLang.Click
        If MessageBox.Show(mDictionary.GetText("TXT_COPY_ALL", DTXT_COPY_ALL), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Dim l As Integer

            ListBox2.Items.Clear()

            For l = 0 To ListBox1.Items.Count - 1
                TextError(l) = TEXTSTAT.OK
                ListBox2.Items.Add(ListBox1.Items(l))
            Next

            ListBox2.TopIndex = ListBox1.TopIndex
            ' Re-runs the selection handler so the edit fields reflect the replaced translations.
            ListBox1SelIdxChanged()

            ListBox1.Refresh()

            SetErrorsGroupBox()

            lblWarningImg.Visible = False
            lblWarningText.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Checks the table against the texts read over communication. If the version changed, rebuilds
    ''' the table with the new source texts and carries over translations by matching source text.
    ''' </summary>
    Private Sub btnVerify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerify.Click
        Dim verStr As String = StringVersion

        ' CheckTexts(ERR) is True only when no row is ERR. Rows with warnings can still go ahead
        ' after the user confirms.
        If CheckTexts(TEXTSTAT.ERR) Then

            If Not CheckTexts(TEXTSTAT.WRN) Then
                If MessageBox.Show(mDictionary.GetText("TXT_CHECK_VERSION_TEXTS_WARNING", DTXT_CHECK_VERSION_TEXTS_WARNING), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End If

            ' mResetVersion is set before ComOpen. The version captured in verStr is compared with
            ' StringVersion once ComOpen returns.
            mResetVersion = True
            If ComOpen() Then

                If StringVersion <> verStr Then
                    If MessageBox.Show(mDictionary.GetText("TXT_CHECK_VERSION_COMPARE", DTXT_CHECK_VERSION_COMPARE), Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK Then
                        Dim i As Integer = 0
                        Dim c As Integer = 0
                        ' Snapshots the current pairs before the lists are cleared, so old
                        ' translations can be matched to the new source texts.
                        Dim oldSourceTexts As New List(Of String)
                        Dim oldCustomTexts As New List(Of String)
                        Dim customText As String

                        For i = 0 To ListBox1.Items.Count - 1
                            oldSourceTexts.Add(ListBox1.Items(i))
                            oldCustomTexts.Add(ListBox2.Items(i))
                        Next

                        DisableGroupBox()
                        btnVerify.Enabled = False
                        ListBox1.Items.Clear()
                        txtSrcLangText.Text = ""
                        txtSearchSrcLang.Text = ""
                        lblSearchSrcLang.Text = ""
                        ListBox2.Items.Clear()
                        txtCustomLangText.Text = ""
                        lblMaxLenght.Text = ""
                        txtSearchCustomLang.Text = ""
                        lblSearchCustomLang.Text = ""

                        GetNumTexts()
                        ResetTextError()
                        ReadTexts(MODELANG.COMBO)

                        ' mComEnabled reports whether the text read succeeded. On failure the
                        ' source list is emptied and sending is disabled, leaving no half-loaded
                        ' table usable.
                        TextsOk = mComEnabled
                        If Not mComEnabled Then
                            MessageBox.Show(mDictionary.GetText("TXT_COMMUNICATION_ERR", DTXT_COMMUNICATION_ERR), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            ListBox1.Items.Clear()
                            GroupBox2.Enabled = False
                            SetButtons(True)
                            btnSendCustomTexts.Enabled = False
                        Else
                            ' Each new row starts as WRN. It becomes OK only when a source text
                            ' matching after RTrim is found with a non-blank translation. The
                            ' first match wins. For example, new "Stop " matches old "Stop" and
                            ' takes its translation; a new text with no match gets an empty
                            ' translation and stays WRN.
                            For i = 0 To ListBox1.Items.Count - 1

                                customText = ""

                                TextError(i) = TEXTSTAT.WRN

                                For c = 0 To oldSourceTexts.Count - 1

                                    If RTrim(ListBox1.Items(i)) = RTrim(oldSourceTexts(c)) Then
                                        customText = oldCustomTexts(c)

                                        If RTrim(customText) = "" AndAlso RTrim(ListBox1.Items(i)) <> "" Then
                                            Exit For
                                        Else
                                            TextError(i) = TEXTSTAT.OK
                                        End If

                                        Exit For
                                    End If
                                Next

                                ListBox2.Items.Add(customText)
                            Next

                            If Not SetErrorsGroupBox() Then
                                ErrorsFoundMsg()
                            Else
                                MessageBox.Show(mDictionary.GetText("TXT_CHECK_VERSION_OK", DTXT_CHECK_VERSION_OK), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If

                            GroupBox2.Enabled = True
                            SetButtons(True)

                        End If

                        GroupBox1.Enabled = True
                        ' Clears the project name, so the next plain Save asks for a new file
                        ' instead of overwriting the old-version project.
                        ProjectName = ""
                    Else
                        ' Cancelling keeps the old table and restores the version string that
                        ' ComOpen changed.
                        StringVersion = verStr
                    End If
                Else
                    MessageBox.Show(mDictionary.GetText("TXT_CHECK_VERSION_OK", DTXT_CHECK_VERSION_OK), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    SetButtons(True)
                End If

                ComClose()
            End If
        Else
            MessageBox.Show(mDictionary.GetText("TXT_CHECK_VERSION_TEXTS_ERROR", DTXT_CHECK_VERSION_TEXTS_ERROR), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Owner-draws a source row in its status colour. A background other than white is taken as the
    ''' selected state: text is drawn in yellow (ERR) or orange (WRN). Otherwise the row is filled
    ''' with that colour under black text. OK rows use white or black text.
    ''' </summary>
    Private Sub ListBox1_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ListBox1.DrawItem
        If e.Index < 0 Then Exit Sub

        e.DrawBackground()
        Dim FontColor As Brush

        ' The comparison treats WRN and ERR as greater than OK.
        If TextError(e.Index) > TEXTSTAT.OK Then
            If e.BackColor.ToArgb() <> Color.White.ToArgb Then
                If TextError(e.Index) = TEXTSTAT.ERR Then
                    FontColor = Brushes.Yellow
                Else
                    FontColor = Brushes.Orange
                End If
            Else
                FontColor = Brushes.Black

                If TextError(e.Index) = TEXTSTAT.ERR Then
                    e.Graphics.FillRectangle(Brushes.Yellow, e.Bounds)
                Else
                    e.Graphics.FillRectangle(Brushes.Orange, e.Bounds)
                End If
            End If
        Else
            If e.BackColor.ToArgb() <> Color.White.ToArgb Then
                FontColor = Brushes.White
            Else
                FontColor = Brushes.Black
            End If
        End If
        e.Graphics.DrawString(ListBox1.Items(e.Index).ToString, e.Font, FontColor, e.Bounds, StringFormat.GenericDefault)
        e.DrawFocusRectangle()
    End Sub

    ''' <summary>
    ''' Same colouring as ListBox1_DrawItem, so both halves of a row always show the same status.
    ''' </summary>
    Private Sub ListBox2_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ListBox2.DrawItem

        If e.Index < 0 Then Exit Sub

        e.DrawBackground()
        Dim FontColor As Brush

        If TextError(e.Index) > TEXTSTAT.OK Then
            If e.BackColor.ToArgb() <> Color.White.ToArgb Then
                If TextError(e.Index) = TEXTSTAT.ERR Then
                    FontColor = Brushes.Yellow
                Else
                    FontColor = Brushes.Orange
                End If
            Else
                FontColor = Brushes.Black

                If TextError(e.Index) = TEXTSTAT.ERR Then
                    e.Graphics.FillRectangle(Brushes.Yellow, e.Bounds)
                Else
                    e.Graphics.FillRectangle(Brushes.Orange, e.Bounds)
                End If
            End If
        Else
            If e.BackColor.ToArgb() <> Color.White.ToArgb Then
                FontColor = Brushes.White
            Else
                FontColor = Brushes.Black
            End If
        End If
        e.Graphics.DrawString(ListBox2.Items(e.Index).ToString, e.Font, FontColor, e.Bounds, StringFormat.GenericDefault)
        e.DrawFocusRectangle()

    End Sub

#End Region

#End Region
    ' CSV Export and Import
    Private Sub Export(ByVal FileName As String)


        ' Writes one line per text as "source length;source;translation", encoded with the
        ' selected codepage. For example, source "Start" with translation "Begin" becomes
        ' "5;Start;Begin".
        If FileName <> "" Then
            ' The codepage number is the leading CodepageLen characters of the selected combo
            ' entry.
            Dim cpg As Integer = Val(cmbCodepages.Items(cmbCodepages.SelectedIndex).ToString().Substring(0, CodepageLen))
            Dim enc1 As Encoding = Encoding.GetEncoding(cpg)

            Dim ExpFile As TextWriter = New StreamWriter(FileName, False, enc1)

            Dim tmpString As String


            For i = 0 To NumTexts - 1
                tmpString = ListBox1.Items(i).ToString.Length.ToString + ";" & ListBox1.Items(i) & ";" & ListBox2.Items(i)
                ExpFile.WriteLine(tmpString)
            Next

            ExpFile.Close()



        End If

    End Sub


    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        If TextsOk Then
            SaveFileDialog1.Filter = DTXT_FILTER_CSV
            SaveFileDialog1.FileName = ""

            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                Export(SaveFileDialog1.FileName)
            End If
        End If
    End Sub

    ' CSV Export and Import
    Private Sub Import(ByVal FileName As String)

        ' Fills the translation list from a CSV file in the Export format, keeping the current
        ' source list. Each row is matched by trimmed source text and its status is recomputed.
        If FileName <> "" Then

            Try

                Dim cpg As Integer = Val(cmbCodepages.Items(cmbCodepages.SelectedIndex).ToString.Substring(0, CodepageLen))
                Dim enc1 As Encoding = Encoding.GetEncoding(cpg)

                Dim cnt As Integer = 0
                Dim lineCount As Integer
                Dim tmpString As String
                DisableGroupBox()

                ' Only ListBox2 is cleared; ListBox1 keeps the source texts that the CSV rows are
                ' matched against.
                ListBox1.SelectedIndex = -1
                txtSrcLangText.Text = ""
                txtSearchSrcLang.Text = ""
                lblSearchSrcLang.Text = ""
                ListBox2.Items.Clear()
                txtCustomLangText.Text = ""
                lblMaxLenght.Text = ""
                txtSearchCustomLang.Text = ""
                lblSearchCustomLang.Text = ""

                ResetTextError()

                Dim fileLines() As String
                Dim lineArray() As String
                Dim index As Integer

                fileLines = System.IO.File.ReadAllLines(FileName, enc1)
                lineCount = fileLines.Length

                ' Scans the whole file once per source text and takes the first matching line, so
                ' the cost grows with NumTexts times the line count.
                For i = 0 To NumTexts - 1
                    tmpString = ""

                    TextError(i) = TEXTSTAT.WRN

                    cnt = 0
                    While cnt < lineCount
                        tmpString = fileLines(cnt)
                        lineArray = tmpString.Split(";")
                        ' A usable line has at least two fields and an integer first field. That
                        ' number is parsed but otherwise unused.
                        If lineArray.Length > 1 Then
                            If Integer.TryParse(lineArray(0), index) Then
                                ' A line with only "length;source" is padded with an empty
                                ' translation, so lineArray(2) is always readable below.
                                If lineArray.Length < 3 Then
                                    ReDim Preserve lineArray(2)
                                    lineArray(2) = ""
                                End If
                                If ListBox1.Items(i).Trim() = lineArray(1).Trim() Then
                                    tmpString = lineArray(2)
                                    ' The rules match CopyToRight: not longer than the source and
                                    ' nothing reported by CheckString, else ERR. A blank
                                    ' translation of a non-blank source leaves the row at WRN.
                                    If lineArray(2).Length <= ListBox1.Items(i).ToString().Length AndAlso _
                                        CheckString(lineArray(2), ListBox1.Items(i)) = "" Then
                                        If RTrim(lineArray(2)) = "" AndAlso RTrim(ListBox1.Items(i)) <> "" Then
                                            Exit While
                                        Else
                                            TextError(i) = TEXTSTAT.OK
                                        End If
                                    Else
                                        TextError(i) = TEXTSTAT.ERR
                                    End If
                                    Exit While
                                End If
                            End If
                        End If

                        cnt += 1
                    End While
                    ' No matching line: the translation stays empty.
                    If cnt >= lineCount Then tmpString = ""
                    ListBox2.Items.Add(tmpString)
                Next

                ' Rows that no line matched remain WRN. They and any ERR rows are reported
                ' together in one message.
                TextsOk = True
                If Not SetErrorsGroupBox() Then
                    ErrorsFoundMsg()
                End If

                EnableGroupBox()

                ListBox1.TopIndex = ListBox2.TopIndex

            Catch ex As Exception
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                TextsOk = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' With OK, returns True only when every row is OK. With WRN or ERR, returns True only when no
    ''' row has that exact status. NumTexts of zero always gives True.
    ''' </summary>
    Private Function CheckTexts(ByVal value As Integer) As Boolean
        Dim i As Integer
        For i = 0 To NumTexts - 1
            If value = TEXTSTAT.OK Then
                If TextError(i) > TEXTSTAT.OK Then
                    Return False
                End If
            Else
                If TextError(i) = value Then
                    Return False
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Counts ERR and WRN rows and shows one message using the template for that mix. With no
    ''' errors or warnings nothing is shown.
    ''' </summary>
    Private Sub ErrorsFoundMsg()
        Dim errors As Integer = 0
        Dim warnings As Integer = 0
        Dim i As Integer

        For i = 0 To NumTexts - 1
            If TextError(i) > TEXTSTAT.OK Then
                If TextError(i) = TEXTSTAT.ERR Then
                    errors += 1
                Else
                    warnings += 1
                End If
            End If
        Next i

        If errors > 0 Or warnings > 0 Then
            Dim template As String
            Dim message As String

            If errors > 0 AndAlso warnings > 0 Then
                template = mDictionary.GetText("TXT_ERR_AND_WRN_FOUND", DTXT_ERR_AND_WRN_FOUND)
                message = String.Format(template, errors.ToString(), warnings.ToString())
            ElseIf errors > 0 Then
                template = mDictionary.GetText("TXT_ERRORS_FOUND", DTXT_ERRORS_FOUND)
                message = String.Format(template, errors.ToString())
            Else
                template = mDictionary.GetText("TXT_WARNINGS_FOUND", DTXT_WARNINGS_FOUND)
                message = String.Format(template, warnings.ToString())
            End If

            MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Updates the error and warning counts on the radio buttons and returns True when no row is
    ''' ERR or WRN. The filter group is enabled only while there is something to filter. When all
    ''' rows are clean it is reset to "both" and disabled.
    ''' </summary>
    Private Function SetErrorsGroupBox() As Boolean
        Dim errors As Integer = 0
        Dim warnings As Integer = 0
        Dim i As Integer
        Dim template As String
        Dim caption As String

        For i = 0 To NumTexts - 1
            If TextError(i) > TEXTSTAT.OK Then
                If TextError(i) = TEXTSTAT.ERR Then
                    errors += 1
                Else
                    warnings += 1
                End If
            End If
        Next i

        If errors > 0 Or warnings > 0 Then
            template = mDictionary.GetText("TXT_ERRORS_RADIOBUTTON", DTXT_ERRORS_RADIOBUTTON)
            caption = String.Format(template, errors.ToString())
            rbtnErrors.Text = caption
            template = mDictionary.GetText("TXT_WARNINGS_RADIOBUTTON", DTXT_WARNINGS_RADIOBUTTON)
            caption = String.Format(template, warnings.ToString())
            rbtnWarnings.Text = caption

            GroupBox3.Enabled = True

            Return False
        Else
            template = mDictionary.GetText("TXT_ERRORS_RADIOBUTTON", DTXT_ERRORS_RADIOBUTTON)
            caption = String.Format(template, "0")
            rbtnErrors.Text = caption
            template = mDictionary.GetText("TXT_WARNINGS_RADIOBUTTON", DTXT_WARNINGS_RADIOBUTTON)
            caption = String.Format(template, "0")
            rbtnWarnings.Text = caption
            rbtnBoth.Checked = True

            GroupBox3.Enabled = False

            Return True
        End If

    End Function

    ''' <summary>
    ''' Import is offered only once a table is loaded, since rows are matched against the current
    ''' source list.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        If TextsOk Then
            OpenFileDialog1.Filter = DTXT_FILTER_CSV
            OpenFileDialog1.FileName = ""

            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                Import(OpenFileDialog1.FileName)
            End If
        End If
    End Sub

#End Region

End Class

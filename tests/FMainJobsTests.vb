Imports System.IO
Imports System.Text
Imports CustomLangTools
Imports Dallaza.Communication
Imports Xunit

''' <summary>
''' Each job of the main window the way a user does it, on a fresh New from a stand-in that holds
''' no custom language (so every translation starts empty: 11 warnings, text 7 has no source).
''' </summary>
Public Class FMainJobsTests
    Implements IClassFixture(Of FMainFixture)

    ''' <summary>
    ''' The fixture is kept so tests can reach its scale, for example to silence it or to read its
    ''' port.
    ''' </summary>
    Private ReadOnly mFixture As FMainFixture
    Private ReadOnly f As FMain

    ''' <summary>
    ''' xUnit runs this for each test, so every test starts from a fresh New on the shared window,
    ''' with twelve texts and empty translations.
    ''' </summary>
    Public Sub New(ByVal fixture As FMainFixture)
        mFixture = fixture
        f = fixture.Open()
        ' The closer shuts any message that New raises so the click does not block.
        Using closer As New DialogCloser()
            f.btnNew.PerformClick()
        End Using
        ' The right list has one row for each text, twelve in all.
        Assert.Equal(12, f.ListBox2.Items.Count)
        ' The window's timer gives the toolbar, Import and Export back once the link is closed.
        Dim t As Stopwatch = Stopwatch.StartNew()
        ' The wait is capped at three seconds so a stuck link cannot hang the run, and DoEvents
        ' lets the window's timer run on this thread.
        Do Until f.btnExport.Enabled OrElse t.ElapsedMilliseconds > 3000
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' TextError holds one flag for each text, read by reflection, and the asserts treat 0 as fine,
    ''' 1 as a warning and 2 as an error.
    ''' </summary>
    Private Function Flags() As Integer()
        Return CType(GetPrivate(f, "TextError"), Integer())
    End Function

    ''' <summary>
    ''' Any control is clicked by name, the closer answers the dialogs with the given results, and
    ''' the shown dialogs come back as caption and text pairs.
    ''' </summary>
    Private Function Click(ByVal b As Object, ParamArray answers() As DialogResult) As String()
        Using closer As New DialogCloser(answers)
            CallByName(b, "PerformClick", CallType.Method)
            Return closer.Seen.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub GetSourceTexts_OfTheChosenLanguage_AndClearedOnALostLink()
        ' Index 1 picks a language other than the first, and its texts fill the left list starting
        ' with Peso.
        f.cmbLanguages.SelectedIndex = 1
        Assert.Equal({"CustomLangTools|Receptionion successfully!"}, Click(f.btnReadTexts))
        Assert.Equal("Peso", f.ListBox1.Items(0))
        Assert.Equal(12, f.ListBox1.Items.Count)
        ' The scale is sent SILENT so the next read fails, and Finally sends TALK so later tests
        ' find it answering again.
        mFixture.Scale.Send("SILENT,06")
        Try
            Assert.Equal({"CustomLangTools|A communication error has occured!"}, Click(f.btnReadTexts))
            ' After the failed read the source list is empty and the edit group is disabled.
            Assert.Empty(f.ListBox1.Items)
            Assert.False(f.GroupBox2.Enabled)
        Finally
            mFixture.Scale.Send("TALK")
        End Try
    End Sub

    <Fact>
    Public Sub EditTranslation_EnterCommitsOnlyMatchingPlaceholders()
        ' Selecting row 1 shows its source text with %5.2f and its limit of 12.
        f.ListBox2.SelectedIndex = 1
        Assert.Equal("Net %5.2f kg", f.txtSrcLangText.Text)
        Assert.Equal("Max Lenght: 12", f.lblMaxLenght.Text)
        Using closer As New DialogCloser()
            ' Netto %d lacks %5.2f, so Enter shows the error and the row stays empty.
            f.txtCustomLangText.Text = "Netto %d"
            PressKey(f.txtCustomLangText, Keys.Enter)
            Assert.Equal({"CustomLangTools|Invalid text!" & vbCrLf & "%5.2f missing."}, closer.Seen.ToArray())
        End Using
        Assert.Equal("", f.ListBox2.Items(1))
        f.txtCustomLangText.Text = "Netto %5.2f"
        PressKey(f.txtCustomLangText, Keys.Enter)
        Assert.Equal("Netto %5.2f", f.ListBox2.Items(1))
        ' A matching commit clears flag 1, and the warning count drops from 11 to 10.
        Assert.Equal(0, Flags()(1))
        Assert.Equal("Warnings (10)", f.rbtnWarnings.Text)
        ' Too long: committed, but the warning stays.
        f.ListBox2.SelectedIndex = 2
        ' The text is committed to row 2, but flag 1 and the warning text remain.
        f.txtCustomLangText.Text = "Tara lorda"
        PressKey(f.txtCustomLangText, Keys.Enter)
        Assert.Equal("Tara lorda", f.ListBox2.Items(2))
        Assert.Equal(1, Flags()(2))
        Assert.False(f.lblWarningText.Text = "")
    End Sub

    <Fact>
    Public Sub CopyToRight_SelectedAllAndByTheListMenus()
        ' Copying source row 2, Tare, fills an empty translation, so one warning goes and the
        ' count reads 10.
        f.ListBox1.SelectedIndex = 2
        f.btnCpySrcLang.PerformClick()
        Assert.Equal("Tare", f.ListBox2.Items(2))
        Assert.Equal("Warnings (10)", f.rbtnWarnings.Text)
        ' Copy to right and go on to the next warning.
        f.ListBox1.SelectedIndex = 3
        ' The menu handlers are private, so they are called by name with the form as sender.
        CallPrivate(f, "m_ListBox1MenuCopyToRightForwardToWrn_Click", f, EventArgs.Empty)
        ' The copied text keeps its trailing spaces, and the selection moves on to row 4.
        Assert.Equal("Zero error   ", f.ListBox2.Items(3))
        Assert.Equal(4, f.ListBox2.SelectedIndex)
        ' Copy, cut and paste on the right list.
        f.ListBox2.SelectedIndex = 2
        ' Cut empties row 2 and keeps Tare for the paste into row 5, which clears flag 5.
        CallPrivate(f, "m_ListBox2MenuCut_Click", f, EventArgs.Empty)
        Assert.Equal("", f.ListBox2.Items(2))
        f.ListBox2.SelectedIndex = 5
        CallPrivate(f, "m_ListBox2MenuPaste_Click", f, EventArgs.Empty)
        Assert.Equal("Tare", f.ListBox2.Items(5))
        Assert.Equal(0, Flags()(5))
        ' Only one match is found because row 2 was cut.
        CallPrivate(f, "m_ListBox2MenuFind_Click", f, EventArgs.Empty)
        Assert.Equal("Found: 1 times", f.lblSearchCustomLang.Text)
        ' Yes confirms the copy, after which both lists are equal and no warnings remain.
        Assert.Equal({"CustomLangTools|Copy all the texts in the custom language?"}, Click(f.btnCpyAllSrcLang, DialogResult.Yes))
        Assert.Equal(f.ListBox1.Items.Cast(Of Object)().ToArray(), f.ListBox2.Items.Cast(Of Object)().ToArray())
        Assert.Equal("Warnings (0)", f.rbtnWarnings.Text)
    End Sub

    <Fact>
    Public Sub NextAndPrevious_ByFilter_AndSectionsJumpToTheirFirstText()
        ' Filling row 1 leaves rows 0 and 2 flagged, so the moves below skip row 1.
        f.ListBox1.SelectedIndex = 1
        f.btnCpySrcLang.PerformClick()
        f.rbtnWarnings.Checked = True
        f.ListBox2.SelectedIndex = 0
        ' With the warnings filter, Down from row 0 passes over the filled row 1 and stops at row
        ' 2.
        f.btnDownCustomLang.PerformClick()
        Assert.Equal(2, f.ListBox2.SelectedIndex)
        f.btnUpCustomLang.PerformClick()
        Assert.Equal(0, f.ListBox2.SelectedIndex)
        ' Up from the first row wraps round to the last flagged row, 11.
        f.btnUpCustomLang.PerformClick()
        Assert.Equal(11, f.ListBox2.SelectedIndex)
        f.rbtnErrors.Checked = True
        ' No text is in error, so Down only reports the count, and the section box shows 2 for the
        ' current row.
        Assert.Equal({"CustomLangTools|0 error(s) found!"}, Click(f.btnDownCustomLang))
        Assert.Equal(2, f.cmbSections.SelectedIndex)
        ' Choosing section 1 selects its first text, row 4, and selecting row 9 sets the section
        ' back to 2.
        f.cmbSections.SelectedIndex = 1
        Assert.Equal(4, f.ListBox1.SelectedIndex)
        f.ListBox1.SelectedIndex = 9
        Assert.Equal(2, f.cmbSections.SelectedIndex)
    End Sub

    <Fact>
    Public Sub Scrolling_EitherList_KeepsTheOtherLevel()
        ' Four rows show, so the twelve texts scroll.
        f.ListBox1.Height = 4 * f.ListBox1.ItemHeight
        f.ListBox2.Height = 4 * f.ListBox2.ItemHeight
        ' Each pair sets TopIndex on one list and waits up to two seconds, pumping messages, for
        ' the other list to reach the same index.
        For Each scroll In {Tuple.Create(f.ListBox1, f.ListBox2, 6), Tuple.Create(f.ListBox2, f.ListBox1, 2)}
            scroll.Item1.TopIndex = scroll.Item3
            Dim t As Stopwatch = Stopwatch.StartNew()
            Do Until scroll.Item2.TopIndex = scroll.Item3 OrElse t.ElapsedMilliseconds > 2000
                Application.DoEvents()
            Loop
            Assert.Equal(scroll.Item3, scroll.Item2.TopIndex)
        Next
    End Sub

    <Fact>
    Public Sub Search_WithTheFindOptionsKeptInConfiguration()
        ' The find dialog is set and confirmed, and its options are saved to the configuration,
        ' which is read back to check them.
        Using closer As New DialogCloser()
            closer.OnDialog = Sub(d)
                                  Dim find = CType(d, FFind)
                                  find.checkboxWholeWords.Checked = True
                                  find.checkboxUppercase.Checked = False
                                  find.btnOk.PerformClick()
                              End Sub
            f.btnFind.PerformClick()
        End Using
        Dim cfg As Configuration = Configuration.DeSerializeConfiguration()
        Assert.True(cfg.WholeWords)
        ' With whole words on and case ignored, TARE finds Tare in row 2, but Tar is only part of
        ' a word and is not found.
        f.txtSearchSrcLang.Text = "TARE"
        f.btnSearchSrcLang.PerformClick()
        Assert.Equal("Found: 1 times", f.lblSearchSrcLang.Text)
        Assert.Equal(2, f.ListBox1.SelectedIndex)
        f.txtSearchSrcLang.Text = "Tar"
        Assert.Equal({"CustomLangTools|String not found!"}, Click(f.btnSearchSrcLang))
        Using closer As New DialogCloser()
            closer.OnDialog = Sub(d)
                                  Dim find = CType(d, FFind)
                                  find.checkboxWholeWords.Checked = False
                                  find.checkboxUppercase.Checked = True
                                  ' Case is now matched, whole words are off, and the search runs
                                  ' upward.
                                  find.rbtnUp.Checked = True
                                  find.btnOk.PerformClick()
                              End Sub
            f.btnFind.PerformClick()
        End Using
        cfg = Configuration.DeSerializeConfiguration()
        Assert.Equal({False, True, True}, {cfg.WholeWords, cfg.UppercaseWord, cfg.UpDirection})
        ' Searching up for e from row 6 stops at row 5.
        f.ListBox1.SelectedIndex = 6
        f.txtSearchSrcLang.Text = "e"
        f.btnSearchSrcLang.PerformClick()
        Assert.Equal(5, f.ListBox1.SelectedIndex)
        ' With case matched, ora does not find Ora in the right list.
        f.ListBox2.Items(9) = "Ora"
        f.txtSearchCustomLang.Text = "ora"
        Assert.Equal({"CustomLangTools|String not found!"}, Click(f.btnSearchCustomLang))
    End Sub

    <Fact>
    Public Sub IndexedTexts_ReplaceGoToAndRemove()
        ' Yes confirms the replace, and every warning is cleared once the empty translations hold
        ' index names.
        Assert.Equal({"CustomLangTools|Replace null texts with indexed texts?"}, Click(f.btnReplace, DialogResult.Yes))
        ' Ranked by source length: "Tare" (4) is t1 after the empty text 7 (t0).
        Assert.Equal("t1", f.ListBox2.Items(2))
        Assert.Equal("", f.ListBox2.Items(7))
        Assert.Equal("Warnings (0)", f.rbtnWarnings.Text)
        ' GoTo index 1 selects the row that holds t1, which is row 2.
        Using closer As New DialogCloser()
            closer.OnDialog = Sub(d)
                                  CType(d, FGoTo).txtIndex.Text = "1"
                                  CType(d, FGoTo).btnOk.PerformClick()
                              End Sub
            f.btnGoTo.PerformClick()
        End Using
        Assert.Equal(2, f.ListBox2.SelectedIndex)
        Using closer As New DialogCloser()
            closer.OnDialog = Sub(d)
                                  ' The type check lets the handler pass over the message box that
                                  ' follows an unknown index.
                                  If TypeOf d Is FGoTo Then
                                      CType(d, FGoTo).txtIndex.Text = "99"
                                      CType(d, FGoTo).btnOk.PerformClick()
                                  End If
                              End Sub
            f.btnGoTo.PerformClick()
            Assert.Equal("CustomLangTools|Indexed text 't99' not found!", closer.Seen.Last())
        End Using
        ' Remove, once confirmed, empties every indexed text, leaving no translation that is not
        ' empty.
        Click(f.btnRemove, DialogResult.Yes)
        Assert.Equal("", f.ListBox2.Items(2))
        Assert.Empty(f.ListBox2.Items.Cast(Of String)().Where(Function(t) t <> ""))
    End Sub

    ''' <summary>
    ''' The file dialog is recognised by its type name and answered with the given path, and
    ''' OpenProject answers No to the other questions the open raises.
    ''' </summary>
    Private Function SaveAs(ByVal file As String) As String()
        Using closer As New DialogCloser()
            closer.OnDialog = Sub(d) If d.GetType().Name.Contains("Dialog") Then ChooseFile(f.SaveFileDialog1, file)
            f.btnSaveAs.PerformClick()
            Return closer.Seen.ToArray()
        End Using
    End Function

    Private Function OpenProject(ByVal file As String) As String()
        Using closer As New DialogCloser(DialogResult.No)
            closer.OnDialog = Sub(d) If d.GetType().Name.Contains("Dialog") Then ChooseFile(f.OpenFileDialog1, file)
            f.btnOpen.PerformClick()
            Return closer.Seen.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub Project_SaveAsSaveAndOpen_RefusingABadLengthLine()
        Dim file As String = Path.Combine(NewFolder(), "demo.prj")
        f.ListBox2.Items(0) = "Peso"
        SaveAs(file)
        Dim lines() As String = IO.File.ReadAllLines(file)
        ' The file has six header lines, one line for each text, then a final line.
        Assert.Equal(6 + 12 + 1, lines.Length)
        Assert.Equal("DEMOSCL 010203", lines(0))
        ' The final line is the total length of all earlier lines, so lines of 14 and 20
        ' characters would give 34.
        Assert.Equal(lines.Take(lines.Length - 1).Sum(Function(l) l.Length).ToString(), lines.Last())
        f.ListBox2.Items(1) = "Netto %5.2f"
        f.btnSave.PerformClick()
        ' Save writes to the same file without a dialog, and each text line holds the source and
        ' the translation separated by a semicolon.
        Assert.Contains("Net %5.2f kg;Netto %5.2f", IO.File.ReadAllLines(file))

        ' Opening reloads both lists, turns on Verify and shows the header version 010203 as
        ' 01.02.03.
        OpenProject(file)
        Assert.Equal("Peso", f.ListBox2.Items(0))
        Assert.Equal("Netto %5.2f", f.ListBox2.Items(1))
        Assert.Equal(12, f.ListBox1.Items.Count)
        Assert.True(f.btnVerify.Enabled)
        Assert.Equal("DEMOSCL Ver:01.02.03", f.StatusBar1.Text)

        ' A wrong total on the last line makes Open refuse the file.
        lines(lines.Length - 1) = "1"
        IO.File.WriteAllLines(file, lines)
        Assert.Contains("CustomLangTools|Project not valid!", OpenProject(file))
    End Sub

    <Fact>
    Public Sub Csv_ExportThenImport_InTheCustomCodePage()
        ' The custom code page is set to 1251, so the export is read back with that encoding.
        f.cmbCodepages.SelectedIndex = f.cmbCodepages.FindString("1251")
        f.ListBox2.Items(0) = "Вес"
        Dim file As String = Path.Combine(NewFolder(), "texts.csv")
        Using closer As New DialogCloser()
            closer.OnDialog = Sub(d) If d.GetType().Name.Contains("Dialog") Then ChooseFile(f.SaveFileDialog1, file)
            f.btnExport.PerformClick()
        End Using
        Dim lines() As String = IO.File.ReadAllLines(file, Encoding.GetEncoding(1251))
        ' Each line holds the length limit, the source and the translation, for example
        ' 6;Weight;Вес.
        Assert.Equal("6;Weight;Вес", lines(0))
        ' Text 1 loses its %5.2f, text 4 loses %d, and text 5 gets a three-character translation
        ' within its limit of 6.
        lines(1) = "12;Net %5.2f kg;Netto sempre troppo lungo"
        lines(4) = "15;Print %d copies;Stampa copie"
        lines(5) = "6;Ticket;Чек"
        ' Text 3 has no line left in the file.
        IO.File.WriteAllLines(file, lines.Where(Function(l, i) i <> 3), Encoding.GetEncoding(1251))
        Using closer As New DialogCloser()
            closer.OnDialog = Sub(d) If d.GetType().Name.Contains("Dialog") Then ChooseFile(f.OpenFileDialog1, file)
            f.btnImport.PerformClick()
            ' Empty translations of texts with placeholders count as errors, as when sending.
            Assert.Equal("CustomLangTools|4 error(s) and 5 warning(s) found!", closer.Seen.Last())
        End Using
        Assert.Equal("Вес", f.ListBox2.Items(0))
        Assert.Equal("Netto sempre troppo lungo", f.ListBox2.Items(1))
        Assert.Equal("", f.ListBox2.Items(3))
        ' Flags: text 1 gets 2 for the missing placeholder, texts 2 and 3 stay empty with 1, text
        ' 4 gets 2, text 5 fits with 0, and the empty text 6 gets 2.
        Assert.Equal({0, 2, 1, 1, 2, 0, 2}, Flags().Take(7).ToArray())
    End Sub

    <Fact>
    Public Sub CheckVersion_SameScale_ThenAnotherVersionCarriesTranslationsOver()
        Dim file As String = Path.Combine(NewFolder(), "check.prj")
        f.ListBox2.Items(0) = "Peso"
        SaveAs(file)
        OpenProject(file)
        ' Verify is answered Yes and then OK, and against the scale of the saved version it
        ' reports success.
        Dim seen() As String = Click(f.btnVerify, DialogResult.Yes, DialogResult.OK)
        Assert.Equal("CustomLangTools|Versions check successfully!", seen.Last())

        ' A scale that reports version 01.03.00 makes Verify report a mismatch, yet Peso is
        ' carried into the new texts and the status bar shows the new version.
        Using other As New ScaleStandIn("DEMOSCL,01,03,00")
            WithScale(other, Sub()
                                 OpenProject(file)
                                 seen = Click(f.btnVerify, DialogResult.Yes, DialogResult.OK, DialogResult.OK)
                                 Assert.StartsWith("CustomLangTools|Saved version in the file does not match", seen(1))
                                 Assert.Equal("CustomLangTools|10 warning(s) found!", seen.Last())
                                 Assert.Equal("Peso", f.ListBox2.Items(0))
                                 Assert.Equal("DEMOSCL Ver:01.03.00", f.StatusBar1.Text)
                             End Sub)
        End Using
    End Sub

    ''' <summary>Runs a job with Port.xml pointing at another stand-in, then points it back.</summary>
    Private Sub WithScale(ByVal other As ScaleStandIn, ByVal job As Action)
        ' Port.xml is rewritten with the other listener's TCP port, and Finally restores the
        ' fixture's port even if the job fails.
        Dim port As New Rs232 With {.Port = 0, .IPAddress = "127.0.0.1", .TCPPort = other.Port}
        port.SerializePort("Port.xml")
        Try
            job()
        Finally
            Dim back As New Rs232 With {.Port = 0, .IPAddress = "127.0.0.1", .TCPPort = mFixture.Scale.Port}
            back.SerializePort("Port.xml")
        End Try
    End Sub

    <Fact>
    Public Sub New_OnAScaleWithoutEnglish_StartsFromItsFirstLanguage()
        Using other As New ScaleStandIn()
            ' Language 0 is GB and language 2 is EN, so New picks English at index 2, and once 2
            ' becomes RU, New starts from index 0.
            other.Send("LANGCODE,0,GB")
            other.Send("LANGCODE,2,EN")
            WithScale(other, Sub()
                                 ' No is the answer to whatever New asks while texts are loaded.
                                 Click(f.btnNew, DialogResult.No)
                                 Assert.Equal(2, f.cmbLanguages.SelectedIndex)
                                 other.Send("LANGCODE,2,RU")
                                 Click(f.btnNew, DialogResult.No)
                                 Assert.Equal(0, f.cmbLanguages.SelectedIndex)
                                 Assert.Equal("Weight", f.ListBox1.Items(0))
                             End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Language_FLanguageListsTheLanguageFiles_AndAsksToRestart()
        Dim listed As String() = Nothing
        Using closer As New DialogCloser(DialogResult.OK, DialogResult.No)
            closer.OnDialog = Sub(d)
                                  If TypeOf d Is FLanguage Then
                                      Dim lang = CType(d, FLanguage)
                                      ' The listed names are captured before Italiano is chosen,
                                      ' and the closer then answers OK and No, turning the restart
                                      ' down.
                                      listed = lang.cmbLanguageConf.Items.Cast(Of String)().ToArray()
                                      lang.cmbLanguageConf.SelectedItem = "Italiano"
                                      lang.btnOk.PerformClick()
                                  End If
                              End Sub
            f.btnLanguage.PerformClick()
            Assert.Equal("CustomLangTools|The selected language will be active the next time the application starts. Restart the application right now?", closer.Seen.Last())
        End Using
        Assert.Equal({"English", "Italiano"}, listed.OrderBy(Function(x) x).ToArray())
        ' After this run the saved configuration still names English.
        Assert.Equal("English", Configuration.DeSerializeConfiguration().Language)
    End Sub

    <Fact>
    Public Sub About_AndSaveRes_WritesTheResourceFile()
        Dim about As String = Nothing
        Using closer As New DialogCloser()
            ' The about box label is read before the closer shuts it.
            closer.OnDialog = Sub(d) about = CType(d, FInfo).lblInfo.Text
            f.btnAbout.PerformClick()
            Assert.Equal({"About|"}, closer.Seen.ToArray())
        End Using
        Assert.StartsWith(Dallaza.Product.ProductName & vbCrLf & "Version 1.0.0", about)

        Dim dir As String = NewFolder()
        f.txtCustomLangLbl.Text = "RU"
        f.cmbCodepages.SelectedIndex = f.cmbCodepages.FindString("1251")
        f.ListBox2.Items(0) = "Вес"
        ' The resource button is shown and enabled here so it can be clicked.
        f.btnSaveRes.Visible = True
        f.btnSaveRes.Enabled = True
        Using closer As New DialogCloser()
            closer.OnDialog = Sub(d)
                                  If TypeOf d Is FResource Then
                                      CType(d, FResource).txtFolder.Text = dir
                                      CType(d, FResource).btnSave.PerformClick()
                                  End If
                              End Sub
            f.btnSaveRes.PerformClick()
        End Using
        ' The file is named after the custom label RU and written in 1251, with a section header
        ' and then one line for each text, left empty where untranslated, so 12 texts and 3
        ' headers give 15 lines.
        Dim res() As String = IO.File.ReadAllLines(Path.Combine(dir, "RU.txt"), Encoding.GetEncoding(1251))
        Assert.Equal({"[Weighing]", "Вес", "", "", ""}, res.Take(5).ToArray())
        Assert.Equal("[Printing]", res(5))
        Assert.Equal(12 + 3, res.Length)
    End Sub

    <Fact>
    Public Sub Closing_WithTextsLoaded_AsksToSave_CancelKeepsTheWindow()
        Using closer As New DialogCloser(DialogResult.Cancel)
            ' Cancel on Save changes keeps the window open and not disposed.
            f.Close()
            Assert.Equal({"CustomLangTools|Save changes?"}, closer.Seen.ToArray())
        End Using
        Assert.False(f.IsDisposed)
        Assert.True(f.Visible)
    End Sub

    <Fact>
    Public Sub ExceptionInAHandler_ShowsFError()
        ' OnStartup of the application object is called by reflection before the failing click.
        Dim app As New CustomLangTools.My.MyApplication()
        CallPrivate(app, "OnStartup", New Microsoft.VisualBasic.ApplicationServices.StartupEventArgs(New ObjectModel.ReadOnlyCollection(Of String)(New List(Of String))))
        ' With the code page list emptied, the resource save is made to throw.
        f.cmbCodepages.Items.Clear()
        f.btnSaveRes.Enabled = True
        f.btnSaveRes.Visible = True
        Using closer As New DialogCloser(DialogResult.Retry)
            ' The message loop hands what a handler throws to Application.ThreadException.
            Try
                f.btnSaveRes.PerformClick()
            Catch ex As Exception
                ' PerformClick runs the handler directly, so the exception is caught here and
                ' passed on, and Retry answers the error window.
                Application.OnThreadException(ex)
            End Try
            Assert.Equal({"Application Error|"}, closer.Seen.ToArray())
        End Using
    End Sub
End Class

''' <summary>The rules the jobs rest on.</summary>
Public Class FMainRulesTests
    Implements IClassFixture(Of FMainFixture)

    Private ReadOnly f As FMain

    ''' <summary>
    ''' The window is opened without pressing New, because these tests only call its private
    ''' helpers.
    ''' </summary>
    Public Sub New(ByVal fixture As FMainFixture)
        f = fixture.Open()
    End Sub

    Private Function Cmp(ByVal s As String) As String()
        ' GetStringCmp returns the placeholders in order, or Nothing when there are none, and %%
        ' and %-3 count as placeholders.
        Return CType(CallPrivate(f, "GetStringCmp", s), String())
    End Function

    Private Function Check(ByVal translation As String, ByVal source As String) As String
        ' CheckString returns an empty string when the placeholders match, and otherwise returns a
        ' message.
        Return CStr(CallPrivate(f, "CheckString", translation, source))
    End Function

    <Fact>
    Public Sub Placeholders_MatchingMissingReorderedExtra()
        Assert.Equal({"%5.2f", "%d"}, Cmp("W=%5.2f kg %d"))
        Assert.Equal({"%%"}, Cmp("100%%"))
        Assert.Null(Cmp("none"))
        Assert.Equal({"%-3"}, Cmp("open %-3"))
        Assert.Equal("", Check("Peso %d: %s", "Weight %d: %s"))
        Assert.Equal("Invalid text!" & vbCrLf & "%d missing.", Check("Peso", "Weight %d"))
        ' Order matters, so %s %d against %d %s reports %d missing.
        Assert.Equal("Invalid text!" & vbCrLf & "%d missing.", Check("%s %d", "%d %s"))
        ' An extra copy of a placeholder asks to verify, and placeholders where the source has
        ' none ask for them to be removed.
        Assert.Equal("Invalid text!" & vbCrLf & "Verify formatting strings.", Check("%d %d", "%d"))
        Assert.Equal("Invalid text!" & vbCrLf & "Remove formatting strings.", Check("Peso %d", "Weight"))
    End Sub

    <Fact>
    Public Sub CText_CodePagesAndUnicodeEscapes()
        ' ToCodePage gives one character for each byte of the code page, and CodePageToUnicode
        ' reverses it.
        Dim bytes As String = CText.ToCodePage("Вес", 1251)
        Assert.Equal(New String() {ChrW(&HC2), ChrW(&HE5), ChrW(&HF1)}.Aggregate(Function(a, b) a & b), bytes)
        Assert.Equal("Вес", CText.CodePageToUnicode(bytes, 1251))
        Assert.Equal("é", CText.CodePageToUnicode(CText.ToCodePage("é", 1252), 1252))
        ' Code page 0 leaves the text unchanged, and a character that has no single-byte form
        ' throws OverflowException.
        Assert.Equal("Вес", CText.ToCodePage("Вес", 0))
        Assert.Throws(Of OverflowException)(Function() CText.CodePageToUnicode("中", 1252))
        ' Text that needs escaping starts with Chr(2), while text of Latin characters such as é
        ' passes through ToUnicode unchanged.
        Dim escaped As String = CText.ToUnicode("中" & ChrW(&H102))
        Assert.Equal(Chr(2), escaped.Substring(0, 1))
        Assert.Equal("中" & ChrW(&H102), CText.FromUnicode(escaped))
        Assert.Equal("plain é", CText.ToUnicode("plain é"))
        Assert.Equal("plain", CText.FromUnicode("plain"))
        ' A marker followed by a single character decodes to an empty string.
        Assert.Equal("", CText.FromUnicode(Chr(2) & "A"))
        ' Bytes 20 00 01 01: a zero byte next to a byte 1 comes back in its place.
        Assert.Equal(" " & ChrW(&H101), CText.FromUnicode(CText.ToUnicode(" " & ChrW(&H101))))
    End Sub

    <Fact>
    Public Sub CodePageStruct_NamesTheKnownPagesOnly()
        ' Only some code pages have names, and 1250 gives an empty string.
        Assert.Equal("Cyrillic", CodePageStruct.Text(1251))
        Assert.Equal("Thai", CodePageStruct.Text(874))
        Assert.Equal("", CodePageStruct.Text(1250))
    End Sub
End Class

Public Class FormsTests
    <Fact>
    Public Sub CommTraceListener_AppendsToAVisibleLogTrace()
        ' Writes reach the control later, so each check pumps messages until the text appears, and
        ' Finally removes the listener and clears LogTrace so later trace output does not reach
        ' this log.
        Using host As New Form(), log As New ULogTrace()
            host.Controls.Add(log)
            host.Show()
            Dim listener As New CommTraceListener()
            Trace.Listeners.Add(listener)
            Try
                CommTraceListener.LogTrace = log
                Trace.WriteLine("VER sent")
                Trace.Write("reply")
                Dim t As Stopwatch = Stopwatch.StartNew()
                Do While Not log.Text.Contains("reply") AndAlso t.ElapsedMilliseconds < 5000
                    Application.DoEvents()
                Loop
                ' WriteLine ends its text with CRLF, while Write adds nothing.
                Assert.Equal("VER sent" & vbCrLf & "reply", log.Text)
                ' Shown again, the log gets the next text; one written while hidden would come first.
                log.Visible = False
                Trace.Write("hidden")
                log.Visible = True
                Trace.Write("shown")
                t.Restart()
                Do While Not log.Text.Contains("shown") AndAlso t.ElapsedMilliseconds < 5000
                    Application.DoEvents()
                Loop
                Assert.Equal("VER sent" & vbCrLf & "reply" & "shown", log.Text)
            Finally
                Trace.Listeners.Remove(listener)
                CommTraceListener.LogTrace = Nothing
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub FBalloon_ShowsItsMessageAndClosesOnOk()
        Dim shown As String = Nothing
        ' The balloon is shown modally, and the closer reads its label and button and clicks OK,
        ' after which the balloon is no longer visible.
        Using closer As New DialogCloser(), balloon As New FBalloon("Scale connected", "Fine", 400, 300)
            closer.OnDialog = Sub(d)
                                  shown = CType(d, FBalloon).lblCom.Text & "/" & CType(d, FBalloon).btnOk.Text
                                  CType(d, FBalloon).btnOk.PerformClick()
                              End Sub
            balloon.ShowDialog()
            Assert.False(balloon.Visible)
        End Using
        Assert.Equal("Scale connected/Fine", shown)
    End Sub
End Class

' Option lines and imports come first, followed by the editing part of the main form. ListBox1
' holds the source texts and ListBox2 holds the custom texts for the same row numbers, and
' TextError keeps a TEXTSTAT for each ListBox2 row. The arrow buttons and GoToNextError search the
' rows in a circle for errors or warnings. The context menus move text between rows and the
' clipboard through CopyToRight. Replace, GoTo and Remove work on "t<number>" placeholders. A
' timer locks the toolbar while mComEnabled is set.
Option Strict Off
Option Explicit On

Imports System.Text

Partial Public Class FMain
	Inherits System.Windows.Forms.Form

#Region "Types"

	Private Enum FLAG
		ITALY
		ENGLAND
		FRANCE
		GERMANY
		SPAIN
	End Enum

	Private Enum MODELANG
		RESET
		ENGLISH
		COMBO
		CUSTOM
	End Enum

	''' <summary>
	''' The order of these values matters. The searches test "&gt; TEXTSTAT.OK" to mean warning or
	''' error, which depends on OK being the lowest value. GoToNextError also takes OK to mean
	''' "either kind".
	''' </summary>
	Private Enum TEXTSTAT
		OK
		WRN
		ERR
	End Enum

	''' <summary>
	''' Pairs a source-text length with its row number, so that sorting by length still shows which
	''' row each entry came from.
	''' </summary>
	Private Class IndexList
		Implements IComparable

		Public length As Integer
		Public index As Integer

		Sub New(ByVal len As Integer, ByVal i As Integer)
			MyBase.New()
			length = len
			index = i
		End Sub

		''' <summary>
		''' Only length is compared, so entries of equal length count as equal and Array.Sort may
		''' put them in any order. An argument that is not an IndexList makes CType throw. A Nothing
		''' argument fails when its length is read.
		''' </summary>
		Public Function CompareTo(ByVal obj As [Object]) As Integer Implements IComparable.CompareTo
			Dim other As IndexList
			other = CType(obj, IndexList)
			If (length > other.length) Then
				Return 1
			ElseIf (length < other.length) Then
				Return -1
			End If

			Return 0
		End Function

	End Class

#End Region

#Region "Vars"

#End Region

#Region "Default Text"

	''' <summary>
	''' Each default is passed to mDictionary.GetText together with a key that has the same name but
	''' starts with TXT_ instead of DTXT_.
	''' </summary>
	Private Const DTXT_MNULIST_CUT As String = "Cut"
	Private Const DTXT_MNULIST_COPY As String = "Copy"
	Private Const DTXT_MNULIST_PASTE As String = "Paste"

	Private Const DTXT_MNULIST_COPY_TORIGHT As String = "Copy to right"
	Private Const DTXT_MNULIST_COPY_TORIGHT_FORWARD_TOERRWRN As String = "Copy to right and forward to next error or warning"
	Private Const DTXT_MNULIST_COPY_TORIGHT_FORWARD_TOERR As String = "Copy to right and forward to next error"
	Private Const DTXT_MNULIST_COPY_TORIGHT_FORWARD_TOWRN As String = "Copy to right and forward to next warning"

	''' <summary>
	''' The {0} in these formats is filled by String.Format. The navigation buttons pass "0" when
	''' their search finds nothing.
	''' </summary>
	Private Const DTXT_ERRORS_FOUND As String = "{0} error(s) found!"
	Private Const DTXT_WARNINGS_FOUND As String = "{0} warning(s) found!"

	Private Const DTXT_ASK_REPLACE As String = "Replace null texts with indexed texts?"
	Private Const DTXT_REPLACE_ERROR As String = "Null texts not found!"

	Private Const DTXT_GOTO_NOFOUND As String = "Indexed text 't{0}' not found!"
	Private Const DTXT_GOTO_ERROR As String = "Indexed texts not found!"

	Private Const DTXT_ASK_REMOVE As String = "Remove indexed texts?"

#End Region

#Region "Frame events"

	''' <summary>
	''' Searches forward from the row after the selection and wraps at the end. cnt limits the
	''' search to one full pass, so the selected row itself is checked last. For example, with 5
	''' rows and row 2 selected, the order is 3, 4, 0, 1, 2.
	''' </summary>
	Private Sub btnDownCustomLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownCustomLang.Click
		Dim index As Integer
		Dim cnt As Integer
		Dim str As String
		Dim msg As String

		If ListBox2.Items.Count <= 0 Then
			Exit Sub
		End If

		cnt = 0
		index = 0
		' When nothing is selected, or the last row is selected, the search wraps and starts at
		' row 0.
		If ListBox2.SelectedIndex >= 0 AndAlso ListBox2.SelectedIndex <> ListBox2.Items.Count - 1 Then
			index = ListBox2.SelectedIndex + 1
		End If

		Do While cnt < ListBox2.Items.Count
			If TextError(index) > TEXTSTAT.OK Then
				' With rbtnBoth, any non-OK row matches in this first branch. With rbtnWarnings,
				' only WRN rows reach a match, in the ElseIf.
				If rbtnBoth.Checked OrElse (rbtnErrors.Checked AndAlso TextError(index) = TEXTSTAT.ERR) Then
					ListBox2.SelectedIndex = index
					Exit Sub
				ElseIf rbtnBoth.Checked OrElse (rbtnWarnings.Checked AndAlso TextError(index) = TEXTSTAT.WRN) Then
					ListBox2.SelectedIndex = index
					Exit Sub
				End If
			End If

			cnt += 1

			index += 1
			If index >= ListBox2.Items.Count Then
				index = 0
			End If
		Loop

		' The "0 found" message appears only in the Errors or Warnings mode. If rbtnBoth finds
		' nothing, the method ends without a message.
		If rbtnErrors.Checked Then
			msg = mDictionary.GetText("TXT_ERRORS_FOUND", DTXT_ERRORS_FOUND)
			str = String.Format(msg, "0")
			MessageBox.Show(str, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
		ElseIf rbtnWarnings.Checked Then
			msg = mDictionary.GetText("TXT_WARNINGS_FOUND", DTXT_WARNINGS_FOUND)
			str = String.Format(msg, "0")
			MessageBox.Show(str, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
		End If

	End Sub

	''' <summary>
	''' Mirrors btnDownCustomLang_Click but moves backward. With no selection, or row 0 selected,
	''' the search starts at the last row. For example, with 5 rows and row 0 selected, the order is
	''' 4, 3, 2, 1, 0.
	''' </summary>
	Private Sub btnUpCustomLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpCustomLang.Click
		Dim index As Integer
		Dim cnt As Integer
		Dim str As String
		Dim msg As String

		If ListBox2.Items.Count <= 0 Then
			Exit Sub
		End If

		cnt = 0
		index = ListBox2.Items.Count - 1
		If ListBox2.SelectedIndex > 0 Then
			index = ListBox2.SelectedIndex - 1
		End If

		Do While cnt < ListBox2.Items.Count
			If TextError(index) > TEXTSTAT.OK Then
				If rbtnBoth.Checked OrElse (rbtnErrors.Checked AndAlso TextError(index) = TEXTSTAT.ERR) Then
					ListBox2.SelectedIndex = index
					Exit Sub
				ElseIf rbtnBoth.Checked OrElse (rbtnWarnings.Checked AndAlso TextError(index) = TEXTSTAT.WRN) Then
					ListBox2.SelectedIndex = index
					Exit Sub
				End If
			End If

			cnt += 1

			index -= 1
			If index < 0 Then
				index = ListBox2.Items.Count - 1
			End If
		Loop

		If rbtnErrors.Checked Then
			msg = mDictionary.GetText("TXT_ERRORS_FOUND", DTXT_ERRORS_FOUND)
			str = String.Format(msg, "0")
			MessageBox.Show(str, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
		ElseIf rbtnWarnings.Checked Then
			msg = mDictionary.GetText("TXT_WARNINGS_FOUND", DTXT_WARNINGS_FOUND)
			str = String.Format(msg, "0")
			MessageBox.Show(str, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
		End If
	End Sub

	''' <summary>
	''' Polls mComEnabled and changes the controls only when the state flips. Import and export are
	''' turned back on according to TextsOk as it is at that moment.
	''' </summary>
	Private Sub tmrSerial_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSerial.Tick
		If mComEnabled Then
			If ToolStrip1.Enabled Then
				ToolStrip1.Enabled = False
				btnImport.Enabled = False
				btnExport.Enabled = False
			End If
		Else
			If Not ToolStrip1.Enabled Then
				ToolStrip1.Enabled = True
				btnImport.Enabled = TextsOk
				btnExport.Enabled = TextsOk
			End If
		End If
	End Sub

	''' <summary>
	''' A right-click first moves the selection to the row under the pointer. The menu handlers read
	''' ListBox1.SelectedIndex later, so they depend on this selection.
	''' </summary>
	Private Sub ListBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDown
		Dim menu As ContextMenu
		If e.Button = Windows.Forms.MouseButtons.Right AndAlso ListBox1.Items.Count > 0 Then
			menu = New ContextMenu()

			' IndexFromPoint gives ListBox.NoMatches (-1) below the last item, which clears the
			' selection, so no menu is shown.
			ListBox1.SelectedIndex = ListBox1.IndexFromPoint(e.Location)
			If ListBox1.SelectedIndex >= 0 Then
				menu.MenuItems.Add(mDictionary.GetText("TXT_MNULIST_COPY_TORIGHT", DTXT_MNULIST_COPY_TORIGHT), New EventHandler(AddressOf m_ListBox1MenuCopyToRight_Click))

				' Each forward entry is added only when CheckTexts returns False for its status.
				' The combined entry needs both calls to return False.
				If Not (Me.CheckTexts(TEXTSTAT.ERR) OrElse Me.CheckTexts(TEXTSTAT.WRN)) Then
					menu.MenuItems.Add(mDictionary.GetText("TXT_MNULIST_COPY_TORIGHT_FORWARD_TOERRWRN", DTXT_MNULIST_COPY_TORIGHT_FORWARD_TOERRWRN), New EventHandler(AddressOf m_ListBox1MenuCopyToRightForwardToErrWrn_Click))
				End If

				If Not Me.CheckTexts(TEXTSTAT.ERR) Then
					menu.MenuItems.Add(mDictionary.GetText("TXT_MNULIST_COPY_TORIGHT_FORWARD_TOERR", DTXT_MNULIST_COPY_TORIGHT_FORWARD_TOERR), New EventHandler(AddressOf m_ListBox1MenuCopyToRightForwardToErr_Click))
				End If

				If Not Me.CheckTexts(TEXTSTAT.WRN) Then
					menu.MenuItems.Add(mDictionary.GetText("TXT_MNULIST_COPY_TORIGHT_FORWARD_TOWRN", DTXT_MNULIST_COPY_TORIGHT_FORWARD_TOWRN), New EventHandler(AddressOf m_ListBox1MenuCopyToRightForwardToWrn_Click))
				End If

				menu.MenuItems.Add(mDictionary.GetText("TXT_MNULIST_COPY", DTXT_MNULIST_COPY), New EventHandler(AddressOf m_ListBox1MenuCopy_Click))
				menu.MenuItems.Add(mDictionary.GetText("TXT_MNULIST_FIND", "Find"), New EventHandler(AddressOf m_ListBox1MenuFind_Click))
				menu.Show(ListBox1, e.Location)
			End If
		End If
	End Sub

	Private Sub m_ListBox1MenuCopyToRight_Click(ByVal sender As Object, ByVal e As EventArgs)
		CopyToRight(txtSrcLangText.Text)
	End Sub

	''' <summary>
	''' Uses the same wrapping forward search as btnDownCustomLang_Click, but the filter comes from
	''' value. OK accepts WRN or ERR rows, ERR accepts only errors, and WRN accepts only warnings.
	''' For example, with value = WRN an ERR row is skipped. If nothing matches, the selection stays
	''' as it was and no message is shown.
	''' </summary>
	Private Sub GoToNextError(ByVal value As Integer)
		Dim index As Integer
		Dim cnt As Integer

		If ListBox2.Items.Count <= 0 Then
			Exit Sub
		End If

		cnt = 0
		index = 0
		If ListBox2.SelectedIndex >= 0 AndAlso ListBox2.SelectedIndex <> ListBox2.Items.Count - 1 Then
			index = ListBox2.SelectedIndex + 1
		End If

		Do While cnt < ListBox2.Items.Count
			If TextError(index) > TEXTSTAT.OK Then
				If value = TEXTSTAT.OK OrElse (value = TEXTSTAT.ERR AndAlso TextError(index) = TEXTSTAT.ERR) Then
					ListBox2.SelectedIndex = index
					Exit Do
				ElseIf value = TEXTSTAT.OK OrElse (value = TEXTSTAT.WRN AndAlso TextError(index) = TEXTSTAT.WRN) Then
					ListBox2.SelectedIndex = index
					Exit Do
				End If
			End If

			cnt += 1

			index += 1
			If index >= ListBox2.Items.Count Then
				index = 0
			End If
		Loop

	End Sub

	''' <summary>
	''' CopyToRight is called before GoToNextError moves the ListBox2 selection.
	''' </summary>
	Private Sub m_ListBox1MenuCopyToRightForwardToErrWrn_Click(ByVal sender As Object, ByVal e As EventArgs)
		CopyToRight(txtSrcLangText.Text)
		GoToNextError(TEXTSTAT.OK)
	End Sub

	Private Sub m_ListBox1MenuCopyToRightForwardToErr_Click(ByVal sender As Object, ByVal e As EventArgs)
		CopyToRight(txtSrcLangText.Text)
		GoToNextError(TEXTSTAT.ERR)
	End Sub

	Private Sub m_ListBox1MenuCopyToRightForwardToWrn_Click(ByVal sender As Object, ByVal e As EventArgs)
		CopyToRight(txtSrcLangText.Text)
		GoToNextError(TEXTSTAT.WRN)
	End Sub

	''' <summary>
	''' Clipboard.SetText rejects an empty string, so an empty row clears the clipboard instead.
	''' </summary>
	Private Sub m_ListBox1MenuCopy_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim str As String

		str = CType(ListBox1.Items(ListBox1.SelectedIndex), String)
		If str = "" Then
			Clipboard.Clear()
		Else
			Clipboard.SetText(str)
		End If
	End Sub

	Private Sub m_ListBox1MenuFind_Click(ByVal sender As Object, ByVal e As EventArgs)
		' Trailing spaces are cut off so that they do not become part of the search term.
		txtSearchSrcLang.Text = RTrim(CType(ListBox1.Items(ListBox1.SelectedIndex), String))
		ListBox1Search()
	End Sub

	Private Sub ListBox2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox2.MouseDown
		Dim menu As ContextMenu
		If e.Button = Windows.Forms.MouseButtons.Right AndAlso ListBox2.Items.Count > 0 Then
			menu = New ContextMenu()

			ListBox2.SelectedIndex = ListBox2.IndexFromPoint(e.Location)
			If ListBox2.SelectedIndex >= 0 Then
				menu.MenuItems.Add(mDictionary.GetText("TXT_MNULIST_CUT", DTXT_MNULIST_CUT), New EventHandler(AddressOf m_ListBox2MenuCut_Click))

				menu.MenuItems.Add(mDictionary.GetText("TXT_MNULIST_COPY", DTXT_MNULIST_COPY), New EventHandler(AddressOf m_ListBox2MenuCopy_Click))

				menu.MenuItems.Add(mDictionary.GetText("TXT_MNULIST_PASTE", DTXT_MNULIST_PASTE), New EventHandler(AddressOf m_ListBox2MenuPaste_Click))

				menu.MenuItems.Add(mDictionary.GetText("TXT_MNULIST_FIND", "Find"), New EventHandler(AddressOf m_ListBox2MenuFind_Click))
				menu.Show(ListBox2, e.Location)
			End If
		End If
	End Sub

	''' <summary>
	''' Puts the row on the clipboard the same way Copy does, then passes an empty string to
	''' CopyToRight.
	''' </summary>
	Private Sub m_ListBox2MenuCut_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim str As String

		str = CType(ListBox2.Items(ListBox2.SelectedIndex), String)
		If str = "" Then
			Clipboard.Clear()
		Else
			Clipboard.SetText(str)
		End If

		CopyToRight("")
	End Sub

	Private Sub m_ListBox2MenuCopy_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim str As String

		str = CType(ListBox2.Items(ListBox2.SelectedIndex), String)
		If str = "" Then
			Clipboard.Clear()
		Else
			Clipboard.SetText(str)
		End If
	End Sub

	Private Sub m_ListBox2MenuPaste_Click(ByVal sender As Object, ByVal e As EventArgs)

		' Clipboard.GetText returns an empty string when the clipboard holds no text.
		CopyToRight(Clipboard.GetText())
	End Sub

	Private Sub m_ListBox2MenuFind_Click(ByVal sender As Object, ByVal e As EventArgs)
		txtSearchCustomLang.Text = RTrim(CType(ListBox2.Items(ListBox2.SelectedIndex), String))
		ListBox2Search()
	End Sub

	''' <summary>
	''' Fills blank custom rows with a placeholder "t&lt;rank&gt;". The rank is the row's position
	''' after the rows are sorted by source-text length, so shorter sources get smaller numbers. For
	''' example, with source lengths 5, 2, 8 the sorted order is rows 1, 0, 2, so a blank row 1
	''' becomes "t0" and a blank row 0 becomes "t1".
	''' </summary>
	Private Sub btnReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReplace.Click
		Dim found As Boolean
		Dim index As Integer
		Dim rank As Integer
		Dim str As String
		Dim msg As String
		' Sized from ListBox2 before the empty check. When the count is 0, the bound of -1 gives
		' an empty array.
		Dim ranks(ListBox2.Items.Count - 1) As IndexList

		If ListBox1.Items.Count <= 0 OrElse ListBox2.Items.Count <= 0 Then
			Exit Sub
		End If

		msg = mDictionary.GetText("TXT_ASK_REPLACE", DTXT_ASK_REPLACE)
		If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
			Exit Sub
		End If

		found = False
		For index = 0 To ListBox2.Items.Count - 1
			' Reads ListBox1 for every ListBox2 row, so ListBox1 must hold at least as many items
			' as ListBox2.
			ranks(index) = New IndexList(ListBox1.Items.Item(index).ToString.Length, index)
		Next
		Array.Sort(ranks)

		For index = 0 To ListBox2.Items.Count - 1
			If RTrim(ListBox2.Items.Item(index).ToString) = "" Then
				' found is set for any blank row, even one that the length check below leaves
				' unchanged.
				found = True

				' Finds where this row ended up in the sorted ranks. Each row number appears
				' exactly once there, so the loop always stops on it.
				For rank = 0 To ListBox2.Items.Count - 1
					If ranks(rank).index = index Then
						Exit For
					End If
				Next

				str = "t" + rank.ToString()
				' A placeholder longer than its source text is not written. That row stays blank
				' and keeps its status.
				If str.Length <= ListBox1.Items.Item(index).ToString.Length Then
					ListBox2.Items.Item(index) = str
					TextError(index) = TEXTSTAT.OK
				End If
			End If
		Next

		SetErrorsGroupBox()

		ListBox1.Refresh()

		If Not found Then
			msg = mDictionary.GetText("TXT_REPLACE_ERROR", DTXT_REPLACE_ERROR)
			MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End If
	End Sub

	''' <summary>
	''' A negative Index from the dialog skips the search. found means some row starts with "t", so
	''' the two messages tell "no placeholders at all" apart from "this number is missing".
	''' </summary>
	Private Sub btnGoTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGoTo.Click
		Dim dlg As FGoTo
		Dim index As Integer
		Dim found As Boolean
		Dim wantedId As Integer
		Dim str, str2 As String
		Dim textid As Integer
		Dim msg As String

		If ListBox1.Items.Count <= 0 OrElse ListBox2.Items.Count <= 0 Then
			Exit Sub
		End If

		dlg = New FGoTo()

		found = False
		dlg.ShowDialog(Me)
		wantedId = dlg.Index
		dlg.Dispose()
		If dlg.Index >= 0 Then
			For index = 0 To ListBox2.Items.Count - 1
				str = ListBox2.Items.Item(index).ToString
				If str.StartsWith("t") Then
					found = True

					str = str.Remove(0, 1)
					' The text after the "t" must parse as a whole integer. "t007" matches id 7,
					' while "tea" still sets found but never matches.
					If Integer.TryParse(str, textid) Then
						If textid = wantedId Then
							ListBox2.SelectedIndex = index
							Exit Sub
						End If
					End If
				End If
			Next

			If Not found Then
				msg = mDictionary.GetText("TXT_GOTO_ERROR", DTXT_GOTO_ERROR)
				MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Else
				msg = mDictionary.GetText("TXT_GOTO_NOFOUND", DTXT_GOTO_NOFOUND)
				str2 = String.Format(msg, wantedId.ToString)
				MessageBox.Show(str2, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			End If
		End If
	End Sub

#End Region

#Region "Form events"

	Private Sub cmbSections_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSections.SelectedIndexChanged
		' ChangeSectionEvent set to False silences this handler. SectionStartText maps a section
		' index to its first ListBox1 row.
		If ListBox1.Items.Count <= 0 OrElse Not ChangeSectionEvent OrElse cmbSections.SelectedIndex < 0 Then
			Exit Sub
		End If

		ListBox1.SelectedIndex = SectionStartText(cmbSections.SelectedIndex)
	End Sub

	Private Sub txtCustomLangLbl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCustomLangLbl.KeyPress
		Dim c As Char

		' Backspace must pass through unchanged, or deleting would be blocked.
		If e.KeyChar = ControlChars.Back Then
			Exit Sub
		End If

		' Letters are upper-cased with the invariant culture, and any key outside A to Z is
		' swallowed, including control keys other than backspace and non-ASCII letters.
		c = Char.ToUpper(e.KeyChar, System.Globalization.CultureInfo.InvariantCulture)
		If c < "A"c OrElse c > "Z"c Then
			e.Handled = True
		Else
			e.KeyChar = c
		End If

	End Sub

	''' <summary>
	''' Rebuilds the text from letters only, upper-cased, which also covers pasted text.
	''' Char.IsLetter accepts non-ASCII letters, which the KeyPress handler rejects.
	''' </summary>
	Private Sub txtCustomLangLbl_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCustomLangLbl.TextChanged

		Dim s As String = ""
		For i As Integer = 0 To txtCustomLangLbl.Text.Length - 1
			If Char.IsLetter(txtCustomLangLbl.Text.Chars(i)) Then
				s = s & Char.ToUpper(txtCustomLangLbl.Text.Chars(i), System.Globalization.CultureInfo.InvariantCulture)
			End If
		Next
		txtCustomLangLbl.Text = s

	End Sub

	Private Sub FMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		' When AskSave returns False, closing is cancelled and the form stays open.
		If Not AskSave() Then
			e.Cancel = True
		End If
	End Sub

	Private Sub btnSaveRes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveRes.Click
		Dim codepage As Integer
		Dim dlg As FResource
		' Val reads the leading number of the first CodepageLen characters and gives 0 when none
		' is there. For example, the item "850 ..." with CodepageLen 3 gives 850. A selection is
		' required, because index -1 would throw.
		codepage = Val(cmbCodepages.Items.Item(cmbCodepages.SelectedIndex).ToString.Substring(0, CodepageLen))
		dlg = New FResource(cmbSections.Items, ListBox1.Items, ListBox2.Items, SectionStartText, codepage, txtCustomLangLbl.Text)
		dlg.ShowDialog()
	End Sub

	Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
		If ListBox2.Items.Count <= 0 Then
			Exit Sub
		End If

		If MessageBox.Show(mDictionary.GetText("TXT_ASK_REMOVE", DTXT_ASK_REMOVE), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
			' Matches a whole row made of "t", digits and optional trailing whitespace, the form
			' that btnReplace_Click writes. The match is case-sensitive, so "T12" and "t12x" are
			' kept.
			Dim pattern As New System.Text.RegularExpressions.Regex("^t\d+\s*$")
			For i As Integer = 0 To ListBox2.Items.Count - 1
				' With Option Strict Off, the item is converted to a String implicitly.
				Dim Line As String = ListBox2.Items(i)
				Dim m As System.Text.RegularExpressions.Match = pattern.Match(Line)
				If m.Success Then
					ListBox2.Items(i) = ""
				End If
			Next
		End If
	End Sub

#End Region

End Class

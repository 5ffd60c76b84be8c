Imports System.IO

''' <summary>
''' Saves the custom language as a resource file: asks for the folder, then writes
''' "&lt;label&gt;.txt" in the custom code page, each section's name in brackets followed by its
''' translated texts in order.
''' </summary>
Public Class FResource
    Inherits System.Windows.Forms.Form

    Private Const DTXT_RESOURCE_FNAME As String = "Save resource"
    Private Const DTXT_RESOURCE_FOLDER As String = "Folder"
    Private Const DTXT_RESOURCE_SAVE As String = "Save"
    Private Const DTXT_RESOURCE_CANCEL As String = "Cancel"
    Private Const DTXT_RESOURCE_SAVED As String = "Resource saved in {0}"

    Friend txtFolder As New TextBox
    Friend WithEvents btnBrowse As New Button
    Friend WithEvents btnSave As New Button
    Friend btnCancel As New Button

    Private mSections As ComboBox.ObjectCollection
    Private mCustomTexts As ListBox.ObjectCollection
    Private mSectionStart() As Integer
    Private mCodepage As Integer
    Private mLabel As String
    Private mDictionary As Dallaza.Dictionary.Dictionary

    Public Sub New(ByVal sections As ComboBox.ObjectCollection, ByVal source_texts As ListBox.ObjectCollection, ByVal custom_texts As ListBox.ObjectCollection, ByVal section_start() As Integer, ByVal codepage As Integer, ByVal label As String)
        MyBase.New()
        mSections = sections
        mCustomTexts = custom_texts
        mSectionStart = section_start
        mCodepage = codepage
        mLabel = label
        mDictionary = FMain.Dictionary
        Text = mDictionary.GetText("TXT_RESOURCE_FNAME", DTXT_RESOURCE_FNAME)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(420, 80)
        Dim lbl As New Label With {.Text = mDictionary.GetText("TXT_RESOURCE_FOLDER", DTXT_RESOURCE_FOLDER)}
        lbl.SetBounds(10, 12, 60, 20)
        txtFolder.SetBounds(75, 10, 300, 22)
        txtFolder.Text = Application.StartupPath
        btnBrowse.SetBounds(380, 9, 30, 24)
        btnBrowse.Text = "..."
        btnSave.SetBounds(240, 45, 80, 26)
        btnSave.Text = mDictionary.GetText("TXT_RESOURCE_SAVE", DTXT_RESOURCE_SAVE)
        btnCancel.SetBounds(330, 45, 80, 26)
        btnCancel.Text = mDictionary.GetText("TXT_RESOURCE_CANCEL", DTXT_RESOURCE_CANCEL)
        btnCancel.DialogResult = DialogResult.Cancel
        CancelButton = btnCancel
        Controls.AddRange(New Control() {lbl, txtFolder, btnBrowse, btnSave, btnCancel})
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        Using dlg As New FolderBrowserDialog With {.SelectedPath = txtFolder.Text}
            If dlg.ShowDialog(Me) = DialogResult.OK Then txtFolder.Text = dlg.SelectedPath
        End Using
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Dim file As String = txtFolder.Text & Path.DirectorySeparatorChar & mLabel.Trim() & ".txt"
        Using w As New StreamWriter(file, False, System.Text.Encoding.GetEncoding(mCodepage))
            For s As Integer = 0 To mSections.Count - 1
                Dim last As Integer = If(s < mSections.Count - 1, mSectionStart(s + 1), mCustomTexts.Count) - 1
                w.WriteLine("[" & mSections(s).ToString() & "]")
                For i As Integer = mSectionStart(s) To Math.Min(last, mCustomTexts.Count - 1)
                    w.WriteLine(mCustomTexts(i).ToString())
                Next
            Next
        End Using
        MessageBox.Show(String.Format(mDictionary.GetText("TXT_RESOURCE_SAVED", DTXT_RESOURCE_SAVED), file), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        DialogResult = DialogResult.OK
    End Sub
End Class

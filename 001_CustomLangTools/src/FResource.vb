Imports System.IO

''' <summary>
''' Saves the custom language as a resource file: asks for the folder, then writes
''' "&lt;label&gt;.txt" in the custom code page, each section's name in brackets followed by its
''' translated texts in order.
''' </summary>
Public Class FResource

#Region "Local vars"
    ''' <summary>
    ''' Taken from FMain.Dictionary in FResource_Load and used there for the captions and again in
    ''' btnSave_Click for the message after saving.
    ''' </summary>
    Private mDictionary As Dallaza.Dictionary.Dictionary
    Private mSections As ComboBox.ObjectCollection
    Private mCustomTexts As ListBox.ObjectCollection
    ''' <summary>
    ''' Index in mCustomTexts where each section begins. A section runs up to one before the next
    ''' section's start, and the last section runs to the end of the list.
    ''' </summary>
    Private mSectionStart() As Integer
    Private mCodepage As Integer
    Private mLabel As String
#End Region

#Region "Constants"
    Private Const DTXT_RESOURCE_FNAME As String = "Save resource"
    Private Const DTXT_RESOURCE_FOLDER As String = "Folder"
    Private Const DTXT_RESOURCE_SAVE As String = "Save"
    Private Const DTXT_RESOURCE_CANCEL As String = "Cancel"
    Private Const DTXT_RESOURCE_SAVED As String = "Resource saved in {0}"
#End Region

#Region "New"
    Public Sub New(ByVal sections As ComboBox.ObjectCollection, ByVal source_texts As ListBox.ObjectCollection, ByVal custom_texts As ListBox.ObjectCollection, ByVal section_start() As Integer, ByVal codepage As Integer, ByVal label As String)
        MyBase.New()
        InitializeComponent()
        mSections = sections
        mCustomTexts = custom_texts
        mSectionStart = section_start
        mCodepage = codepage
        mLabel = label
    End Sub
#End Region

    Private Sub FResource_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mDictionary = FMain.Dictionary
        Me.Text = mDictionary.GetText("TXT_RESOURCE_FNAME", DTXT_RESOURCE_FNAME)
        Me.lblFolder.Text = mDictionary.GetText("TXT_RESOURCE_FOLDER", DTXT_RESOURCE_FOLDER)
        Me.btnSave.Text = mDictionary.GetText("TXT_RESOURCE_SAVE", DTXT_RESOURCE_SAVE)
        Me.btnCancel.Text = mDictionary.GetText("TXT_RESOURCE_CANCEL", DTXT_RESOURCE_CANCEL)

        'Preset folder
        Me.txtFolder.Text = Application.StartupPath
    End Sub

#Region "Control events"
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Using dlg As New FolderBrowserDialog With {.SelectedPath = Me.txtFolder.Text}
            If dlg.ShowDialog(Me) = DialogResult.OK Then Me.txtFolder.Text = dlg.SelectedPath
        End Using
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' The path is the folder, a separator, the trimmed label and ".txt". For example, folder
        ' "C:\Out" with label " it " gives "C:\Out\it.txt".
        Dim file As String = Me.txtFolder.Text & Path.DirectorySeparatorChar & mLabel.Trim() & ".txt"
        ' Passing False for append overwrites any earlier file of that name. The text is encoded
        ' in the custom code page rather than the writer's default.
        Using w As New StreamWriter(file, False, System.Text.Encoding.GetEncoding(mCodepage))
            For s As Integer = 0 To mSections.Count - 1
                ' With section starts {0, 3, 7} and 10 custom texts, section 0 ends at 2, section
                ' 1 ends at 6, and the last section ends at 10 - 1 = 9.
                Dim last As Integer = If(s < mSections.Count - 1, mSectionStart(s + 1), mCustomTexts.Count) - 1
                ' The bracketed header is written even when the section has no texts, so every
                ' entry of mSections appears in the file.
                w.WriteLine("[" & mSections(s).ToString() & "]")
                ' Math.Min stops the loop at the last existing text. If a section's start lies
                ' past its end, the loop runs zero times and only the header is written.
                For i As Integer = mSectionStart(s) To Math.Min(last, mCustomTexts.Count - 1)
                    w.WriteLine(mCustomTexts(i).ToString())
                Next
            Next
        End Using
        ' The message comes after the Using block has closed the file, so it reports a file that
        ' is already fully written.
        MessageBox.Show(String.Format(mDictionary.GetText("TXT_RESOURCE_SAVED", DTXT_RESOURCE_SAVED), file), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Setting DialogResult closes the modal form, and the caller sees OK.
        Me.DialogResult = DialogResult.OK
    End Sub
#End Region

End Class

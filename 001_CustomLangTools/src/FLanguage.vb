' Fills a combo box with the names of the .ini files in the Language folder under the startup
' directory, skipping any named LANGUAGES, and preselects the dictionary's current language. The
' form title is looked up in the shared dictionary from FMain. The chosen name is exposed through
' Language: OK stores the combo text, while Cancel keeps the value captured at load.
Imports System.IO
Imports Dallaza.Dictionary

Public Class FLanguage

#Region "Fields"
    Private mDictionary As Dictionary
    Private mLanguage As String
    Const DTXT_LANGUAGE_FNAME As String = "LANGUAGE"
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub FLanguage_Load(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles MyBase.Load

        'Call the dictionary and set its text.
        mDictionary = FMain.Dictionary
        Me.Text = mDictionary.GetText("TXT_LANGUAGE_FNAME", DTXT_LANGUAGE_FNAME)

        'find available *.ini files
        Dim files As String() = Directory.GetFiles(Path.Combine(Application.StartupPath, "Language"), "*.ini")
        Dim fname As String
        Dim fpath As String
        Dim split As String()
        Dim langfound As Boolean = False
        Dim cnt As Integer = 0

        'go through the ini files
        For Each fpath In files
            'shorten fname ( ~/dir.../name.ext >> name.ext >> name )
            fname = fpath
            split = fname.Split(Path.DirectorySeparatorChar)
            fname = split(split.Length - 1)
            If InStr(fname, ".ini") <> 0 Then
                ' InStr is 1-based, so "German.ini" gives 7 and Substring(0, 6) yields "German".
                fname = fname.Substring(0, InStr(fname, ".ini") - 1)
            End If

            'if it is not the language config file, add it to the combobox
            If fname.ToUpper = "LANGUAGES" Then
            Else
                cmbLanguageConf.Items.Add(fname)
                If fname = mDictionary.Language Then
                    langfound = True
                End If
                cnt += 1
            End If
        Next
        ' If no usable .ini file exists, "English" is added so the combo is never empty and
        ' SelectedIndex 0 below stays valid.
        If cnt = 0 Then
            cmbLanguageConf.Items.Add("English")
        End If
        If langfound Then
            cmbLanguageConf.Text = mDictionary.Language
        Else
            ' If the current language has no file, the first listed entry is selected instead.
            cmbLanguageConf.SelectedIndex = 0
        End If
        mLanguage = cmbLanguageConf.Text
    End Sub


    Public ReadOnly Property Language() As String
        Get
            Return mLanguage
        End Get
    End Property

    Private Sub btnOk_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles btnOk.Click
        mLanguage = cmbLanguageConf.Text
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class

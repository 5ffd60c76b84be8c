''' <summary>
''' Help settings are shared for the whole application, so Init must run before Show or
''' HelpAvailable. Until then both do nothing.
''' </summary>
Public Class Help
    Private Shared mFilesPath As String = "" ' path to help files
    Private Shared mLanguage As String = "" ' currently used Windows language

    ''' <summary>
    ''' Initializes the help system.
    ''' </summary>
    ''' <param name="filespath">Path to the files.</param>
    ''' <param name="language">Language to define extension of the files.</param>
    Public Shared Sub Init(ByVal filespath As String, ByVal language As String)
        mFilesPath = filespath
        mLanguage = language
    End Sub

    ''' <summary>
    ''' Show the topic based on given argument.
    ''' </summary>
    ''' <param name="title">Title of the dialog.</param>
    ''' <param name="argument">Name of the file.</param>
    Public Shared Sub Show(ByVal title As String, ByVal argument As String)
        ' An empty path means help is off: nothing is shown and no error is reported.
        If mFilesPath = "" Then Exit Sub

        ' The language-specific file is tried first. With path "C:\h", argument "FMain" and
        ' language "DE", that is "C:\h\FMainDE.html", then "C:\h\FMain.html".
        Dim filename As String = mFilesPath & "\" & argument & mLanguage & ".html"
        Dim HelpFile As String = ""

        ' Find the file
        If IO.File.Exists(filename) Then
            HelpFile = filename
        Else
            filename = mFilesPath & "\" & argument & ".html"
            If IO.File.Exists(filename) Then
                HelpFile = filename
            End If
        End If

        ' When neither file exists the call returns without showing anything.
        If HelpFile <> "" Then
            ' Open the file into dialog
            Dim dialog As New FHtmlHelp(title, HelpFile)
            dialog.ShowDialog()
            dialog.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Check if the given help file exists.
    ''' </summary>
    ''' <param name="argument">Name of the help file (typically name of the form).</param>
    ''' <returns>True if the requested file exists.</returns>
    Public Shared Function HelpAvailable(ByVal argument As String) As Boolean
        Dim help As Boolean = False
        If mFilesPath = "" Then Return help

        ' Set filename
        Dim filename As String = mFilesPath & "\" & argument & mLanguage & ".html"

        ' Find the file
        If IO.File.Exists(filename) Then
            help = True
        Else
            filename = mFilesPath & "\" & argument & ".html"
            If IO.File.Exists(filename) Then
                help = True
            End If
        End If

        Return help
    End Function
End Class

''' <summary>
''' Help dialog opened by Help.Show: shows one HTML file in a WebBrowser under the given title.
''' </summary>
Public Class FHtmlHelp

#Region "Local vars"
    Private mTitle As String
    Friend ReadOnly HelpFile As String
#End Region

#Region "New"
    ''' <summary>
    ''' Only stores the arguments; FHtmlHelp_Load applies them once the designer layout exists.
    ''' </summary>
    Public Sub New(ByVal title As String, ByVal helpFile As String)
        MyBase.New()
        InitializeComponent()
        mTitle = title
        Me.HelpFile = helpFile
    End Sub
#End Region

    Private Sub FHtmlHelp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = mTitle
        Me.Browser.Navigate(New Uri(IO.Path.GetFullPath(HelpFile.Replace("\"c, IO.Path.DirectorySeparatorChar))))
    End Sub

End Class

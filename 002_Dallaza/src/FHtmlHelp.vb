''' <summary>
''' Help dialog opened by Help.Show: shows one HTML file in a WebBrowser under the given title.
''' </summary>
Public Class FHtmlHelp
    Inherits System.Windows.Forms.Form

    Friend WithEvents Browser As System.Windows.Forms.WebBrowser
    Friend ReadOnly HelpFile As String

    Public Sub New(ByVal title As String, ByVal helpFile As String)
        MyBase.New()
        Me.HelpFile = helpFile
        Me.Text = title
        Me.Size = New Size(640, 480)
        Me.StartPosition = FormStartPosition.CenterParent
        Browser = New System.Windows.Forms.WebBrowser()
        Browser.Dock = DockStyle.Fill
        Me.Controls.Add(Browser)
        Browser.Navigate(New Uri(IO.Path.GetFullPath(helpFile.Replace("\"c, IO.Path.DirectorySeparatorChar))))
    End Sub
End Class

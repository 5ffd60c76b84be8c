' Stand-in for the outside zip component dnzip102interop.CGZipFilesClass that FError's report
' uses: the same members, making the zip with the framework's System.IO.Compression.
Imports System.IO
Imports System.IO.Compression

Namespace dnzip102interop
    Public Class CGZipFilesClass
        Private ReadOnly mFiles As New List(Of String)

        Public Property ZipFileName As String
        ''' <summary>True stores each file under its name alone, False under its whole path.</summary>
        Public Property IgnorePath As Boolean

        Public Sub AddFile(ByVal file As String)
            mFiles.Add(file)
        End Sub

        ''' <summary>Writes ZipFileName with every added file that exists.</summary>
        Public Sub MakeZipFile()
            Using zip As ZipArchive = ZipFile.Open(ZipFileName, ZipArchiveMode.Create)
                For Each f As String In mFiles
                    If Not File.Exists(f) Then Continue For
                    Dim name As String = f.Replace("\"c, "/"c)
                    name = If(IgnorePath, name.Substring(name.LastIndexOf("/"c) + 1), name.TrimStart("/"c))
                    zip.CreateEntryFromFile(f, name)
                Next
            End Using
        End Sub
    End Class
End Namespace

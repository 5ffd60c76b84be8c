Imports System.IO
Imports Dallaza
Imports Xunit

Public Class HelpTests
    <Fact>
    Public Sub Help_PrefersTheLanguageFileThenThePlainOneAndIsSilentWhenOff()
        Dim dir As String = NewFolder()
        File.WriteAllText(Path.Combine(dir, "FMainIT.html"), "<p>it</p>")
        File.WriteAllText(Path.Combine(dir, "FInfo.html"), "<p>plain</p>")
        ' An empty folder turns help off, so even FMain, whose file exists, is reported as having
        ' no help.
        Help.Init("", "IT")
        Assert.False(Help.HelpAvailable("FMain"))
        ' With the folder and language IT set, FMain resolves to FMainIT.html, FInfo has no IT
        ' file and falls back to FInfo.html, and FGoTo has neither file.
        Help.Init(dir, "IT")
        Assert.True(Help.HelpAvailable("FMain"))
        Assert.True(Help.HelpAvailable("FInfo"))
        Assert.False(Help.HelpAvailable("FGoTo"))

        Dim shown As New List(Of String)
        Using closer As New DialogCloser()
            ' Each help window is handed here before the closer closes it, so the file it was
            ' opened with can be recorded.
            closer.OnDialog = Sub(f) shown.Add(CType(f, FHtmlHelp).HelpFile)
            Help.Show("Main help", "FMain")
            Help.Show("Info help", "FInfo")
            ' FGoTo has no file, so Show opens no window, and Seen holds only the two earlier
            ' windows.
            Help.Show("None", "FGoTo")
            Assert.Equal({"Main help|", "Info help|"}, closer.Seen.ToArray())
        End Using
        ' FMain gets the language-specific file and FInfo gets the plain one, each joined to the
        ' folder with a backslash.
        Assert.Equal({dir & "\FMainIT.html", dir & "\FInfo.html"}, shown.ToArray())
    End Sub
End Class

Public Class ProductTests
    ''' <summary>Product loads once a process: the flag is cleared so this test reads its own file.</summary>
    Private Shared Sub Unload()
        GetType(Product).GetField("mLoaded", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, False)
    End Sub

    <Fact>
    Public Sub LoadProduct_ReadsProductIniBesideTheExecutable()
        Dim shipped As String = Path.Combine(StartupFolder, "Product.ini")
        ' The shipped Product.ini is kept as raw bytes and written back in Finally, so the file
        ' beside the executable is restored even when an assertion fails.
        Dim original() As Byte = File.ReadAllBytes(shipped)
        Try
            LoadFromTestFile()
        Finally
            File.WriteAllBytes(shipped, original)
            ' Clearing the flag after the restore makes the next reader load the restored file and
            ' not the test values.
            Unload()
        End Try
    End Sub

    Private Sub LoadFromTestFile()
        Unload()
        Using bmp As New Bitmap(4, 4)
            ' A 4x4 image is written beside the executable so ProductImage has a file to load, and
            ' its width of 4 is checked below.
            bmp.Save(Path.Combine(StartupFolder, "product-test.png"), Imaging.ImageFormat.Png)
        End Using
        ' Lines end in bare line feeds, and Fax and the icon are left out so that their empty and
        ' Nothing defaults are checked.
        WriteText(Path.Combine(StartupFolder, "Product.ini"),
            "[PRODUCT]" & vbLf & "ProductName=Test Product" & vbLf & "Company=Example Company" & vbLf &
            "Email=info@example.com" & vbLf & "Phone=000" & vbLf & "ProductImage=product-test.png" & vbLf &
            "WCZeroKeyLocation=10, 20" & vbLf & "WCZeroKeySize=3,4,5" & vbLf & "NetUpdate=1" & vbLf)
        Product.LoadProduct()
        Assert.Equal("Test Product", Product.ProductName)
        Assert.Equal("Example Company", Product.Company)
        Assert.Equal("info@example.com", Product.Email)
        Assert.Equal("", Product.Fax)
        Assert.Equal(4, Product.ProductImage.Width)
        Assert.Null(Product.ProductIcon)
        Assert.Equal(New Point(10, 20), Product.WCZeroKeyLocation)
        ' The location has two numbers and parses as (10, 20), but the size has three numbers and
        ' comes back as (-1, -1).
        Assert.Equal(New Size(-1, -1), Product.WCZeroKeySize)
        Assert.True(Product.NetUpdate)
        Assert.False(Product.IsCustom)
        ' Loaded once: a changed file is not read again.
        WriteText(Path.Combine(StartupFolder, "Product.ini"), "[PRODUCT]" & vbLf & "ProductName=Other" & vbLf)
        Product.LoadProduct()
        Assert.Equal("Test Product", Product.ProductName)
    End Sub
End Class

Public Class HexEncodingTests
    <Fact>
    Public Sub GetBytes_SkipsNonHexAndAnOddLastDigit()
        Dim hex As New HexEncoding()
        Dim discarded As Integer
        ' Trace: A0 makes the byte A0, '-' is not a hex digit and is dropped, and B is an odd last
        ' digit and is dropped too, so discarded is 2.
        Assert.Equal(New Byte() {&HA0}, hex.GetBytes("A0-B", discarded))
        Assert.Equal(2, discarded)
        ' Three digits count as one byte, because only full pairs are counted.
        Assert.Equal(1, hex.GetByteCount("A0B"))
        ' Lower-case input is accepted, and ToString writes the bytes back in upper case.
        Assert.Equal("0AFF", hex.ToString(hex.GetBytes("0aff", discarded)))
        ' Input with no hex digit at all gives an empty array.
        Assert.Empty(hex.GetBytes("zz", discarded))
    End Sub

    <Fact>
    Public Sub HexDigitsAndFormat()
        Dim hex As New HexEncoding()
        Assert.True(hex.IsHexFormat("09afAF"))
        Assert.False(hex.IsHexFormat("0G"))
        ' An empty string counts as hex format.
        Assert.True(hex.IsHexFormat(""))
        Assert.Equal(CByte(15), hex.HexToByte("F"))
        ' One digit gives its value, 15 for F, while three digits throw ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() hex.HexToByte("ABC"))
    End Sub
End Class

Imports System.IO
Imports CustomLangTools
Imports Dallaza.Communication
Imports Xunit

''' <summary>
''' The main window as MyApplication creates it (My.Forms' default FMain), against the scale
''' stand-in that Port.xml beside the executable points at.
''' </summary>
Public Class FMainFixture
    Implements IDisposable

    Public ReadOnly Scale As New ScaleStandIn()
    ''' <summary>
    ''' The window most recently opened by Open; tests keep using it until the next Open disposes
    ''' it.
    ''' </summary>
    Public Form As FMain

    ''' <summary>A fresh main window in the given language, connected to the stand-in.</summary>
    Public Function Open(Optional ByVal language As String = "English") As FMain
        ' Disposing the previous window makes the My.Forms default instance build a new FMain on
        ' the next access, so the new window reads the Port.xml and configuration written below
        ' instead of keeping the old state.
        If Form IsNot Nothing Then Form.Dispose()
        Dim port As New Rs232 With {.Port = 0, .IPAddress = "127.0.0.1", .TCPPort = Scale.Port}
        port.SerializePort("Port.xml")
        ' The language has to be saved before the window is created so that its texts load from
        ' that language's dictionary.
        Dim cfg As New Configuration With {.Language = language}
        cfg.SerializeConfiguration()
        Form = CustomLangTools.My.MyProject.Forms.FMain
        Form.Show()
        ' Processes the messages queued by Show so the window's load handling has run before the
        ' caller asserts on its controls.
        Application.DoEvents()
        Return Form
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then Form.Dispose()
        Scale.Dispose()
    End Sub
End Class

Public Class FMainTests
    Implements IClassFixture(Of FMainFixture)

    ''' <summary>
    ''' The shared fixture, handed in by xUnit through the constructor.
    ''' </summary>
    Private ReadOnly mFixture As FMainFixture

    Public Sub New(ByVal fixture As FMainFixture)
        mFixture = fixture
    End Sub

    ''' <summary>New: reads everything from the stand-in, answering the closing message.</summary>
    Private Function OpenNew(Optional ByVal language As String = "English") As FMain
        Dim f As FMain = mFixture.Open(language)
        Using closer As New DialogCloser()
            ' Clicking New must produce exactly one message, the success box; any other dialog or
            ' an error text would make this equality fail.
            f.btnNew.PerformClick()
            Assert.Equal({"CustomLangTools|Receptionion successfully!"}, closer.Seen.ToArray())
        End Using
        Return f
    End Function

    <Fact>
    Public Sub MainWindow_LoadsItsTextsFromTheDictionary()
        Dim f As FMain = mFixture.Open()
        Assert.Equal("Source Language", f.GroupBox1.Text)
        ' Before New is clicked the status bar reports that communication is off.
        Assert.Equal("Communication disabled", f.StatusBar1.Text)
        ' Open disposes the English window, so this is a new window reading the Italian
        ' dictionary.
        f = mFixture.Open("Italiano")
        Assert.Equal("Lingua sorgente", f.GroupBox1.Text)
        Assert.Equal("Invia testi", f.btnSendCustomTexts.Text)
        Assert.Equal("Apri progetto", f.btnOpen.ToolTipText)
    End Sub

    <Fact>
    Public Sub New_ReadsSectionsLanguagesCodePagesHeaderAndBothLists()
        Dim f As FMain = OpenNew()
        Assert.Equal({"Weighing", "Printing", "Setup"}, f.cmbSections.Items.Cast(Of String)().ToArray())
        Assert.Equal({"English", "Italiano", "Russian"}, f.cmbLanguages.Items.Cast(Of String)().ToArray())
        Assert.Equal(0, f.cmbLanguages.SelectedIndex)
        Assert.Equal("1252 (Latin I)", f.cmbCodepages.Text)
        Assert.Equal(3, f.cmbCodepages.Items.Count)
        ' ListBox1 holds the source texts and ListBox2 the custom-language texts, one row each;
        ' before any send the custom rows are empty.
        Assert.Equal(12, f.ListBox1.Items.Count)
        Assert.Equal("Net %5.2f kg", f.ListBox1.Items(1))
        Assert.Equal(12, f.ListBox2.Items.Count)
        Assert.Equal("", f.ListBox2.Items(0))
        Assert.Equal("DEMOSCL Ver:01.02.03", f.StatusBar1.Text)
        Assert.True(f.GroupBox2.Enabled)
    End Sub

    <Fact>
    Public Sub SendTexts_ThenGetTexts_ReadsTheCustomLanguageBack()
        Dim f As FMain = OpenNew()
        ' Typed in lower case, but read back below as "XY".
        f.txtCustomLangLbl.Text = "xy"
        f.txtCustomLangDescr.Text = "Cyrillic test"
        ' Code page 1251 is chosen so that the Cyrillic text in the first row can be encoded for
        ' the scale.
        f.cmbCodepages.SelectedIndex = f.cmbCodepages.FindString("1251")
        For i As Integer = 0 To f.ListBox1.Items.Count - 1
            ' Row 0 gets a Cyrillic text and every other row copies its source text.
            f.ListBox2.Items(i) = If(i = 0, "Вес", CStr(f.ListBox1.Items(i)))
        Next
        ' The first dialog is answered Yes and the second OK; any further dialog gets OK by
        ' default, and only the last message is checked.
        Using closer As New DialogCloser(DialogResult.Yes, DialogResult.OK)
            f.btnSendCustomTexts.PerformClick()
            Assert.Equal("CustomLangTools|Transmission successfully!", closer.Seen.Last())
        End Using
        f = OpenNew()
        Assert.Equal("XY", f.txtCustomLangLbl.Text)
        Assert.Equal("Cyrillic test", f.txtCustomLangDescr.Text)
        Assert.StartsWith("1251", f.cmbCodepages.Text)
        ' RTrim is needed because the text read back carries trailing padding.
        Assert.Equal("Вес", RTrim(CStr(f.ListBox2.Items(0))))
        Assert.Equal("Net %5.2f kg", CStr(f.ListBox2.Items(1)))
    End Sub

    <Fact>
    Public Sub CommunicationSettings_SavesPortXml()
        Dim f As FMain = mFixture.Open()
        Using closer As New DialogCloser()
            ' Sets the TCP port in the settings dialog and confirms it before the closer would
            ' close it.
            closer.OnDialog = Sub(d)
                                  Dim cfg = CType(d, FSerialPortConfig)
                                  cfg.numTcpPort.Value = 4321
                                  cfg.btnOk.PerformClick()
                              End Sub
            f.btnSerialPortConfiguration.PerformClick()
            ' The settings window is not a message box, so its recorded message part is empty.
            Assert.Equal({"Communication|"}, closer.Seen.ToArray())
        End Using
        Assert.Equal("TCP 127.0.0.1:4321", Rs232.DeSerializePort().ToString())
    End Sub
End Class

Imports System.IO
Imports Dallaza.Dictionary
Imports Xunit

''' <summary>Dallaza.Dictionary through the native profile stand-in.</summary>
Public Class DictionaryTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder, filled by the
    ''' constructor.
    ''' </summary>
    Private ReadOnly mDir As String = NewFolder()

    Public Sub New()
        ' The list has a comment line, entries of the form name;code;code page;LCID list, an LCID
        ' 'x' that is not a number, an entry with an empty code and no LCIDs, and a GROUPS section
        ' of name;code page;code.
        WriteText(Path.Combine(mDir, "Languages.ini"),
            "[LANGUAGES]" & vbLf & "; a comment line" & vbLf & "1=English;EN;1252;1033,2057" & vbLf &
            "2=Russian;RU;1251;x,1049" & vbLf & "3=Deutsch;;1252" & vbLf &
            "[GROUPS]" & vbLf & "1=Western;1252;WE" & vbLf & "2=Cyrillic;1251;CY" & vbLf)
        ' The English file has a commented key, a key and value padded with spaces, a pipe pattern
        ' and a 600-character value, which test trimming, pipe handling and the read limit.
        WriteText(Path.Combine(mDir, "English.ini"),
            "[english]" & vbLf & "; HELLO=commented" & vbLf & "  Hello = Hello world  " & vbLf &
            "PIPES=a|b||c||" & vbLf & "LANGUAGE_NAME=English" & vbLf & "LONG=" & New String("x"c, 600) & vbLf)
        ' The Russian file is written in code page 1251, the page the list gives Russian, so
        ' reading it back checks decoding.
        WriteText(Path.Combine(mDir, "Russian.ini"), "[Russian]" & vbLf & "HELLO=Привет" & vbLf & "LANGUAGE_NAME=Русский" & vbLf, 1251)
    End Sub

    <Fact>
    Public Sub GetText_ReadsKeysIgnoringCaseAndFallsBackToDefault()
        ' The language is passed as ENGLISH while the section is [english], and the padded key
        ' still reads as Hello world.
        Dim d As New Dictionary(mDir & "\English.ini", "ENGLISH")
        Assert.Equal("Hello world", d.GetText("HELLO", "default"))
        Assert.Equal("default", d.GetText("MISSING", "default"))
        ' The 600-character value comes back as 511 characters.
        Assert.Equal(511, d.GetText("LONG", "").Length)
        ' A missing file and a Nothing language both give the default.
        Assert.Equal("fallback", New Dictionary(mDir & "\None.ini", "English").GetText("HELLO", "fallback"))
        Assert.Equal("fallback", New Dictionary(mDir & "\English.ini", Nothing).GetText("HELLO", "fallback"))
    End Sub

    <Fact>
    Public Sub GetText_TurnsSinglePipeIntoNewLineAndKeepsDoublePipeAsPipe()
        Dim d As New Dictionary(mDir & "\English.ini", "English")
        ' A single pipe becomes CRLF and a doubled pipe becomes one pipe.
        Assert.Equal("a" & vbCrLf & "b|c", d.GetText("PIPES", ""))
        ' The default value goes through the same conversion when the key is missing.
        Assert.Equal("x" & vbCrLf & "y", d.GetText("MISSING", "x|y"))
    End Sub

    <Fact>
    Public Sub GetText_DecodesWithTheLanguageCodePage()
        Dim d As New Dictionary(mDir & "\Russian.ini", "Russian")
        Assert.Equal("Привет", d.GetText("HELLO", ""))
    End Sub

    <Fact>
    Public Sub LanguageInfo_FindsByNameOrIdIgnoringCase()
        Dim ini As String = mDir & "\Languages.ini"
        Dim en = Dictionary.LanguageInfoFromName(ini, "english")
        Assert.Equal("1", en.LanguageID)
        Assert.Equal("EN", en.LanguageCode)
        Assert.Equal(1252, en.LanguageWindCode)
        ' Only numeric LCIDs are kept, so for Russian the 'x' is skipped and 1049 is left.
        Assert.Equal(New List(Of Integer) From {1033, 2057}, en.LanguageLCID)
        Dim ru = Dictionary.LanguageInfoFromID(ini, "2")
        Assert.Equal("Russian", ru.LanguageName)
        Assert.Equal(New List(Of Integer) From {1049}, ru.LanguageLCID)
        ' An unknown name or a missing file gives Nothing.
        Assert.Null(Dictionary.LanguageInfoFromName(ini, "Klingon"))
        Assert.Null(Dictionary.LanguageInfoFromID(mDir & "\Missing.ini", "1"))
    End Sub

    <Fact>
    Public Sub EmptyCodeOrCodePage_LeavesTheOtherFieldsInPlace()
        Dim de = Dictionary.LanguageInfoFromID(mDir & "\Languages.ini", "3")
        ' Deutsch has an empty code and no LCID list, yet its code page 1252 is still read.
        Assert.Equal("", de.LanguageCode)
        Assert.Equal(1252, de.LanguageWindCode)
        Dim dir As String = NewFolder()
        ' Here the code page field is empty while the code PL is kept.
        WriteText(Path.Combine(dir, "Languages.ini"), "[LANGUAGES]" & vbLf & "1=Plain;PL;" & vbLf)
        WriteText(Path.Combine(dir, "Plain.ini"), "[Plain]" & vbLf & "HELLO=Hi" & vbLf)
        Assert.Equal("PL", Dictionary.LanguageInfoFromName(dir & "\Languages.ini", "Plain").LanguageCode)
        ' A language with no code page in the list still has its file read.
        Assert.Equal("Hi", New Dictionary(dir & "\Plain.ini", "Plain").GetText("HELLO", ""))
    End Sub

    <Fact>
    Public Sub AvailableLanguages_SortsByNameAndReadsLocalNames()
        Dim all = Dictionary.AvailableLanguages(mDir & "\Languages.ini")
        ' The entries come back ordered by name, not by their IDs.
        Assert.Equal({"Deutsch", "English", "Russian"}, all.Select(Function(l) l.LanguageName).ToArray())
        ' ToString gives the LANGUAGE_NAME from each language's own file, and Deutsch, which has
        ' no file, shows its list name.
        Assert.Equal({"Deutsch", "English", "Русский"}, all.Select(Function(l) l.ToString()).ToArray())
        ' Passing True keeps only languages whose file exists, so Deutsch drops out.
        Dim usable = Dictionary.AvailableLanguages(mDir & "\Languages.ini", True)
        Assert.Equal({"English", "Russian"}, usable.Select(Function(l) l.LanguageName).ToArray())
        ' A missing list file gives an empty collection.
        Assert.Empty(Dictionary.AvailableLanguages(mDir & "\Missing.ini"))
    End Sub

    <Fact>
    Public Sub AvailableLanguageGroups_ReadsNameCodePageAndCode()
        Dim groups = Dictionary.AvailableLanguageGroups(mDir & "\Languages.ini")
        Assert.Equal(2, groups.Count)
        ' The groups keep file order, so index 1 is the second entry, Cyrillic.
        Assert.Equal("Cyrillic", groups(1).LanguageName)
        Assert.Equal(1251, groups(1).LanguageWindCode)
        Assert.Equal("CY", groups(1).LanguageCode)
    End Sub

    <Fact>
    Public Sub LanguageId_GivesTheKeyOrEmpty()
        ' The name is matched regardless of case, the entry's key comes back, and no match gives
        ' an empty string.
        Assert.Equal("2", Dictionary.LanguageId(mDir & "\Languages.ini", "RUSSIAN"))
        Assert.Equal("", Dictionary.LanguageId(mDir & "\Languages.ini", "Klingon"))
    End Sub
End Class

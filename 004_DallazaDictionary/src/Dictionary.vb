' Looks up translated texts in an INI dictionary whose section name is the language name. It also
' reads a languages table from the [LANGUAGES] and [GROUPS] sections of another INI file. GetText
' fetches a raw value and converts it from the language's Windows code page to Unicode. It finds
' that code page with LanguageInfoFromName in Languages.ini beside the dictionary, then turns
' single "|" into line breaks. The shared lookups parse pairs from
' APIs.GetPrivateProfileSectionWrapper into SLanguage objects. AvailableLanguages opens one
' Dictionary per language to fetch its local display name.
Imports System.Text

Public Class Dictionary

	' member variables
	' set as read only, since there are other interfaces to access settings
	Private mDictionaryFile As String
	''' <summary>
	''' Serves as the INI section name in GetText; when it is Nothing every lookup returns the
	''' default text unchanged.
	''' </summary>
	Private mLanguage As String

	' constructor
	Public Sub New(ByVal DictionaryFile As String, ByVal Language As String)
		Me.mDictionaryFile = DictionaryFile
		Me.mLanguage = Language
	End Sub

	' get dictionary file
	Public ReadOnly Property DictionaryFile() As String
		Get
			Return Me.mDictionaryFile
		End Get
	End Property
	
	''' <summary>
	''' The API copies DefaultText into the buffer when the key is missing, so the default also goes
	''' through the code page conversion and "|" handling below.
	''' </summary>
	Public Function GetText(ByVal Key As String, ByVal DefaultText As String) As String

		'if nothing was set exit and return the default text
		If Me.mLanguage Is Nothing Then
			Return DefaultText
		End If

		Dim s As String = New String(vbNullChar, 512)
		Dim result As Integer = APIs.GetPrivateProfileString( Me.mLanguage, Key, DefaultText, s, Len(s), Me.mDictionaryFile)
		' The text ends at the first null; if the buffer holds none, s becomes empty.
		Dim n As Integer = InStr(s, vbNullChar)
		If n = 0 then
			s = ""
		Else
       		s = s.Substring(0, n - 1)
		End If
		
		If s.Length > 0 Then
			' correctly handle the non unicode encodings
			Dim langinfo As SLanguage = Dictionary.LanguageInfoFromName(New IO.FileInfo(Me.mDictionaryFile).Directory.FullName + "\Languages.ini", Me.mLanguage)
			' When Languages.ini is missing or has no entry for this language, the text is kept
			' without conversion.
			If Not langinfo Is Nothing Then
                Dim sourceEncoding As Encoding = Encoding.GetEncoding(langinfo.LanguageWindCode)
                Dim targetEncoding As Encoding = Encoding.Unicode
                ' Each character code becomes one byte. A character above 255 is one that the
                ' system code page made of a byte above 127, and Asc gives that byte back.
                Dim sourceBytes(s.Length - 1) As Byte
                For i As Integer = 0 To s.Length - 1
                    sourceBytes(i) = CByte(If(AscW(s(i)) > 255, Asc(s(i)), AscW(s(i))))
				Next
				Dim bytes() As Byte = Encoding.Convert(sourceEncoding, targetEncoding, sourceBytes)
				s = targetEncoding.GetString(bytes)
			End If
			
			' replace different options in .ini
   	    	Dim lines As String()
			Dim value As String = s
   	    	Dim sResult As String = ""
   	    	Dim len As Integer = 0
   	    	' Splits on "||" first: InStr gives a 1-based position, so Substring(0, index-1) is
   	    	' the part before the pair and Substring(index+1) skips both bars.
   	    	While value.Length > 0
   	    		Dim index As Integer = InStr(value, "||")
   	    		if index > 0
					ReDim preserve lines(len)
   	    			lines(len) = value.Substring(0, index-1)
					len += 1
					value = value.Substring(index+1)
				Else
					ReDim preserve lines(len)
					lines(len) = value
					len += 1
					value = ""
			    End If
			End While
			
			' Within each piece a single "|" becomes CRLF, and pieces are rejoined with one "|",
			' so "a|b||c" becomes "a", a line break, then "b|c".
			For i As Integer = 0 To lines.Length - 1
				lines(i) = lines(i).Replace("|", Chr(13) + Chr(10))
			    sResult += lines(i)
				If (i < lines.Length - 1) Then
					sResult += "|"
				End If
			Next

			s = sResult
		End If

		Return s
	End Function
	
	Public ReadOnly Property Language() As String
		Get
			Return Me.mLanguage
		End Get
	End Property
	
	''' <summary>
	''' One entry of the languages table, built by the shared lookups below; lists of them sort by
	''' LanguageName and display by LocalLanguageName.
	''' </summary>
	Class SLanguage
		Implements IComparable
		Public LanguageName As String
		Public LocalLanguageName As String
		Public LanguageID As String
		Public LanguageCode As String
		Public LanguageWindCode As Integer
		Public LanguageLCID As List(Of Integer)

		''' <summary>
		''' Orders by LanguageName with VB string comparison, which List.Sort in AvailableLanguages
		''' relies on; any argument that is not an SLanguage, Nothing included, throws
		''' ArgumentException.
		''' </summary>
		Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
			Dim op As SLanguage = TryCast(obj, SLanguage)
   
   			If Not (op is Nothing ) Then
				If  LanguageName > op.LanguageName Then
				    Return 1
				End If

    			If LanguageName < op.LanguageName Then
        			Return -1
    			End If

    			Return 0
			Else
  			  	Throw New ArgumentException("object is not a SLanguage")
			End If
		End Function
		
		Public Overrides Function ToString() As String
			Return Me.LocalLanguageName
		End Function
	End Class
	
	''' <summary>
	''' Returns the first [LANGUAGES] entry whose name field matches langname case-insensitively, or
	''' Nothing when the file, the section or a match is absent. Values read "name;code;code
	''' page[;lcid,lcid...]" and need at least three fields, because line(1) and line(2) are read
	''' unconditionally.
	''' </summary>
	Public Shared Function LanguageInfoFromName(ByVal inifile As String, ByVal langname As String) As SLanguage
		Dim res As SLanguage = Nothing
		
		If Not IO.File.Exists(inifile) Then
			Return Nothing
		End If
		
		Dim pairs() As APIs.Pair = APIs.GetPrivateProfileSectionWrapper("LANGUAGES", inifile)
		If pairs Is Nothing OrElse pairs.Length <= 0 Then
			Return res
		End If
		
    	For Each p As APIs.Pair In pairs
            ' StringSplitOptions.None keeps empty fields so positions stay fixed; "Name;xx;;"
            ' leaves an empty code page, so LanguageWindCode stays 0, and no LCIDs.
            Dim line() As String = p.value.Split(New String() {";"},StringSplitOptions.None)
            ' code and lcid
            If(line(0).ToUpper() = langname.ToUpper()) Then
            	res = New SLanguage
            	res.LanguageID = p.key
            	res.LanguageName = line(0)
            	res.LanguageCode = line(1)
            	' A code page that isn't numeric throws InvalidCastException; an empty one stays 0.
            	If line(2) <> "" Then res.LanguageWindCode = line(2)
            	If line.Length > 3 AndAlso line(3) <> "" Then
            		Dim lcidlist() As String = line(3).Split( New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            		' Tokens that aren't integers are skipped, so "12,x,7" gives {12, 7};
            		' LanguageLCID stays Nothing if no token parses.
            		For Each lcid As String In lcidlist
    					Dim found As Integer
			        	If Integer.TryParse(lcid, found) Then
				        	If res.LanguageLCID is Nothing Then res.LanguageLCID = New List(Of Integer)
				        	res.LanguageLCID.Add(found)
				        End If
            		Next
            	End If
            	exit for
            End If
    	Next
    	Return res	
	End Function
	
	''' <summary>
	''' Parses exactly as LanguageInfoFromName does, but matches the entry key against langID
	''' case-insensitively.
	''' </summary>
	Public Shared Function LanguageInfoFromID(ByVal inifile As String, ByVal langID As String) As SLanguage
		Dim res As SLanguage = Nothing
		
		If Not IO.File.Exists(inifile) Then
			Return Nothing
		End If
		
		Dim pairs() As APIs.Pair = APIs.GetPrivateProfileSectionWrapper("LANGUAGES", inifile)
		If pairs Is Nothing OrElse pairs.Length <= 0 Then
			Return res
		End If
		
    	For Each p As APIs.Pair In pairs            
            Dim line() As String = p.value.Split(New String() {";"},StringSplitOptions.None)
            If(p.key.ToUpper = langID.ToUpper)
            	res = New Dictionary.SLanguage
            	res.LanguageID = p.key
            	res.LanguageName = line(0)
            	res.LanguageCode = line(1)
            	If line(2) <> "" Then res.LanguageWindCode = line(2)
            	If line.Length > 3 AndAlso line(3) <> "" Then
            		Dim lcidlist() As String = line(3).Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            		For Each lcid As String In lcidlist
			        	Dim found As Integer
			        	If Integer.TryParse(lcid, found) Then
	    					If res.LanguageLCID is Nothing Then res.LanguageLCID = New List(Of Integer)
				        	res.LanguageLCID.Add(found)
				        End If
            		Next
            	End If
            	Exit for
            End If
    	Next
    	Return res	
	End Function
	
	''' <summary>
	''' Builds one SLanguage per [LANGUAGES] entry, sorted by LanguageName; a missing file or
	''' section gives an empty list rather than Nothing.
	''' </summary>
	Public Shared Function AvailableLanguages(ByVal inifile As String, Optional ByVal with_texts As Boolean = false) As List(Of SLanguage)
		Dim res As New Generic.List(Of SLanguage)

		If Not IO.File.Exists(inifile) Then
			Return res
		End If
		
		Dim parentDir As String = New IO.FileInfo(inifile).DirectoryName

		Dim pairs() As APIs.Pair = APIs.GetPrivateProfileSectionWrapper("LANGUAGES", inifile)
		
		If pairs Is Nothing OrElse pairs.Length <= 0 Then
			Return res
		End If
		
    	For Each p As APIs.Pair In pairs
            Dim line() As String = p.value.Split(New String() {";"},StringSplitOptions.None)
            Dim l as New SLanguage
            l.LanguageID = p.key
            l.LanguageName = line(0)
            l.LanguageCode = line(1)
            If(line(2) <> "")
            	l.LanguageWindCode = line(2)
            Else
            	l.LanguageWindCode = 0
            End If
            If line.Length > 3 AndAlso line(3) <> "" Then
            	Dim lcidlist() As String = line(3).Split(New String() {","}, StringSplitOptions.None)
            	For Each lcid As String In lcidlist
			        Dim found As Integer
			        If Integer.TryParse(lcid, found) Then
			        	If(l.LanguageLCID is Nothing) Then l.LanguageLCID = New List(Of Integer)
			        	l.LanguageLCID.Add(found)
			        End If
            	Next
            End If
            ' LocalLanguageName
            Dim LocalLang As String = l.LanguageName
            Dim LangUsable As Boolean = false
			' A language counts as usable only when "<LanguageName>.ini" exists beside inifile.
			' Its LANGUAGE_NAME value then becomes the local name, and LanguageName is the
			' fallback.
			If IO.File.Exists(parentDir & "\" & l.LanguageName & ".ini") Then
				LangUsable = true
				Dim LanguageDictionary As New Dictionary(parentDir & "\" & l.LanguageName & ".ini", l.LanguageName)
				Dim LocalName As String = LanguageDictionary.GetText("LANGUAGE_NAME", "")
				If LocalName <> "" Then
					LocalLang = LocalName
				End If
			End If
            l.LocalLanguageName = LocalLang
            
            ' With with_texts set, languages lacking their own .ini file are left out; by default
            ' every entry is kept.
            If not with_texts OrElse LangUsable
            	res.Add(l)
            End If
    	Next
    	res.Sort()
    	Return res	
	End Function
	
	''' <summary>
	''' [GROUPS] entries use a different field order: name, then code page, then code. A non-numeric
	''' code page throws on the Integer assignment, and the list is returned unsorted.
	''' </summary>
	Public Shared Function AvailableLanguageGroups(ByVal inifile As String) As List(Of SLanguage)
		Dim res As New Generic.List(Of SLanguage)

		If Not IO.File.Exists(inifile) Then
			Return res
		End If

		Dim pairs() As APIs.Pair = APIs.GetPrivateProfileSectionWrapper("GROUPS", inifile)
		
		If pairs Is Nothing OrElse pairs.Length <= 0 Then
			Return res
		End If
		
    	For Each p As APIs.Pair In pairs
            Dim line() As String = p.value.Split(New String() {";"},StringSplitOptions.None)
            Dim l as New SLanguage
            l.LanguageID = p.key
            l.LanguageName = line(0)
            l.LanguageWindCode = line(1)
            l.LanguageCode = line(2)
            res.Add(l)
    	Next
		Return res
	End Function
	
	''' <summary>
	''' Matches language_name case-insensitively against the sorted AvailableLanguages list and
	''' returns that entry's key, or "" when nothing matches.
	''' </summary>
	Public Overloads Shared Function LanguageId(ByVal inifile As String, ByVal language_name As String) As String
		Dim res As String = ""
		Dim resList As List(Of SLanguage) = AvailableLanguages(inifile)
		For Each l As SLanguage In resList
			If l.LanguageName.ToUpper = language_name.ToUpper Then
				res = l.LanguageID
				Exit For
			End If
		Next
		Return res
	End Function
End Class

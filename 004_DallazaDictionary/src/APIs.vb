''' <summary>
''' Reads a whole INI section through the Win32 API and turns it into key/value pairs.
''' GetPrivateProfileString is declared only when TARGET is not "WINCE". The section reader and its
''' wrapper are always present. The Dictionary class builds its language tables from the wrapper's
''' pairs.
''' </summary>
Public Class APIs
	#If TARGET <> "WINCE" Then
		Declare Auto Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileString" ( _
		                                                                   ByVal lpApplicationName As String, _
		                                                                   ByVal lpKeyName As String, _
		                                                                   ByVal lpDefault As String, _
		                                                                   ByVal lpReturnedString As String, _
		                                                                   ByVal nSize As Integer, _
		                                                                   ByVal lpFileName As String _
		                                                                   ) As Integer
	#End If
	''' <summary>
	''' Copies the section's "key=value" entries into lpReturnedString, each ending in a null
	''' character, and returns the number of characters copied; a section longer than the
	''' 10000-character buffer comes back cut short.
	''' </summary>
	Declare Auto Function GetPrivateProfileSection Lib "kernel32.dll" Alias "GetPrivateProfileSection" ( _ 
	                                                                 ByVal lpAppName As String, _
	                                                                 ByVal lpReturnedString As String, _
	                                                                 ByVal nSize As Integer, _
	                                                                 ByVal lpFileName As String _
	                                                                 ) As Integer
	
	Public Structure Pair
		Dim key As String
		Dim value As String
	End Structure
	
	Public Shared Function GetPrivateProfileSectionWrapper(ByVal lpAppName As String, _
	                                                       ByVal lpFileName As String) As Pair()
		Dim buffer As String = New String(vbNullChar, 10000)
		Dim autosize As Integer = Len(buffer)
		Dim result As Integer = GetPrivateProfileSection(lpAppName, buffer, autosize,lpFileName)
		Dim res() As Pair = Nothing
		Dim i As Integer = 0
		' A return of zero means the section is absent or empty, and the function then returns
		' Nothing rather than an empty array.
		If Not result <=0 then
			'retrieving all of entries into a string array
			Dim parts() As String = buffer.Split(New Char() {vbNullChar}, StringSplitOptions.RemoveEmptyEntries)
			If parts.Length > 0 then
				For Each p As String In parts
					'splitting the entry into key and value parts
					Dim keyvalue() As String = p.Split(New String() {"="}, StringSplitOptions.RemoveEmptyEntries)
					If keyvalue.Length >= 2 then
						'creating a new result element
	                    Dim v As New Pair
	                    'storing key
						v.key = keyvalue(0)
						'joining values
						For j As Integer = 1 To keyvalue.Length -1
							' Puts back the "=" signs inside the value: "k=x=y" splits into
							' {"k","x","y"} and yields key "k" and value "x=y".
							if j > 1 then v.value &= "="
							v.value &= keyvalue(j)
						Next
						'put it in the result array
						ReDim preserve res(i)
						res(i) = v
						i += 1
					End If
				Next
			End If
		End If
		return res
	End Function
	
End Class

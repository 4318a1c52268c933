''' <summary>
''' Reads and writes string settings in one INI file through the Windows ANSI profile-string API,
''' with the file path fixed at construction. GetSetting reads the stored value first. When that
''' value is empty, it picks a built-in default for known section/key pairs, writes it back to the
''' file and returns it. Unknown pairs are logged to standard error and yield an empty string.
''' </summary>
Class tenSettings

	'	API declarations for reading and writing the INI file
	'
	Private Declare Function WritePrivateProfileString Lib "kernel32" _
	   Alias "WritePrivateProfileStringA" _
	  (ByVal lpApplicationName As String, _
	   ByVal lpKeyName As String, _
	   ByVal lpString As String, _
	   ByVal lpFileName As String) As Integer

	Private Declare Function GetPrivateProfileString Lib "kernel32" _
	   Alias "GetPrivateProfileStringA" _
	  (ByVal lpApplicationName As String, _
	   ByVal lpKeyName As String, _
	   ByVal lpDefault As String, _
	   ByVal lpReturnedString As String, _
	   ByVal nSize As Integer, _
	   ByVal lpFileName As String) As Integer

	' GLOBAL VARIABLES

	Private IniFile As String
	''' <summary>
	''' Prefix for the messages tenLog writes to standard error.
	''' </summary>
	Private IFACE_NAME As String = "tenEcmDbLogger"

	Public Sub New(IniFilePath As String)
		IniFile = IniFilePath
	End Sub

	Public Sub SaveSetting(ByVal Section As String, ByVal Key As String, ByVal Value As String)
		SetIni(Section, Key, Value)
	End Sub

	Public Function GetSetting(ByVal Section As String, ByVal Key As String) As String
		GetSetting = GetIni(Section, Key)
		' A value that is stored but empty is treated like a missing one, so the DBFOLDER default
		' of "" is written again on every call.
		If GetSetting = "" Then
			Dim Value As String
			' Default matching ignores case, so "general"/"udpport" still yields "3741".
			Select Case Section.ToUpper()
				Case "GENERAL"
					Select Case Key.ToUpper()
						Case "UDPPORT"
							Value = "3741"
						Case "NETWORKINTERFACE"
							Value = "Any"
						Case "RECEIVETIMEOUT"
							Value = "60"
						Case "DBFOLDER"
							Value = ""
						Case "DBFILENAME"
							Value = "tenEcm12xx.db3"
						Case Else
							tenLog(IFACE_NAME, "Invalid GetSetting Parms: " & Section & "/" & Key)
							Return ""
					End Select
					' Writing the default back lets later reads find it in the file instead of
					' falling back to this table.
					SaveSetting(Section, Key, Value)
					Return Value

				Case "MONTHLYENERGY"
					Select Case Key.ToUpper()
						Case "CHANNEL"
							Value = "0"
						Case Else
							tenLog(IFACE_NAME, "Invalid GetSetting Parms: " & Section & "/" & Key)
							Return ""
					End Select
					SaveSetting(Section, Key, Value)
					Return Value

				Case "FIRST", "LAST"
					Select Case Key.ToUpper()
						Case "TIME"
							Value = " "
						Case "SECONDS", "CH1", "CH1POLAR", "CH2", "CH2POLAR", "AUX1", "AUX2", "AUX3", "AUX4", "AUX5"
							Value = "0"
						Case Else
							tenLog(IFACE_NAME, "Invalid GetSetting Parms: " & Section & "/" & Key)
							Return ""
					End Select
					SaveSetting(Section, Key, Value)
					Return Value

				Case Else
					tenLog(IFACE_NAME, "Invalid GetSetting Parms: " & Section & "/" & Key)
					Return ""
			End Select

		Else
			Return GetSetting
		End If
	End Function

	Private Sub tenLog(ByVal ifaceName As String, ByVal logText As String)
		Console.Error.WriteLine(ifaceName & ": " & logText)
	End Sub

	Private Sub SetIni(ByRef strSection As String, ByRef strKey As String, ByRef strValue As String)
		WritePrivateProfileString(strSection, strKey, strValue, IniFile)
	End Sub

	Private Function GetIni(ByRef strSection As String, ByRef strKey As String) As String
		Dim lngGet As Integer
		Dim strReturned As String

		strReturned = New String(Chr(0), 500)
		lngGet = GetPrivateProfileString(strSection, strKey, "", strReturned, 500, Me.IniFile)
		' When the buffer is too small, the API truncates the value and returns nSize minus one,
		' here 499, so that count triggers one retry with a 16000-character buffer.
		If lngGet >= 499 Then
			' The buffer we supplied wasn't large enough to contain all
			' of the requested keys, so increase the size of the buffer
			' and try again:
			strReturned = New String(Chr(0), 16000)
			lngGet = GetPrivateProfileString(strSection, strKey, "", strReturned, 16000, Me.IniFile)
		End If

		If lngGet = 0 Then
			GetIni = ""
		Else
			' The count excludes the terminating null, so a stored "3741" returns 4 and Left drops
			' the remaining null padding.
			GetIni = Left(strReturned, lngGet)
		End If
	End Function

End Class

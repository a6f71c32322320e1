Imports Microsoft.Win32

''' <summary>
''' Each HKEY_* constant holds the value of the matching Win32 predefined root key handle, written
''' as a negative 32-bit Integer. The functions use it in two ways: the managed branches map it to a
''' Registry root, and the 64-bit branches pass it straight to RegOpenKeyEx or RegOpenKey.
''' </summary>
Module _modRegistry
	Public Const HKEY_CLASSES_ROOT As Integer = &H80000000
	Public Const HKEY_CURRENT_USER As Integer = &H80000001
	Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
	Public Const HKEY_USERS As Integer = &H80000003
	Public Const HKEY_PERFORMANCE_DATA As Integer = &H80000004
	Public Const HKEY_CURRENT_CONFIG As Integer = &H80000005
	Public Const HKEY_DYN_DATA As Integer = &H80000006

	Public str_RegString As String
	'*************************************************************************
	' NAME: g_Set_RegCreateKey
	' DESC: HKEY와 키경로가 주어졌을 때 키경로가 없으면 생성한다.
	'*************************************************************************
	Public Sub g_Set_RegCreateKey(ByVal hkey As Long, ByVal keyPath As String, ByVal key As String, ByVal value As Object, Optional ByVal valueKind As RegistryValueKind = RegistryValueKind.String)
		' CreateSubKey opens the path if it exists and creates every missing level if it does not.
		' An hkey that matches no case leaves regKey on the LocalMachine root, so the value is
		' then written directly under that root. Every exception is swallowed, so the caller never
		' learns whether the write happened.
		Dim regKey As Microsoft.Win32.RegistryKey
		regKey = Registry.LocalMachine
		Try
			Select Case hkey
				Case HKEY_CLASSES_ROOT
					regKey = Registry.ClassesRoot.CreateSubKey(keyPath)
				Case HKEY_CURRENT_CONFIG
					regKey = Registry.CurrentConfig.CreateSubKey(keyPath)
				Case HKEY_CURRENT_USER
					regKey = Registry.CurrentUser.CreateSubKey(keyPath)
				Case HKEY_DYN_DATA
					regKey = Registry.DynData.CreateSubKey(keyPath)
				Case HKEY_LOCAL_MACHINE
					regKey = Registry.LocalMachine.CreateSubKey(keyPath)
				Case HKEY_PERFORMANCE_DATA
					regKey = Registry.PerformanceData.CreateSubKey(keyPath)
				Case HKEY_USERS
					regKey = Registry.Users.CreateSubKey(keyPath)
			End Select
			' An empty key name only makes sure the path exists and writes no value. In that case
			' the opened key is not closed here.
			If key <> "" Then
				regKey.SetValue(key, value, valueKind) '경로와 키가 주어진 경우
				regKey.Close()
			End If
		Catch ex As Exception
		End Try
	End Sub


    '*************************************************************************
    ' NAME: g_Exist_REGKey
    ' PARAMETER: hKey(Input): 레지스트리의 hKey
    '            keyPath(Input): 레지스트리의 Path
    ' DESC: 레지스트리 키의 유무 확인
    '*************************************************************************
	Public Function g_Exist_REGKey(ByVal hKey As Long, ByVal keyPath As String) As Boolean
		Dim regKey As Microsoft.Win32.RegistryKey = Nothing
		Try
			' An unmatched hkey leaves regKey as Nothing and gives False. So do a missing path and
			' a path the process may not read, which throws and lands in a Catch. True means only
			' that the key could be opened for reading, not that it holds any values.
			Select Case hKey
				Case HKEY_CLASSES_ROOT
					regKey = Registry.ClassesRoot.OpenSubKey(keyPath)
				Case HKEY_CURRENT_CONFIG
					regKey = Registry.CurrentConfig.OpenSubKey(keyPath)
				Case HKEY_CURRENT_USER
					regKey = Registry.CurrentUser.OpenSubKey(keyPath)
				Case HKEY_DYN_DATA
					regKey = Registry.DynData.OpenSubKey(keyPath)
				Case HKEY_LOCAL_MACHINE
					regKey = Registry.LocalMachine.OpenSubKey(keyPath)
				Case HKEY_PERFORMANCE_DATA
					regKey = Registry.PerformanceData.OpenSubKey(keyPath)
				Case HKEY_USERS
					regKey = Registry.Users.OpenSubKey(keyPath)
			End Select
			Return Not IsNothing(regKey)
		Catch e As ArgumentNullException
			Return False
		Catch ex As Exception
			Return False
		End Try
	End Function

    '*************************************************************************
    ' NAME: g_Get_RegValue
    ' PARAMETER: hKey(Input): 레지스트리의 hKey
    '            keyPath(Input): 레지스트리의 Path
    '             key(Input): Key값.
    ' DESC: 레지스트리 키값 획득
    '*************************************************************************
	Public Function g_Get_RegValue(ByVal hkey As Long, ByVal keyPath As String, ByVal key As String, Optional ByRef valueKind As RegistryValueKind = RegistryValueKind.String) As String
		Dim i_Lp As Integer
		Dim lngValueType As Integer
		Dim lngRetVal As Integer
		Dim str_Data As String
		Dim lngDataBufferSize As Integer
		Dim regKey As Microsoft.Win32.RegistryKey
        Dim lng_Return As Long
        Dim lnghKey As Integer

		' 64비트 PC에서 키값 얻어오기
		If InStr(1, modOS.User_Os, "64") > 0 Then
			Try
				' This 1000 is the starting buffer length for the probe query. The same variable
				' is passed by reference to RegQueryValueEx, and its value on return sizes the
				' buffer built at READ_VALUE.
				lngDataBufferSize = 1000
				' A path containing "\enum\" in any letter case is first opened with RegOpenKey,
				' with no access flags. If that open and the probe query both succeed, the code
				' jumps to READ_VALUE with the handle still open and skips both RegOpenKeyEx
				' attempts.
				If InStr(1, UCase$(keyPath), UCase$("\enum\"), CompareMethod.Text) > 0 Then
                    lng_Return = RegOpenKey(hkey, keyPath, lnghKey)
                    If lng_Return = 0 Then
                        ' This first query passes a throwaway Space buffer only to learn whether
                        ' the value can be read. The text is actually read at READ_VALUE.
                        lngRetVal = RegQueryValueEx(lnghKey, key, 0&, _
                           lngValueType, Space(lngDataBufferSize), lngDataBufferSize)
                        If lngRetVal = 0 Then
                            GoTo READ_VALUE
                        End If
                        RegCloseKey(lnghKey)
                    End If
                End If
				' Opening is tried first with KEY_READ6432 and then, at the next step, with
				' KEY_READ6464. The first view where both the open and the query succeed is the
				' one that gets read.
				lng_Return = RegOpenKeyEx(hkey, keyPath, 0&, KEY_READ6432, lnghKey)
                If lng_Return = 0 Then
                    lngRetVal = RegQueryValueEx(lnghKey, key, 0&, _
                       lngValueType, Space(lngDataBufferSize), lngDataBufferSize)
                End If
                ' This is reached when the KEY_READ6432 open failed or its query failed. A handle
                ' that did open is closed before the second attempt so it is not left open. If the
                ' second attempt also fails, the function returns "".
                If lng_Return <> 0 Or lngRetVal <> 0 Then
                    If lng_Return = 0 Then RegCloseKey(lnghKey)
                    lng_Return = RegOpenKeyEx(hkey, keyPath, 0&, KEY_READ6464, lnghKey)
                    If lng_Return = 0 Then
                        lngRetVal = RegQueryValueEx(lnghKey, key, 0&, _
                           lngValueType, Space(lngDataBufferSize), lngDataBufferSize)
                        If lngRetVal = 0 Then
                        Else
                            RegCloseKey(lnghKey)
                            g_Get_RegValue = ""
                            Exit Function
                        End If
                    Else
                        g_Get_RegValue = ""
                        Exit Function
                    End If
                End If
' Both successful routes arrive here with lnghKey open. The handle is closed right after the
' second query, whatever that query returns.
READ_VALUE:
                ' The value is read into a string of spaces as long as the size from the probe.
                ' The text is then cut at the first Chr(0). For example, "abc" & Chr(0) & "   "
                ' becomes "abc", and a buffer with no Chr(0) is returned whole.
                str_Data = StrDup(lngDataBufferSize, " ")
                lngRetVal = RegQueryValueEx(lnghKey, key, 0&, 0&, str_Data, lngDataBufferSize)
                RegCloseKey(lnghKey)

                If lngRetVal = 0 Then

                    i_Lp = InStr(str_Data, Chr(0))
                    If i_Lp > 0 Then
                        g_Get_RegValue = Left$(str_Data, i_Lp - 1)
                    Else
                        g_Get_RegValue = str_Data
                    End If
                Else
                    g_Get_RegValue = ""
                End If
            Catch ex As Exception
                g_Get_RegValue = ""
            End Try
        Else
            regKey = Nothing
            Try
                ' In the managed branch a missing path gives "". A missing value name makes
                ' GetValueKind throw, which the Catch also turns into "".
                Select Case hkey
                    Case HKEY_CLASSES_ROOT
                        regKey = Registry.ClassesRoot.OpenSubKey(keyPath)
                    Case HKEY_CURRENT_CONFIG
                        regKey = Registry.CurrentConfig.OpenSubKey(keyPath)
                    Case HKEY_CURRENT_USER
                        regKey = Registry.CurrentUser.OpenSubKey(keyPath)
                    Case HKEY_DYN_DATA
                        regKey = Registry.DynData.OpenSubKey(keyPath)
                    Case HKEY_LOCAL_MACHINE
                        regKey = Registry.LocalMachine.OpenSubKey(keyPath)
                    Case HKEY_PERFORMANCE_DATA
                        regKey = Registry.PerformanceData.OpenSubKey(keyPath)
                    Case HKEY_USERS
                        regKey = Registry.Users.OpenSubKey(keyPath)
                End Select
                '경로가 없는 경우
                If IsNothing(regKey) Then
                    g_Get_RegValue = ""
                    Exit Function
                Else
                    ' valueKind is set for the caller only in this branch. The 64-bit branch above
                    ' never assigns it.
                    valueKind = regKey.GetValueKind(key)
                    g_Get_RegValue = regKey.GetValue(key)
                End If
            Catch ex As Exception
                g_Get_RegValue = ""
            End Try
        End If
	End Function

	
    '*************************************************************************
    ' NAME: g_Get_RegSubKeyCount
    ' PARAMETER:   hkey(Input): 레지스트리의 hKey
    '              keyPath(Input): 레지스트리의 Path
    '             key(Input): Key값.
    ' RETURN: SubKey 수.
    ' DESC: 레지스트리 하위 키 개수 획득
    '*************************************************************************
	Public Function g_Get_RegSubKeyCount(ByVal hkey As Long, ByVal keyPath As String, ByVal key As String, Optional ByRef valueKind As RegistryValueKind = RegistryValueKind.String) As Integer
		Dim lngResult As Integer
		Dim i As Integer
		Dim lpKeyName As String = ""
		Dim lng_Return As Integer
		Dim lngRetVal As Long
		Dim regKey As Microsoft.Win32.RegistryKey

		' 64비트 PC에서 키값 얻어오기
		If InStr(1, modOS.User_Os, "64") > 0 Then
			lng_Return = 0
			lngRetVal = 1000
			lngRetVal = RegOpenKeyEx(hkey, keyPath, 0&, KEY_READ6432, lngResult)
			If lngRetVal <> 0 Then
				lngRetVal = RegOpenKeyEx(hkey, keyPath, 0&, KEY_READ6464, lngResult)
				If lngRetVal = 0 Then
				    '정상
				Else
					Exit Function
				End If
			End If
			' SubKey  개수 획득
			i = 0
			lng_Return = 0
			' Indexes are enumerated from 0 upward. Each ERROR_SUCCESS adds one to the count.
			' ERROR_NO_MORE_ITEMS ends the loop normally, and any other code also ends it, so a
			' mid-list error returns the count reached so far. For example, three subkeys give
			' successes at 0, 1 and 2 and end at index 3, so the result is 3.
			Do
				lngRetVal = g_RegEnumKey(lngResult, i, lpKeyName)
				If lngRetVal = ERROR_NO_MORE_ITEMS Then
					Exit Do
				ElseIf lngRetVal = ERROR_SUCCESS Then
					lng_Return = lng_Return + 1
				Else
					Exit Do
				End If
				i = i + 1
			Loop

			'키를 닫는다.
			lngRetVal = RegCloseKey(lngResult)
            g_Get_RegSubKeyCount = lng_Return
        Else
            regKey = Nothing
            Try
                Select Case hkey
                    Case HKEY_CLASSES_ROOT
                        regKey = Registry.ClassesRoot.OpenSubKey(keyPath)
                    Case HKEY_CURRENT_CONFIG
                        regKey = Registry.CurrentConfig.OpenSubKey(keyPath)
                    Case HKEY_CURRENT_USER
                        regKey = Registry.CurrentUser.OpenSubKey(keyPath)
                    Case HKEY_DYN_DATA
                        regKey = Registry.DynData.OpenSubKey(keyPath)
                    Case HKEY_LOCAL_MACHINE
                        regKey = Registry.LocalMachine.OpenSubKey(keyPath)
                    Case HKEY_PERFORMANCE_DATA
                        regKey = Registry.PerformanceData.OpenSubKey(keyPath)
                    Case HKEY_USERS
                        regKey = Registry.Users.OpenSubKey(keyPath)
                End Select
                '경로가 없는 경우
                If IsNothing(regKey) Then
                    Return 0
                Else
                    ' SubKeyCount counts only direct children, not deeper descendants. A missing
                    ' path or any exception gives 0.
                    Return regKey.SubKeyCount
                End If
            Catch ex As Exception
                Return 0
            End Try
        End If
	End Function

	'*************************************************************************
	' NAME: g_Delete_REGPath
	' PARAMETER:   hkey(Input): 레지스트리의 hKey
	'              keyPath(Input): 레지스트리의 Path
	' DESC: 레지스트리 하위 키 삭제
	'*************************************************************************
	Public Function g_Delete_REGPath(ByVal hkey As Long, ByVal keyPath As String) As Boolean
		Try
			' DeleteSubKeyTree removes the key and everything beneath it. A missing path or denied
			' access throws, which becomes False. An hkey matching no case deletes nothing and
			' still returns True.
			Select Case hkey
				Case HKEY_CLASSES_ROOT
					Registry.ClassesRoot.DeleteSubKeyTree(keyPath)

				Case HKEY_CURRENT_CONFIG
					Registry.CurrentConfig.DeleteSubKeyTree(keyPath)

				Case HKEY_CURRENT_USER
					Registry.CurrentUser.DeleteSubKeyTree(keyPath)

				Case HKEY_DYN_DATA
					Registry.DynData.DeleteSubKeyTree(keyPath)

				Case HKEY_LOCAL_MACHINE
					Registry.LocalMachine.DeleteSubKeyTree(keyPath)

				Case HKEY_PERFORMANCE_DATA
					Registry.PerformanceData.DeleteSubKeyTree(keyPath)

				Case HKEY_USERS
					Registry.Users.DeleteSubKeyTree(keyPath)

			End Select
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	'*************************************************************************
	' NAME: g_Delete_REGKey
	' PARAMETER:   hkey(Input): 레지스트리의 hKey
	'              keyPath(Input): 레지스트리의 Path
	'             key(Input): Key값.
	' DESC: 레지스트리 하위 키 삭제
	'*************************************************************************
	Public Function g_Delete_REGKey(ByVal hkey As Long, ByVal keyPath As String, ByVal key As String) As Boolean
		Dim regKey As Microsoft.Win32.RegistryKey = Nothing
		Try
			' The key is opened writable because DeleteValue needs write access. Despite the
			' function's name, it removes the value named key, not a subkey.
			Select Case hkey
				Case HKEY_CLASSES_ROOT
					regKey = Registry.ClassesRoot.OpenSubKey(keyPath, True)

				Case HKEY_CURRENT_CONFIG
					regKey = Registry.CurrentConfig.OpenSubKey(keyPath, True)

				Case HKEY_CURRENT_USER
					regKey = Registry.CurrentUser.OpenSubKey(keyPath, True)

				Case HKEY_DYN_DATA
					regKey = Registry.DynData.OpenSubKey(keyPath, True)

				Case HKEY_LOCAL_MACHINE
					regKey = Registry.LocalMachine.OpenSubKey(keyPath, True)

				Case HKEY_PERFORMANCE_DATA
					regKey = Registry.PerformanceData.OpenSubKey(keyPath, True)

				Case HKEY_USERS
					regKey = Registry.Users.OpenSubKey(keyPath, True)
			End Select
			' If the key path is missing or hkey matched no case, regKey is Nothing and this call
			' throws. A missing value name also throws. Both cases end as False.
			regKey.DeleteValue(key)
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	'*************************************************************************
	' NAME: StripTerminator
	' PARAMETER:   strString(Input): 문자열.
	' RETURN: Null 이전 문자열.
	' DESC: Null 이후 문자열 Trim
	'*************************************************************************
	Private Function StripTerminator(ByVal strString As String) As String

		Dim intZeroPos As Short

		' Everything from the first Chr(0) onward is cut off. For example, "Run" & Chr(0) & "xx"
		' gives "Run", and a string with no Chr(0) is returned unchanged.
		intZeroPos = InStr(strString, Chr(0))
		If intZeroPos > 0 Then
			StripTerminator = Left$(strString, intZeroPos - 1)
		Else
			StripTerminator = strString
		End If

	End Function

	'*************************************************************************
	' NAME: g_Get_REGKeyByIndex
	' PARAMETER:   hkey(Input): 레지스트리의 hKey.
	'              i(Input): Index.
	'              strKeyName(Output): Key명.
	' RETURN: Success(True)/Fail(False).
	' DESC: Key By Index Trim
	'*************************************************************************
	Public Function g_Get_REGKeyByIndex(ByVal hkey As RegistryKey, ByVal i As Integer, ByRef strKeyName As String) As Boolean
		Dim strArray() As String
		Try
			' The full name list is fetched again on every call. An index past the end throws
			' inside the Try and returns False, so a caller can step i upward until False to walk
			' all subkeys.
			strArray = hkey.GetSubKeyNames()
			strKeyName = StripTerminator(strArray(i))
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	'*************************************************************************
	' NAME: gGetUserName
	' PARAMETER:
	'
	' RETURN: User Name
	' DESC: 현재 로그인 중인 User Name을 리턴한다.
	'*************************************************************************

	Public Function gGetUserName() As String
		Dim str_UserName As String = ""
		Dim str_Value As String
		Dim str_SessionId As String
		Dim strKey As String
        ' The session ID of the current process picks which SessionData subkey is read. The name
        ' comes back only if that session's subkey holds LoggedOnUsername.
        str_SessionId = Process.GetCurrentProcess.SessionId.ToString()
        strKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\Authentication\LogonUI\SessionData\" & str_SessionId
        str_Value = g_Get_RegValue(HKEY_LOCAL_MACHINE, strKey, "LoggedOnUsername")
		If str_Value <> "" Then
			str_UserName = Trim(Replace(str_Value, ".\", ""))
		End If
        gGetUserName = str_UserName
        Exit Function
    End Function
    '*************************************************************************
    ' NAME: gGetAllUserName
    ' PARAMETER:
    '
    ' RETURN: User Name
    ' DESC: 서버에 로그인 중인 모든 User Name을 리턴한다.
    '*************************************************************************

    Public Function gGetAllUserName() As String
		Dim str_UserName As String = ""
		Dim str_Value As String
		Dim i As Integer
		Dim hSubKey_Enum As Integer
		Dim strKey As String
		Dim strKeyName As String = ""
		Dim lngResults As Long
		Dim lngDataBufferSize As Integer

		strKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\Authentication\LogonUI\SessionData"
		lngDataBufferSize = 1000

		'증권서버에서도 정상적으로 동작가능하도록 변경
		lngResults = RegOpenKeyEx(HKEY_LOCAL_MACHINE, strKey, 0&, KEY_READ6432, hSubKey_Enum)
		If lngResults = 0 Then
			'정상
		Else
			lngResults = RegOpenKeyEx(HKEY_LOCAL_MACHINE, strKey, 0&, KEY_READ6464, hSubKey_Enum)
			If lngResults = 0 Then
				'정상
			Else
				gGetAllUserName = ""
				Exit Function
			End If
		End If
		i = 0

		Do
			' Each subkey name is a session ID. Its LoggedOnUsername value is read through
			' g_Get_RegValue, so each read repeats that function's own open attempts. The
			' enumeration stops at ERROR_NO_MORE_ITEMS or at the first other error.
			lngResults = g_RegEnumKey(hSubKey_Enum, i, strKeyName)

			If lngResults = ERROR_NO_MORE_ITEMS Then
				Exit Do
			ElseIf lngResults = ERROR_SUCCESS Then
				strKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\Authentication\LogonUI\SessionData\" & strKeyName
				str_Value = g_Get_RegValue(HKEY_LOCAL_MACHINE, strKey, "LoggedOnUsername")
				If str_Value <> "" Then
					' Every found name is followed by a comma, so two sessions give "a,b," with a
					' trailing comma. Sessions without a name add nothing. Unlike gGetUserName,
					' the names are not trimmed.
					str_UserName = str_UserName & Replace(str_Value, ".\", "") & ","
				End If
			Else
				Exit Do
			End If
			i = i + 1
		Loop
		RegCloseKey(hSubKey_Enum)
        gGetAllUserName = str_UserName
	End Function

    '*************************************************************************
    ' NAME: sw_Install_Detect
    ' PARAMETER: regPath(Input): "HKEY_...\키경로\값이름"
    ' RETURN: 레지스트리 값, 없으면 "0"
    '*************************************************************************
    Public Function sw_Install_Detect(ByVal regPath As String) As String
        Dim keyPath As String = ""
        ' The text after the last backslash is the value name and everything before it is the key
        ' path. For example, "HKEY_LOCAL_MACHINE\SOFTWARE\App\Version" reads value "Version" under
        ' "SOFTWARE\App" in HKEY_LOCAL_MACHINE.
        Dim hKey As Long = sw_Reg_Hive(regPath, keyPath)
        Dim pos As Integer = InStrRev(keyPath, "\")
        sw_Install_Detect = "0"
        ' "0" is the not-found result, returned for an unknown hive, a path with no backslash
        ' after the hive, or a blank value. A value that is stored as "0" cannot be told apart
        ' from a missing one.
        If hKey = 0 Or pos = 0 Then Exit Function
        Dim str_Value As String = g_Get_RegValue(hKey, Left(keyPath, pos - 1), Mid(keyPath, pos + 1))
        If Trim(str_Value) <> "" Then sw_Install_Detect = Trim(str_Value)
    End Function

    '*************************************************************************
    ' NAME: sw_Install_regKeyFind
    ' PARAMETER: regPath(Input): "HKEY_...\키경로" 또는 "HKEY_...\키경로\값이름"
    ' RETURN: 키 또는 값이 있으면 True
    '*************************************************************************
    Public Function sw_Install_regKeyFind(ByVal regPath As String) As Boolean
        Dim keyPath As String = ""
        Dim hKey As Long = sw_Reg_Hive(regPath, keyPath)
        If hKey = 0 Then Return False
        ' The whole remainder is first treated as a key path. If no such key opens, it is retried
        ' as key path plus value name through sw_Install_Detect, so both path forms are accepted.
        If g_Exist_REGKey(hKey, keyPath) Then Return True
        Return sw_Install_Detect(regPath) <> "0"
    End Function

    ' "HKEY_LOCAL_MACHINE\..." 의 HKEY 상수, keyPath 에 나머지 경로
    Private Function sw_Reg_Hive(ByVal regPath As String, ByRef keyPath As String) As Long
        ' The hive is the text before the first backslash after trimming. It is matched without
        ' regard to case, and only the five full HKEY_ names are recognised, so a short form such
        ' as "HKLM" gives 0. keyPath is set even when the hive is unknown.
        Dim pos As Integer = InStr(Trim(regPath), "\")
        If pos = 0 Then Return 0
        keyPath = Mid(Trim(regPath), pos + 1)
        Select Case UCase(Left(Trim(regPath), pos - 1))
            Case "HKEY_LOCAL_MACHINE"
                Return HKEY_LOCAL_MACHINE
            Case "HKEY_CURRENT_USER"
                Return HKEY_CURRENT_USER
            Case "HKEY_CLASSES_ROOT"
                Return HKEY_CLASSES_ROOT
            Case "HKEY_USERS"
                Return HKEY_USERS
            Case "HKEY_CURRENT_CONFIG"
                Return HKEY_CURRENT_CONFIG
        End Select
        Return 0
    End Function
End Module

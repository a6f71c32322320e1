' Reads string, multi-string and DWORD values from the Windows registry through ANSI advapi32
' calls, and lists subkey names by index. Every value reader uses the same sequence: for paths
' containing \enum\ it first tries RegOpenKey, then RegOpenKeyEx with KEY_READ6432, then with
' KEY_READ6464. Each attempt probes the value with a throwaway buffer, and the size and type that
' probe reports drive the final read at GETValue. The handle from the attempt that succeeds stays
' open until GETValue has read the value. Each failed attempt closes its own handle before the
' next one starts. When every attempt fails, the reader returns an empty string or 0 instead of
' raising an error.
Option Compare Text

Module modRegistryAPI
  Public Const ERROR_SUCCESS As Long = 0
  Public Const ERROR_NO_MORE_ITEMS As Long = 259
  ' ADDED TO AID DISPLAY VIA SELECTCASES VB 5.0+
  Public Const REG_SZ As Long = (1)
  Public Const REG_BINARY As Long = (3)
  Public Const REG_DWORD As Long = (4)
  ' ADDED TO AID DISPLAY VIA SELECTCASES VB 5.0+
  Public Const REG_MULTI_SZ As Long = 7
  Public Const REG_EXPAND_SZ As Long = 2
  Public Const KEY_QUERY_VALUE As Long = &H1
  Public Const KEY_ENUMERATE_SUB_KEYS As Long = (&H8)
  Public Const STANDARD_RIGHTS_READ As Long = (&H20000)
  Public Const SYNCHRONIZE As Long = &H100000
  Public Const KEY_NOTIFY As Long = (&H10)
  Public Const KEY_READ_RIGHT As Long = (KEY_NOTIFY _
                       Or KEY_QUERY_VALUE _
                       Or KEY_ENUMERATE_SUB_KEYS _
                       Or STANDARD_RIGHTS_READ)
  Public Const READ_CONTROL As Long = &H20000
  ''' <summary>
  ''' Built from the same four flags as KEY_READ_RIGHT, so the two constants hold the same mask.
  ''' </summary>
  Public Const KEY_READ32 As Long = (KEY_NOTIFY _
                       Or KEY_QUERY_VALUE _
                       Or KEY_ENUMERATE_SUB_KEYS _
                       Or STANDARD_RIGHTS_READ)
  ''' <summary>
  ''' The two access masks the readers pass to RegOpenKeyEx, tried in this order: KEY_READ6432
  ''' first, then KEY_READ6464.
  ''' </summary>
  Public Const KEY_READ6432 As Long = 131609
  Public Const KEY_READ6464 As Long = 131353
  Public Const KEY_WOW64_64KEY = &H100        '// 64비트 버전의 키를 강제로 열도록
  Public Const KEY_WOW64_32KEY = &H200        '// 32비트 버전의 키를 강제로 열도록
  Public Const KEY_ALL_ACCESS = &H2003F

  ''' <summary>
  ''' All Declares bind the ANSI entry points, so names and data cross as single-byte strings;
  ''' handles, options and sizes are 32-bit Integer.
  ''' </summary>
  Public Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer

  ''' <summary>
  ''' lpcbData goes in as the buffer size in bytes and comes back as the size the value needs or
  ''' used; the readers depend on that write-back to size their final buffer.
  ''' </summary>
  Public Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer

  ''' <summary>
  ''' Same entry point as RegQueryValueEx, but lpData is ByRef Integer so the 4 DWORD bytes land
  ''' directly in an integer; being Private, it is called here only by getdword.
  ''' </summary>
  Private Declare Function RegQueryValueExDword Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As Integer, ByRef lpcbData As Integer) As Integer

  Public Declare Function RegOpenKey Lib "advapi32.dll" Alias "RegOpenKeyA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByRef phkResult As Integer) As Integer

  ''' <summary>
  ''' Returns ERROR_NO_MORE_ITEMS (259) once iSubKey passes the last subkey, which is how an index
  ''' loop over g_RegEnumKey ends.
  ''' </summary>
  Public Declare Function OSRegEnumKey Lib "advapi32" Alias "RegEnumKeyA" (ByVal hKey As Integer, ByVal iSubKey As Integer, ByVal lpszName As String, ByVal cchName As Integer) As Integer


  Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer

  ''' <summary>
  ''' Returns the value's text up to its first NUL, or "" when no open-and-probe attempt succeeds or
  ''' the final read fails.
  ''' </summary>
  Public Function get_RegString(ByVal hKey As Long, ByVal strPath As String, _
        ByVal strValue As String) As String

    Dim keyhand As Integer
    Dim datatype As Integer
    Dim lResult As Integer
    Dim lDataBufSize As Integer
    Dim intZeroPos As Integer
    Dim lValueType As Integer
    Dim lRegResult As Long
    get_RegString = ""
    ' Initial probe size only; each probe rewrites it. Example: a value needing 1500 bytes makes
    ' the 1000-byte probe fail, but the call still sets the size to 1500, so the next attempt
    ' probes with a 1500-byte buffer, succeeds, and GETValue reads 1500 bytes.
    lDataBufSize = 1000 'long enough for most
    ' Option Compare Text already makes this InStr ignore case, and UCase on both sides keeps it
    ' that way regardless; only such paths get the RegOpenKey attempt.
    If InStr(1, UCase(strPath), UCase("\enum\")) > 0 Then
      'try more
      lRegResult = RegOpenKey(hKey, strPath, keyhand)
      If lRegResult = 0 Then
        ' This query only decides whether the value is readable from this key. lDataBufSize is
        ' passed ByRef and its result sizes the buffer at GETValue.
        lResult = RegQueryValueEx(keyhand, strValue, 0, datatype, Space(lDataBufSize), lDataBufSize)

        If lResult = 0 Then GoTo GETValue
        RegCloseKey(keyhand)
      Else
        ' The label comes next anyway, so a failed open simply moves on to RegOpenKeyEx.
        GoTo RegResult4
      End If
    End If

RegResult4:
    ' Reached either directly or after a failed \enum\ attempt, whose handle has already been
    ' closed, so reusing keyhand leaks nothing.
    lRegResult = RegOpenKeyEx(hKey, strPath, 0, KEY_READ6432, keyhand)
    If lRegResult = 0 Then
      lResult = RegQueryValueEx(keyhand, strValue, 0, datatype, Space(lDataBufSize), lDataBufSize)
      'lResult now has the length of the string
    End If

    ' The second mask is tried when either the open or the probe failed; a handle from a
    ' successful open is closed before keyhand is overwritten.
    If lRegResult <> 0 Or lResult <> 0 Then
      If lRegResult = 0 Then RegCloseKey(keyhand)
      lRegResult = RegOpenKeyEx(hKey, strPath, 0, KEY_READ6464, keyhand)
      If lRegResult = 0 Then
        lResult = RegQueryValueEx(keyhand, strValue, 0, datatype, Space(lDataBufSize), lDataBufSize)
        'lResult now has the length of the string
        If lResult <> 0 Then RegCloseKey(keyhand) : GoTo RegResult9
      Else
        ' Both masks failed: the function leaves with the empty result and no handle open.
        GoTo RegResult9
      End If
    End If
GETValue:
    ' Reached only with keyhand open and the buffer size taken from the last probe. Example: a
    ' REG_SZ holding ABC reports 4 bytes, so the buffer is four spaces, the read fills it with ABC
    ' and a NUL, InStr finds position 4, and Left keeps 3 characters.
    Dim MYDATA As String = StrDup(lDataBufSize, " ")
    lValueType = 0
    lResult = RegQueryValueEx(keyhand, strValue, 0, lValueType, MYDATA, lDataBufSize)
    If lResult = 0 Then
      ' An explicit binary compare, so the module's Option Compare Text does not govern the NUL
      ' search.
      intZeroPos = InStr(MYDATA, Chr(0), CompareMethod.Binary)
      If intZeroPos > 0 Then
        get_RegString = Left$(MYDATA, intZeroPos - 1)
      Else
        ' No NUL was found, so the whole buffer is returned, including any unused spaces.
        get_RegString = MYDATA
      End If
    End If
    lRegResult = RegCloseKey(keyhand)
RegResult9:
    Exit Function
  End Function

  ''' <summary>
  ''' Follows get_RegString step for step; the one difference is that the read buffer is built with
  ''' Space instead of StrDup, and both give lDataBufSize spaces.
  ''' </summary>
  Public Function get_RegString_Hotfix(ByVal hKey As Long, ByVal strPath As String, _
      ByVal strValue As String) As String

    Dim keyhand As Integer
    Dim datatype As Integer
    Dim lResult As Integer
    Dim lDataBufSize As Integer
    Dim intZeroPos As Integer
    Dim lValueType As Integer
    Dim lRegResult As Long
    get_RegString_Hotfix = ""
    lDataBufSize = 1000 'long enough for most
    If InStr(1, UCase(strPath), UCase("\enum\")) > 0 Then
      'try more
      lRegResult = RegOpenKey(hKey, strPath, keyhand)
      If lRegResult = 0 Then
        lResult = RegQueryValueEx(keyhand, strValue, 0, datatype, Space(lDataBufSize), lDataBufSize)

        If lResult = 0 Then GoTo GETValue
        RegCloseKey(keyhand)
      Else
        GoTo RegResult4
      End If
    End If

RegResult4:
    lRegResult = RegOpenKeyEx(hKey, strPath, 0, KEY_READ6432, keyhand)
    If lRegResult = 0 Then
      lResult = RegQueryValueEx(keyhand, strValue, 0, datatype, Space(lDataBufSize), lDataBufSize)
      'lResult now has the length of the string
    End If

    If lRegResult <> 0 Or lResult <> 0 Then
      If lRegResult = 0 Then RegCloseKey(keyhand)
      lRegResult = RegOpenKeyEx(hKey, strPath, 0, KEY_READ6464, keyhand)
      If lRegResult = 0 Then
        lResult = RegQueryValueEx(keyhand, strValue, 0, datatype, Space(lDataBufSize), lDataBufSize)
        'lResult now has the length of the string
        If lResult <> 0 Then RegCloseKey(keyhand) : GoTo RegResult9
      Else
        GoTo RegResult9
      End If
    End If
GETValue:
    Dim MYDATA As String = Space(lDataBufSize)
    lValueType = 0
    lResult = RegQueryValueEx(keyhand, strValue, 0, lValueType, MYDATA, lDataBufSize)
    If lResult = 0 Then
      intZeroPos = InStr(MYDATA, Chr(0), CompareMethod.Binary)
      If intZeroPos > 0 Then
        get_RegString_Hotfix = Left$(MYDATA, intZeroPos - 1)
      Else
        get_RegString_Hotfix = MYDATA
      End If
    End If
    lRegResult = RegCloseKey(keyhand)
RegResult9:
    Exit Function
  End Function

  '**********************************************************
  ' Name:g_RegEnumKey
  ' Purpose:Enumerates subkey names.
  ' Inputs: hkey - handle of hive (top key in this example) or use keyhandle of already opened registry key.
  'i is the index number to check
  'Outputs:Long: 0 if succesful
  'strKeyName - name of subkey.
  '**********************************************************
  Public Function g_RegEnumKey(ByVal hKey As Long, ByVal i As Integer, _
    ByRef strKeyName As String) As Long

    Dim strTemp As String
    Dim lngResult As Long

    ' This length is also passed as cchName, so a subkey name longer than the buffer does not fit
    ' and the call reports failure.
    strTemp = Space(300)

    lngResult = OSRegEnumKey(hKey, i, strTemp, Len(strTemp))
    ' strKeyName is assigned even when the call fails, so it holds a real name only when the
    ' returned code is 0.
    strKeyName = StripTerminator(strTemp)

    g_RegEnumKey = lngResult
  End Function

  ''' <summary>
  ''' Cuts a string at its first NUL, because the API calls leave a NUL-terminated name inside a
  ''' space-padded buffer; a string with no NUL comes back unchanged.
  ''' </summary>
  Public Function StripTerminator(ByVal strString As String) As String
    Dim intZeroPos As Integer

    intZeroPos = InStr(strString, Chr(0), CompareMethod.Binary)
    If intZeroPos > 0 Then
      StripTerminator = Left$(strString, intZeroPos - 1)
    Else
      StripTerminator = strString
    End If
  End Function

  ''' <summary>
  ''' Returns the value with each NUL turned into a space, or "" if it cannot be read or is not
  ''' REG_MULTI_SZ. Example: the entries A and B arrive as A, NUL, B, NUL, NUL and come back as "A B
  ''' " with two trailing spaces.
  ''' </summary>
  Public Function get_Multistring(ByVal hKey As Long, ByVal strPath As String, _
        ByVal strValue As String) As String
    ' Example of reading a multistring value from the registry
    ' NOTE: The multistring itself cannot exceed 255 characters
    ' So the buffer of 1000 characters retrieves everything
    Dim keyhand As Long
    Dim datatype As Integer
    Dim lResult As Long
    Dim strBuf As String
    Dim lDataBufSize As Long
    Dim lRegResult As Long
    lDataBufSize = 1000 'long enough for most
    get_Multistring = ""
    If InStr(1, UCase(strPath), UCase("\enum\")) > 0 Then
      'try more
      lRegResult = RegOpenKey(hKey, strPath, keyhand)
      If lRegResult = 0 Then
        lResult = RegQueryValueEx(keyhand, strValue, 0, datatype, Space(lDataBufSize), lDataBufSize)
        If lResult = 0 Then GoTo GETValue
        RegCloseKey(keyhand)
      Else
        GoTo RegResult2
      End If
    End If

RegResult2:
    lRegResult = RegOpenKeyEx(hKey, strPath, 0, KEY_READ6432, keyhand)
    If lRegResult = 0 Then
      lResult = RegQueryValueEx(keyhand, strValue, 0, datatype, Space(lDataBufSize), lDataBufSize)
      'lResult now has the length of the string
    End If

    If lRegResult <> 0 Or lResult <> 0 Then
      If lRegResult = 0 Then RegCloseKey(keyhand)
      lRegResult = RegOpenKeyEx(hKey, strPath, 0, KEY_READ6464, keyhand)
      If lRegResult = 0 Then
        lResult = RegQueryValueEx(keyhand, strValue, 0, datatype, Space(lDataBufSize), lDataBufSize)
        'lResult now has the length of the string
        If lResult <> 0 Then RegCloseKey(keyhand) : GoTo RegResult9
      Else
        GoTo RegResult9
      End If
    End If
GETValue:
    ' datatype comes from the last successful probe; any other type skips the read but still falls
    ' through to close the key.
    If datatype = REG_MULTI_SZ Then
      strBuf = Space(lDataBufSize)
      lResult = RegQueryValueEx(keyhand, strValue, 0, 0, _
        strBuf, lDataBufSize)
      If lResult = 0 Then
        get_Multistring = Replace(strBuf, vbNullChar, " ")
      End If
    End If
    lRegResult = RegCloseKey(keyhand)
RegResult9:
    Exit Function
  End Function

  ''' <summary>
  ''' Returns the DWORD, or 0 when no attempt can open and query it or the value is not REG_DWORD,
  ''' so a stored 0 and a missing value look the same.
  ''' </summary>
  Public Function getdword(ByVal hKey As Long, ByVal strPath As String, _
    ByVal strValueName As String) As Long
    Dim lngResult As Long
    Dim keyhand As Long
    Dim myregres As Long
    Dim lngBuf As Long
    Dim datatype As Long
    Dim lDataBufSize As Long
    getdword = 0
    lDataBufSize = 1000 'long enough for most
    If InStr(1, UCase(strPath), UCase("\enum\")) > 0 Then
      'try more
      lngResult = RegOpenKey(hKey, strPath, keyhand)
      If lngResult = 0 Then
        myregres = RegQueryValueEx(keyhand, strValueName, 0, datatype, Space(lDataBufSize), lDataBufSize)

        If myregres = 0 Then GoTo GETValue
        RegCloseKey(keyhand)
      Else
        GoTo RegResult3
      End If
    End If

RegResult3:
    lngResult = RegOpenKeyEx(hKey, strPath, 0, KEY_READ6432, keyhand)
    If lngResult = 0 Then
      myregres = RegQueryValueEx(keyhand, strValueName, 0, datatype, Space(lDataBufSize), lDataBufSize)
      'lResult now has the length of the string
    End If

    If lngResult <> 0 Or myregres <> 0 Then
      If lngResult = 0 Then RegCloseKey(keyhand)
      lngResult = RegOpenKeyEx(hKey, strPath, 0, KEY_READ6464, keyhand)
      If lngResult = 0 Then
        myregres = RegQueryValueEx(keyhand, strValueName, 0, datatype, Space(lDataBufSize), lDataBufSize)
        'lResult now has the length of the string
        If myregres <> 0 Then RegCloseKey(keyhand) : GoTo RegResult7
      Else
        GoTo RegResult7
      End If
    End If
GETValue:
    ' The probes used a string buffer and left lDataBufSize at the value's byte size; resetting it
    ' to 4 matches the integer the DWORD overload writes into.
    lDataBufSize = 4
    myregres = RegQueryValueExDword(keyhand, strValueName, 0, datatype, lngBuf, lDataBufSize)
    ' datatype is ByRef, so this read overwrites the probe's type; 4 equals REG_DWORD, and any
    ' other type leaves the result at 0.
    If myregres = 0 And datatype = 4 Then
      getdword = lngBuf
    End If
    lngResult = RegCloseKey(keyhand)
RegResult7:
    Exit Function
  End Function
End Module

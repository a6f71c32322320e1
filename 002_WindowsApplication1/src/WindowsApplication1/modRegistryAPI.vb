' Reads string values from the registry through the advapi32 ANSI functions, trying several open
' modes so a value can be found in either the 32-bit or the 64-bit registry view. get_RegString
' opens the key and queries once to confirm the value exists and to learn its size. It then
' queries again into a buffer of that size and cuts the text at the first null. The constants
' combine into the access masks passed to RegOpenKeyEx.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Strings

Namespace WindowsApplication1
Module modRegistryAPI
    ' Security key access constants
    Public Const KEY_WOW64_64KEY As Integer = &H100
    Public Const KEY_WOW64_32KEY As Integer = &H200
    Public Const KEY_ALL_ACCESS As Integer = &H2003F
    ' Registry Key value constants
    Public Const ERROR_SUCCESS As Long = 0
    Public Const ERROR_NO_MORE_ITEMS As Long = 259
    Public Const REG_SZ As Long = 1
    Public Const REG_BINARY As Long = 3
    Public Const REG_DWORD As Long = 4
    Public Const REG_MULTI_SZ As Long = 7
    Public Const REG_EXPAND_SZ As Long = 2
    ' Security key access constants
    Public Const KEY_QUERY_VALUE As Long = &H1
    Public Const KEY_ENUMERATE_SUB_KEYS As Long = &H8
    ' STANDARD_RIGHTS_READ = READ_CONTROL
    Public Const STANDARD_RIGHTS_READ As Long = &H20000
    Public Const SYNCHRONIZE As Long = &H100000
    Public Const KEY_NOTIFY As Long = &H10
    ''' <summary>
    ''' Equals KEY_READ32, since STANDARD_RIGHTS_READ and READ_CONTROL share the value &amp;H20000.
    ''' </summary>
    Public Const KEY_READ_RIGHT As Long = KEY_QUERY_VALUE Or _
            KEY_ENUMERATE_SUB_KEYS Or _
            KEY_NOTIFY Or _
            STANDARD_RIGHTS_READ
    Public Const READ_CONTROL As Long = &H20000
    ''' <summary>
    ''' 1 Or 8 Or &amp;H10 Or &amp;H20000 = &amp;H20019, read access without any registry view flag.
    ''' </summary>
    Public Const KEY_READ32 = _
            KEY_QUERY_VALUE Or _
            KEY_ENUMERATE_SUB_KEYS Or _
            KEY_NOTIFY Or _
            READ_CONTROL

    ''' <summary>
    ''' &amp;H20019 Or &amp;H200 = &amp;H20219, opening the 32-bit view of the registry.
    ''' </summary>
    Public Const KEY_READ6432 = _
    KEY_READ32 Or KEY_WOW64_32KEY

    ''' <summary>
    ''' &amp;H20019 Or &amp;H100 = &amp;H20119, opening the 64-bit view.
    ''' </summary>
    Public Const KEY_READ6464 = _
    KEY_READ32 Or KEY_WOW64_64KEY

    Public Declare Function RegOpenKeyEx Lib "advapi32.dll" _
        Alias "RegOpenKeyExA" (ByVal hKey As Integer, _
                               ByVal lpSubKey As String, _
                               ByVal ulOptions As Integer, _
                               ByVal samDesired As Integer, _
                               ByRef phkResult As Integer) As Integer

    Public Declare Function RegQueryValueEx Lib "advapi32.dll" _
        Alias "RegQueryValueExA" (ByVal hKey As Integer, _
                                  ByVal lpValueName As String, _
                                  ByVal lpReserved As Integer, _
                                  ByRef lpType As Integer, _
                                  ByVal lpData As String, _
                                  ByRef lpcbData As Integer) As Integer

    Public Declare Function RegOpenKey Lib "advapi32.dll" Alias "RegOpenKeyA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByRef phkResult As Integer) As Integer
    Public Declare Function OSRegEnumKey Lib "advapi32" Alias "RegEnumKeyA" _
                      (ByVal hKey As Integer, _
                       ByVal iSubKey As Integer, _
                       ByVal lpszName As String, _
                       ByVal cchName As Integer) As Integer
    Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer

    ''' <summary>
    ''' hKey is a predefined root such as HKEY_LOCAL_MACHINE; the result is an empty string when the
    ''' key cannot be opened or the value cannot be read.
    ''' </summary>
    Public Function get_RegString(ByVal hKey As Long, ByVal strPath As String, ByVal strValue As String) As String

        Dim hCurrentKey As Integer
        Dim lResult As Integer
        Dim lValueType As Integer
        Dim strBuffer As String
        Dim success As Long
        Dim bFound As Boolean = False

        Dim lDataBufferSize As Integer = 1000
        Dim Ret As String = ""
        Dim sPos As Integer
        ' First we must open the Registry key

        If InStr(1, UCase(strPath), UCase("\enum\")) > 0 Then
            ' Paths containing \enum\, matched case-insensitively, are first opened with
            ' RegOpenKey, which takes no access mask or view flag.
            success = RegOpenKey(hKey, strPath, hCurrentKey)

            If success = ERROR_SUCCESS Then
                ' Once open, query the data in the key
                lResult = RegQueryValueEx(hCurrentKey, strValue, 0&, lValueType, Space(lDataBufferSize), lDataBufferSize)
                ' On success the key stays open for the final read below; on failure it is closed
                ' and the WOW64 attempts follow.
                If lResult = ERROR_SUCCESS Then bFound = True Else RegCloseKey(hCurrentKey)
            End If
        End If

        If Not bFound Then
            ' Tries the 32-bit view first, then falls back to the 64-bit view if opening or
            ' querying fails.
            success = RegOpenKeyEx(hKey, strPath, 0, KEY_READ6432, hCurrentKey)

            If success = ERROR_SUCCESS Then
                ' Once open, query the data in the key
                lResult = RegQueryValueEx(hCurrentKey, strValue, 0&, lValueType, Space(lDataBufferSize), lDataBufferSize)
            End If

            If success <> ERROR_SUCCESS Or lResult <> ERROR_SUCCESS Then
                ' Closes the handle only if the first open succeeded, before hCurrentKey is
                ' overwritten.
                If success = ERROR_SUCCESS Then RegCloseKey(hCurrentKey)
                success = RegOpenKeyEx(hKey, strPath, 0, KEY_READ6464, hCurrentKey)

                If success <> ERROR_SUCCESS Then
                    Return Ret
                End If

                ' Once open, query the data in the key
                lResult = RegQueryValueEx(hCurrentKey, strValue, 0&, lValueType, Space(lDataBufferSize), lDataBufferSize)
                If lResult <> ERROR_SUCCESS Then
                    RegCloseKey(hCurrentKey)
                    Return Ret
                End If
            End If
        End If

        ' Each successful query leaves lDataBufferSize, passed ByRef, holding the value's size in
        ' bytes, so this buffer is sized to the data just found.
        strBuffer = StrDup(lDataBufferSize, " ")


        lResult = RegQueryValueEx(hCurrentKey, strValue, 0&, 0, strBuffer, lDataBufferSize)
        RegCloseKey(hCurrentKey)

        If lResult = ERROR_SUCCESS Then
            ' The returned data ends with a null, so the text is cut at the first Chr(0); a binary
            ' compare is forced because the module uses Option Compare Text.
            sPos = InStr(strBuffer, Chr(0), CompareMethod.Binary)

            If sPos > 0 Then
                Ret = Left$(strBuffer, sPos - 1)
            Else
                Ret = strBuffer
            End If

        End If

        get_RegString = Ret
    End Function
    ''' <summary>
    ''' Returns the text before the first null character, e.g. "abc" &amp; Chr(0) &amp; "x" gives
    ''' "abc"; a string without a null is returned unchanged.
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

End Module
End Namespace

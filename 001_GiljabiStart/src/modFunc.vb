Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Text
Module modFunc
    '============================================
    'ini 파일에 Write
    '============================================
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    '============================================
    'ini 파일에서 읽기
    '============================================
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Writes Value under Section and Key through the Windows profile API, into sFile when given or
    ''' otherwise into peltara.ini inside the Win_Dir folder. The API's return value goes into
    ''' sValue and is not checked. Any exception is caught and ignored, so the caller gets no sign
    ''' that a write failed.
    ''' </summary>
    Public Sub g_Set_Ini(ByVal Section As String, ByVal Key As String, ByVal Value As String, Optional ByVal sFile As String = "")
        Dim sValue As Integer
        Dim iniFilePath As String

        If sFile <> "" Then iniFilePath = sFile Else iniFilePath = Win_Dir & "\peltara.ini"

        Try
            sValue = WritePrivateProfileString(Section, Key, Value, iniFilePath)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub g_Set_Ini_User(ByVal Section As String, ByVal Key As String, ByVal Value As String, Optional ByVal sFile As String = "")
        Dim sValue As Integer
        Dim iniFilePath As String

        ' Inst_Path_User is joined to the file name with no separator, so it must already end with
        ' a backslash for the file to land inside that folder.
        If sFile <> "" Then iniFilePath = sFile Else iniFilePath = Inst_Path_User & "user_setting.ini"

        Try
            sValue = WritePrivateProfileString(Section, Key, Value, iniFilePath)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the value of Key in Section, from sFile or by default from peltara.ini in Win_Dir.
    ''' The default passed to the API is an empty string, so a missing file, section or key returns
    ''' "". Values longer than the 4096-character buffer come back cut short.
    ''' </summary>
    Public Function g_read_Ini(ByVal Section As String, ByVal Key As String, Optional ByVal sFile As String = "") As String
        Dim ret As String
        Dim i_Len As Integer
        Dim buf As StringBuilder
        Dim iniFilePath As String

        buf = New StringBuilder(4096)
        If sFile <> "" Then iniFilePath = sFile Else iniFilePath = Win_Dir & "\peltara.ini"

        Try
            i_Len = GetPrivateProfileString(Section, Key, "", buf, 4096, iniFilePath)
            ' The API writes a null-terminated string into buf, so ToString yields only the value
            ' that was read.
            ret = buf.ToString()
        Catch ex As Exception
            ret = ""
        End Try

        g_read_Ini = ret
    End Function
    ''' <summary>
    ''' Works the same way as g_read_Ini, but by default reads user_setting.ini under
    ''' Inst_Path_User, on the same trailing-backslash assumption as g_Set_Ini_User.
    ''' </summary>
    Public Function g_read_Ini_User(ByVal Section As String, ByVal Key As String, Optional ByVal sFile As String = "") As String
        Dim ret As String
        Dim i_Len As Integer
        Dim buf As StringBuilder
        Dim iniFilePath As String

        buf = New StringBuilder(4096)
        If sFile <> "" Then iniFilePath = sFile Else iniFilePath = Inst_Path_User & "user_setting.ini"

        Try
            i_Len = GetPrivateProfileString(Section, Key, "", buf, 4096, iniFilePath)
            ret = buf.ToString()
        Catch ex As Exception
            ret = ""
        End Try

        g_read_Ini_User = ret
    End Function

End Module

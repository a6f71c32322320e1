' Process and registry helpers scoped to the caller's Windows session. g_Find_ProcessName and
' g_PrevInstance both filter process lists by the current SessionId, so instances in other
' sessions are ignored. gGetUserName reads the session's logged-on account name through
' get_RegString. The HKEY_* constants are the Win32 predefined root handles, used to pick the root
' in g_Get_RegValue and get_RegString.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Strings
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Diagnostics
Imports Microsoft.Win32
Imports System.Security.Principal


Namespace WindowsApplication1
Module modProcess
    ''' <summary>
    ''' These values have the high bit set, so as Integer they are negative.
    ''' </summary>
    Public Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Public Const HKEY_USERS As Integer = &H80000003
    Public Const HKEY_PERFORMANCE_DATA As Integer = &H80000004
    Public Const HKEY_CURRENT_CONFIG As Integer = &H80000005
    Public Const HKEY_DYN_DATA As Integer = &H80000006

    Public Function g_Find_ProcessName(ByVal sProcessName As String) As Boolean
        Dim sSplit As String()
        Dim booArrFound As Boolean = False
        Dim bResult As Boolean
        Try

            Dim CurrentSessionId As Integer
            Dim pProc As Process
            Dim pProcesses As Process()

            CurrentSessionId = Diagnostics.Process.GetCurrentProcess().SessionId
            ' Only the text before the first dot is used, since process names carry no extension;
            ' e.g. "app.exe" becomes "app".
            sSplit = Split(sProcessName, ".")

            pProcesses = System.Diagnostics.Process.GetProcessesByName(sSplit(0))

            booArrFound = False
            For Each pProc In pProcesses
                ' A process counts only with a case-insensitive name match and the same session as
                ' this process.
                If UCase(pProc.ProcessName) = UCase(sSplit(0)) And pProc.SessionId = CurrentSessionId Then
                    booArrFound = True
                    Exit For
                End If
            Next

            bResult = booArrFound

        Catch ex As Exception
            ' On any error bResult stays at its default False, so the caller treats the process as
            ' not running.
            Err.Clear()
        End Try
        g_Find_ProcessName = bResult
    End Function
    Public Function gGetUserName() As String
        Dim Current_SessionId As String
        Dim sFormat As String
        Dim tempUserName As String
        Dim sResult As String = ""

        Current_SessionId = Diagnostics.Process.GetCurrentProcess().SessionId.ToString

        ' The key is per session, e.g. ...SessionData\1 for session 1, and LoggedOnUsername is
        ' read from HKEY_LOCAL_MACHINE.
        sFormat = "SOFTWARE\Microsoft\Windows\CurrentVersion\Authentication\LogonUI\SessionData\" & _
        Current_SessionId

        tempUserName = get_RegString(HKEY_LOCAL_MACHINE, sFormat, "LoggedOnUsername")
        If tempUserName <> "" Then
            ' Removes the .\ prefix that marks a local account, e.g. .\name becomes name; an
            ' absent value yields an empty string.
            sResult = Trim(Replace(tempUserName, ".\", ""))
        End If
        gGetUserName = sResult
    End Function
    ''' <summary>
    ''' Returns the raw value object and writes its kind back through valueKind; a missing key, an
    ''' unmatched hkey or any error returns an empty string instead.
    ''' </summary>
    Public Function g_Get_RegValue(ByVal hkey As Long, ByVal keyPath As String, ByVal key As String, Optional ByRef valueKind As Microsoft.Win32.RegistryValueKind = RegistryValueKind.String) As Object
        Dim regKey As RegistryKey = Nothing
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

            If IsNothing(regKey) Then Return ""
            valueKind = regKey.GetValueKind(key)
            Return regKey.GetValue(key)
        Catch ex As Exception
            Return ""
        Finally
            ' Runs on every return path, including the early Return for a missing key.
            If regKey IsNot Nothing Then regKey.Close()
        End Try
    End Function
    Public Function g_PrevInstance() As Boolean
        Dim pProcesses As Process()
        Dim nSessionId As Integer
        Dim pProcess As Process

        pProcesses = System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)
        If UBound(pProcesses) < 0 Then
            Return False
        End If

        nSessionId = System.Diagnostics.Process.GetCurrentProcess().SessionId

        For Each pProcess In pProcesses
            ' Excludes this process by Id, so only another copy in the same session counts.
            If nSessionId = pProcess.SessionId And System.Diagnostics.Process.GetCurrentProcess().Id <> pProcess.Id Then
                Return True
            End If
        Next
        Return False
    End Function
End Module
End Namespace

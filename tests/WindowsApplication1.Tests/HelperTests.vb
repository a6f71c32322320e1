Imports System.IO
Imports Microsoft.Win32
Imports Xunit
Imports WindowsApplication1

Public Class HelperTests

    ''' <summary>
    ''' Ends with a backslash so the process's session id can be appended to form the per-session
    ''' subkey.
    ''' </summary>
    Private Const SessionKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Authentication\LogonUI\SessionData\"

    ' The helper's job: the user's user_setting.ini takes [userinfo] values and gives them back.
    <Fact>
    Public Sub IniWriteThenRead()
        ' A random temp folder gives the ini its own file; the folder is removed at the end.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Dim ini As String = dir & "\user_setting.ini"
        ' A Boolean value is stored as its text and reads back as "True".
        mdMain.g_Set_Ini("userinfo", "internet", True, ini)
        mdMain.g_Set_Ini("userinfo", "network", "True-100.5", ini)
        ' The second write to network replaces the first rather than adding a line.
        mdMain.g_Set_Ini("userinfo", "network", "False-200.5", ini)
        Assert.Equal("True", mdMain.g_read_Ini("userinfo", "internet", ini))
        ' Section and key are found regardless of case.
        Assert.Equal("False-200.5", mdMain.g_read_Ini("UserInfo", "NETWORK", ini))
        ' An absent key and an absent file both read as "".
        Assert.Equal("", mdMain.g_read_Ini("userinfo", "current", ini))
        Assert.Equal("", mdMain.g_read_Ini("userinfo", "current", dir & "\absent.ini"))
        ' Three lines, the [userinfo] header plus internet and network, leave 2 after subtracting
        ' the header.
        Assert.Equal(2, File.ReadAllLines(dir & "/user_setting.ini").Length - 1)
        Directory.Delete(dir, True)
    End Sub

    ' The helper writes into the folder of the user named in the session's logon data.
    <Fact>
    Public Sub UserNameFromLogonSession()
        ' The earlier LoggedOnUsername is saved so Finally can put it back, or delete it when
        ' there was none.
        Dim key As String = SessionKey & Process.GetCurrentProcess().SessionId
        Dim before As Object = Registry.LocalMachine.OpenSubKey(key)?.GetValue("LoggedOnUsername")
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(key)
            k.SetValue("LoggedOnUsername", ".\tester")
        End Using
        Try
            ' each read gives its key handle back
            For i As Integer = 1 To 300
                modRegistryAPI.get_RegString(modProcess.HKEY_LOCAL_MACHINE, key, "LoggedOnUsername")
            Next
            ' The ".\" prefix is dropped from ".\tester", leaving the bare name.
            Assert.Equal("tester", modProcess.gGetUserName())
            ' A missing value and a missing key both give "".
            Assert.Equal("", modRegistryAPI.get_RegString(modProcess.HKEY_LOCAL_MACHINE, key, "NoSuchValue"))
            Assert.Equal("", modRegistryAPI.get_RegString(modProcess.HKEY_LOCAL_MACHINE, key & "\nokey", "LoggedOnUsername"))
        Finally
            Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(key)
                If before Is Nothing Then k.DeleteValue("LoggedOnUsername") Else k.SetValue("LoggedOnUsername", before)
            End Using
        End Try
    End Sub

    ' The helper keeps running while a watched program runs, and ends when none does.
    <Fact>
    Public Sub ProcessLookupByName()
        Dim exe As String = Path.Combine(Path.GetTempPath(), "giljabitest.exe")
        ' Copying /bin/sleep under a new name gives a process whose name the lookup must match;
        ' the 300 ms pause lets it start before the check.
        File.Copy("/bin/sleep", exe, True)
        Using p As Process = Process.Start(exe, "30")
            Try
                Threading.Thread.Sleep(300)
                ' The name is looked up with its .exe extension.
                Assert.True(modProcess.g_Find_ProcessName("giljabitest.exe"))
                Assert.False(modProcess.g_Find_ProcessName("nosuchprogram.exe"))
            Finally
                ' Killed in Finally so the 30-second process does not outlive the test.
                p.Kill()
            End Try
        End Using
    End Sub

End Class

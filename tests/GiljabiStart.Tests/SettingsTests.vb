Imports Xunit
Imports GiljabiStart

' The INI files and the registry as the program reads them (kernel32 and advapi32 stand-ins).
<Collection("install")>
Public Class SettingsTests

    ''' <summary>
    ''' Each read below looks up this key under HKEY_LOCAL_MACHINE with the subkey \0 appended.
    ''' </summary>
    Private Const SessionData As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Authentication\LogonUI\SessionData"

    <Fact>
    Public Sub IniDefaultsToPeltaraAndUserSetting()
        ' The value is written with a mixed-case section and key and no file, then read in lower
        ' case from windows\peltara.ini under the install folder, so both the default file and
        ' case-insensitive names are checked.
        modFunc.g_Set_Ini("UserInfo", "Work_User", "tester")
        Assert.Equal("tester", modFunc.g_read_Ini("userinfo", "work_user", InstallFixture.Folder & "\windows\peltara.ini"))
        ' The value is blanked afterwards, so other tests sharing the install fixture read it as
        ' empty.
        modFunc.g_Set_Ini("userinfo", "work_user", "")
        modFunc.g_Set_Ini_User("EVENT", "time", "now")
        Assert.Equal("now", modFunc.g_read_Ini_User("event", "TIME", modMain.Inst_Path_User & "user_setting.ini"))
        Assert.Equal("", modFunc.g_read_Ini("userinfo", "nosuchkey"))
    End Sub

    <Fact>
    Public Sub RegistryReadsOfTheLogonSessions()
        ' The expected value is the account name prefixed with a dot and a backslash.
        Dim user As String = ".\" & Environment.UserName
        Assert.Equal(user, modRegistryAPI.get_RegString(_modRegistry.HKEY_LOCAL_MACHINE, SessionData & "\0", "LoggedOnUsername"))
        Assert.Equal(user, _modRegistry.g_Get_RegValue(_modRegistry.HKEY_LOCAL_MACHINE, SessionData & "\0", "LoggedOnUsername"))
        Assert.Equal("", modRegistryAPI.get_RegString(_modRegistry.HKEY_LOCAL_MACHINE, SessionData & "\0", "NoSuchValue"))
        Assert.Equal(Environment.UserName, _modRegistry.gGetUserName())
        Assert.Contains(Environment.UserName & ",", _modRegistry.gGetAllUserName())
    End Sub

End Class

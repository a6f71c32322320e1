Imports Xunit
Imports GiljabiStart
Imports GiljabiStart.My

<Collection("install")>
Public Class StartupTests

    ' Main, before frmMain exists: the paths, the user, the server and the run flag.
    <Fact>
    Public Sub MainSetsWhatTheProgramReads()
        Dim inst As String = InstallFixture.Folder & "\"
        Assert.Equal(inst, modMain.Inst_Path)
        Assert.Equal(Environment.UserName, modMain.sUserName)
        Assert.Equal(inst & "user\" & Environment.UserName & "\", modMain.Inst_Path_User)
        Assert.Equal(inst & "v_user\", modMain.Inst_Path_V_User)
        Assert.Equal(InstallFixture.Folder & "/windows", modOS.Win_Dir)
        Assert.Equal("http://127.0.0.1:8199", modMain.site_TmpName)
        Assert.Equal("English", modOS.User_Lang)
        Assert.Equal("0009", modOS.User_Lang_ID)
        Assert.True(modMain.gRunChk)
        Assert.True(IO.File.Exists(InstallFixture.Folder & "/v_user/up_list_1.xml"))
    End Sub

    ' The tray icon and its menu in the UI language.
    <Fact>
    Public Sub TrayIconAndMenuInUiLanguage()
        Dim frm As frmMain = MyProject.Forms.frmMain
        iconstray.AddIcon(frm)
        frm.mnu_Caption_Check()
        Assert.True(frm.NotifyIcon.Visible)
        Assert.Equal("Update Notifier", frm.NotifyIcon.Text.TrimEnd(ChrW(0)))
        Assert.Equal("Program information", frm.mnu_Prg_Info.Text)
        Assert.Equal("Run program", frm.mnu_Gil_Run.Text)
        Assert.Equal("Update options", frm.mnu_Opt.Text)
        Assert.Equal("Alarm exclusions", frm.mnu_AlarmExcl.Text)
        Assert.Equal("Exit", frm.mnu_Exit.Text)
    End Sub

End Class

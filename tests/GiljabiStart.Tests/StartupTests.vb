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

    ' Started as the README starts it (stubs/start.sh), a second copy ends at once while the first
    ' runs on.
    <Fact>
    Public Sub SecondStartEndsWhileTheFirstRuns()
        Dim start As New ProcessStartInfo("bash", InstallFixture.Top & "/stubs/start.sh") With {.UseShellExecute = False}
        start.EnvironmentVariables.Remove("windir")
        Using first As Process = Process.Start(start)
            Try
                ' start.sh becomes the program once it has laid out the install (Mono names a
                ' process it started by the program's path)
                For tries As Integer = 1 To 60
                    If first.WaitForExit(1000) OrElse IO.Path.GetFileName(Process.GetProcessById(first.Id).ProcessName) = "GiljabiStart" Then Exit For
                Next
                Using second As Process = Process.Start(start)
                    Dim ended As Boolean = second.WaitForExit(30000)
                    If Not ended Then second.Kill()
                    Assert.True(ended)
                End Using
                Assert.False(first.HasExited)
            Finally
                If Not first.HasExited Then first.Kill()
            End Try
        End Using
    End Sub

End Class

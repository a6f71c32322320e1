Imports System.IO
Imports System.Reflection
Imports Xunit
Imports GiljabiStart
Imports GiljabiStart.My

' The tray menu, the control file down.ini and the live-version check.
<Collection("install")>
Public Class TrayAndControlTests

    ''' <summary>
    ''' Each test reads only the lines added to this file during its own action, so launches logged
    ''' by earlier tests don't count.
    ''' </summary>
    Private Shared ReadOnly Log As String = InstallFixture.Folder & "/standins.log"
    Private Shared ReadOnly DownIni As String = "/lg_swupdate/update/down.ini"
    Private Shared ReadOnly Live As String = InstallFixture.Top & "/stubs/server/www/auto_four/AB100/0009/"

    ''' <summary>
    ''' Counts the log's lines before act, waits a fixed second for launched programs to write, then
    ''' returns only the new lines; a missing file counts as zero lines before and as no lines
    ''' after.
    ''' </summary>
    Private Shared Function Launched(ByVal act As Action) As String()
        Dim before As Integer = If(File.Exists(Log), File.ReadAllLines(Log).Length, 0)
        act()
        Threading.Thread.Sleep(1000)
        Return If(File.Exists(Log), File.ReadAllLines(Log).Skip(before).ToArray(), New String() {})
    End Function

    ''' <summary>
    ''' Runs the message loop until done returns True or 10 seconds pass; it does not fail on a
    ''' timeout, so each caller asserts the condition itself.
    ''' </summary>
    Private Shared Sub Pump(ByVal done As Func(Of Boolean))
        Dim until As Date = Date.Now.AddSeconds(10)
        Do Until done() Or Date.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ' Mouse input as the user gives it: the control's event, which the form's handler joins.
    Private Shared Sub Raise(ByVal control As Windows.Forms.Control, ByVal name As String, ByVal e As EventArgs)
        ' Calls the protected On... method by reflection so the event fires through the control as
        ' real input would; with a wrong name, GetMethod returns Nothing and Invoke throws.
        GetType(Windows.Forms.Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {e})
    End Sub

    Private Shared Sub Click(ByVal control As Windows.Forms.Control)
        Raise(control, "OnClick", EventArgs.Empty)
    End Sub

    ' Once it has slid in, the popup follows the mouse while the button is held.
    <Fact>
    Public Sub PopupDragsWithTheMouse()
        user_Msg.Get_Opt_Msg("opt1_msg1")
        Pump(Function() modMain.Form_Show)
        Dim popup As frmMSGShow = MyProject.Forms.frmMSGShow
        Dim left As Integer = popup.Left, top As Integer = popup.Top
        ' Pressing at (10,10) and moving to (60,40) should shift the popup 50 to the right and 30
        ' down from where it was when the button was pressed.
        Raise(popup, "OnMouseDown", New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 10, 10, 0))
        Raise(popup, "OnMouseMove", New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 60, 40, 0))
        Raise(popup, "OnMouseUp", New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 60, 40, 0))
        Assert.Equal({left + 50, top + 30}, {popup.Left, popup.Top})
        popup.ImgExit_Click(popup.ImgExit, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub MenuItemsStartTheirPrograms()
        Dim frm As frmMain = MyProject.Forms.frmMain
        Dim started As String() = Launched(Sub()
                                               frm.mnu_Prg_Info.PerformClick()
                                               frm.mnu_Gil_Run.PerformClick()
                                               frm.mnu_Opt.PerformClick()
                                               frm.mnu_AlarmExcl.PerformClick()
                                           End Sub)
        ' The lines are sorted before comparing, so only which four command lines were logged is
        ' checked, not their order.
        Assert.Equal({"autoupdate.exe gilautouc excl restart", "giljabi.exe -opt", "giljabi.exe -proinfo", "giljabi.exe -tray"},
                     started.OrderBy(Function(line) line))
    End Sub

    ' The exclusion list is not opened a second time while autoupdate runs.
    <Fact>
    Public Sub AlarmExclusionsWaitForARunningAutoupdate()
        ' A copy of /bin/sleep named autoupdate.exe runs for 30 seconds under that name; the 300
        ' ms pause lets it start before the menu click.
        Dim exe As String = Path.Combine(Path.GetTempPath(), "autoupdate.exe")
        File.Copy("/bin/sleep", exe, True)
        Using running As Process = Process.Start(exe, "30")
            Try
                Threading.Thread.Sleep(300)
                Assert.Empty(Launched(Sub() MyProject.Forms.frmMain.mnu_AlarmExcl.PerformClick()))
            Finally
                ' The process is killed in Finally, so a failed assertion does not leave it
                ' running into later tests.
                running.Kill()
            End Try
        End Using
    End Sub

    ' down.ini, as another program writes it: refresh closes the popup on screen, cancel stops a
    ' download.
    <Fact>
    Public Sub DownIniRefreshAndCancel()
        Dim frm As frmMain = MyProject.Forms.frmMain
        ' frmMain is shown if it is hidden, and its start timer is switched off so the start-up
        ' check does not run during this test.
        If Not frm.Visible Then
            frm.Show()
            frm.Timer_FStart.Enabled = False
        End If
        user_Msg.Get_Opt_Msg("opt1_msg1")
        Pump(Function() modMain.Form_Show)
        Assert.True(MyProject.Forms.frmMSGShow.Visible)

        ' The key is the user name plus _giljabistart; the test expects the program to close the
        ' popup and then clear this value back to empty.
        modFunc.g_Set_Ini("refresh", modMain.sUserName & "_giljabistart", "refresh", DownIni)
        Pump(Function() Not MyProject.Forms.frmMSGShow.Visible)
        Assert.False(MyProject.Forms.frmMSGShow.Visible)
        Assert.Equal("", modFunc.g_read_Ini("refresh", modMain.sUserName & "_giljabistart", DownIni))

        ' bDone is reset first, so the Pump below ends early only on a cancel handled after this
        ' point.
        modDownloading.bDone = False
        modFunc.g_Set_Ini("command", "cmd", "cancel", DownIni)
        Pump(Function() modDownloading.bDone)
        ' The command is cleared so that later downloads in the shared install folder are not
        ' cancelled.
        modFunc.g_Set_Ini("command", "cmd", "", DownIni)
        Assert.True(modDownloading.bDone)
    End Sub

    ' process=terminate ends the running program.
    <Fact>
    Public Sub DownIniTerminateEndsTheProgram()
        ' A separate copy of the program is run with mono from the install folder, so ending it
        ' does not end the test process.
        Dim start As New ProcessStartInfo("mono", "GiljabiStart.exe") With {.WorkingDirectory = InstallFixture.Folder, .UseShellExecute = False}
        Using program As Process = Process.Start(start)
            Try
                ' written again each second, as the program starts its watch only once it has loaded
                For second As Integer = 1 To 30
                    modFunc.g_Set_Ini("livecheck", "process", "terminate", DownIni)
                    If program.WaitForExit(1000) Then Exit For
                Next
                Assert.True(program.HasExited)
            Finally
                ' The value is blanked in Finally, so a leftover terminate does not end later
                ' copies.
                modFunc.g_Set_Ini("livecheck", "process", "", DownIni)
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    ' A newer module on the server, with newer files, is live; an equal one is not. The live
    ' popup's click restarts the update program in wait mode.
    <Fact>
    Public Sub LiveVersionCheck()
        ' Against the values that the Finally block restores (1.0.0 and 20100101), the check
        ' should report no live version.
        Assert.False(modLiveCheck.chkLiveVersion())
        File.WriteAllText(Live & "filever.dat", "1.1.0" & vbLf)
        File.WriteAllText(Live & "filedate.ini", "[dateinfo]" & vbLf & "GiljabiStart.exe=20120101" & vbLf)
        ' The version and the file date are both raised together, to 1.1.0 and 20120101, and
        ' restored in Finally so later tests see the equal version again.
        Try
            Assert.True(modLiveCheck.chkLiveVersion())
        Finally
            File.WriteAllText(Live & "filever.dat", "1.0.0" & vbLf)
            File.WriteAllText(Live & "filedate.ini", "[dateinfo]" & vbLf & "GiljabiStart.exe=20100101" & vbLf)
        End Try
        user_Msg.Get_Opt_Msg("opt_live")
        Dim popup As frmMSGShow = MyProject.Forms.frmMSGShow
        Assert.Equal("Updates available", popup.Label2.Text)
        ' Clicking the message label must launch autoupdate with gilautouc wait restart; Contains
        ' allows other lines logged in the same second.
        Assert.Contains("autoupdate.exe gilautouc wait restart", Launched(Sub() Click(popup.lbl_Msg)))
        popup.ImgExit_Click(popup.ImgExit, EventArgs.Empty)
    End Sub

End Class

' Hidden tray form that runs a background update check and shows download state through a tray
' icon and its context menu. Load moves the form off screen. On a run where gRunChk is already
' set, Load arms the one-shot Timer_FStart and watches down.ini, in an update folder at the drive
' root, for terminate, refresh and cancel commands. Timer_FStart_Tick reads user settings, resets
' item selections in up_list_1.xml, sets menu captions and calls Run_Again. Run_Again checks the
' connection, runs a fixed series of system and list checks, then offers downloads, shows a
' message, starts another updater or re-arms tmrTimeCheck. Shared flags (bStart, bReStart,
' bIconClick, bmnuRefresh, User_Process_Current) link tray double-clicks, the timers and the menu.
Option Strict Off
Option Explicit On
Imports System.Xml
Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Private Inet_Time_Count As Short
    Private User_Later_Get_Time As String
    Private User_Later_Get_Opt As String
    Private User_Later_Get_OptTime As String
    Private bShow As Boolean
    ''' <summary>
    ''' True only while Run_Again was started from a tray double-click; Run_Again clears it again on
    ''' the icon-click path.
    ''' </summary>
    Private bIconClick As Boolean
    Private bAutoShow As Boolean
    Dim iRefresh_cnt As Integer
    ''' <summary>
    ''' Counter for the fixed pause in Run_Again; reset to 0 before each use.
    ''' </summary>
    Dim iPNPWait As Integer
    ''' <summary>
    ''' Set only in the second-run branch of Load and read by Timer4 as the gate for its menu
    ''' refresh.
    ''' </summary>
    Dim bCheckDownloading As Boolean
    ''' <summary>
    ''' Cached tooltip parts filled by Timer4. Note the crossed mapping: _1 holds downloading_msg2,
    ''' _2 holds downloading_msg1 and _3 holds downloading_pause_msg2.
    ''' </summary>
    Dim sDownloadingMSG_1 As String
    Dim sDownloadingMSG_2 As String
    Dim sDownloadingMSG_3 As String

    Private Sub frmMain_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        ' The form is never meant to be seen, so every activation hides it again; only the tray
        ' icon stays visible.
        Me.Visible = False
    End Sub

    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim strSysLang As String
        ' Moves the window off screen so it does not flash before Activated hides it.
        Me.Left = -400
        strSysLang = Get_Language_Change()

        If UCase(strSysLang) = UCase("korean") Then
            Label1.Text = "잠시만 기다려 주십시요"
        Else
            Label1.Text = "Please wait a moment."
        End If

        ' The first call with gRunChk False only sets the flag. The setup below runs only when
        ' gRunChk was already True; mnu_Exit and the option-4 path in Run_Again set it back to
        ' False.
        If gRunChk = False Then
            gRunChk = True
        Else

            bShow = True
            bStart = True
            bAutoShow = True
            bIconClick = False

            ' Armed before the Try, so the startup check still runs if the watcher setup below
            ' fails and Load exits early.
            Timer_FStart.Enabled = True

            bCheckDownloading = True

            Try
                Dim watch2 As New System.IO.FileSystemWatcher()
                watch2.Path = System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory) + "lg_swupdate\update"

                watch2.NotifyFilter = (System.IO.NotifyFilters.LastAccess _
                            Or System.IO.NotifyFilters.LastWrite _
                            Or System.IO.NotifyFilters.FileName _
                            Or System.IO.NotifyFilters.DirectoryName)

                watch2.Filter = "down.ini"
                ' With SynchronizingObject set to the form, Changed events run on the UI thread,
                ' so downOnChanged can touch forms and menus directly.
                watch2.SynchronizingObject = Me
                AddHandler watch2.Changed, AddressOf downOnChanged
                watch2.EnableRaisingEvents = True

            Catch ex As Exception
                Exit Sub
            End Try

        End If

    End Sub
    Private Sub downOnChanged(ByVal source As Object, ByVal e As System.IO.FileSystemEventArgs)

        Dim sdowncommand As String
        ' down.ini acts as a command channel. The livecheck/process key is compared
        ' case-insensitively, and "terminate" ends the process at once through End, with no form
        ' closing events.
        sdowncommand = g_read_Ini("livecheck", "process", System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")
        If LCase(sdowncommand) = "terminate" Then
            End
        End If

        If Form_Show = True Then

            ' The key is per user (sUserName plus "_giljabistart"). It is cleared right after it
            ' is acted on, so one "refresh" closes the message window only once.
            sdowncommand = g_read_Ini("refresh", sUserName & "_giljabistart", System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")
            If LCase(sdowncommand) = "refresh" Then
                frmMSGShow.ImgExit_Click(frmMSGShow.ImgExit, New System.EventArgs())
                g_Set_Ini("refresh", sUserName & "_giljabistart", "", System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")


            End If

        End If

        sdowncommand = g_read_Ini("command", "cmd", System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")
        ' Unlike the keys above, this check is case-sensitive: only the exact value "cancel" sets
        ' modDownloading.bDone. Timer4 repeats the same check on each tick.
        If sdowncommand = "cancel" Then
            modDownloading.bDone = True
        End If

    End Sub
    Private Sub Timer_FStart_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer_FStart.Tick

        ' One-shot timer: it turns itself off first so the startup sequence runs once.
        Timer_FStart.Enabled = False

        On Error GoTo ErrorHandler

        Call Get_UserInformation()

        First_User_Process_Current = "start"

        If First_User_Process_Current = "downloading" Then
        Else
            ' An option of "1" marks every item as not currently selected ("0"); any other value
            ' marks them as selected. Download and setup selection are set to "1" in both cases.
            If User_Get_Option = "1" Then
                Call Set_AllSelect_Default_Check("0")
            Else
                Call Set_AllSelect_Default_Check("1")
            End If

        End If

        mnu_Caption_Check()
        bmnuRefresh = True

        ' Stores the current time under EVENT/time in user_setting.ini together with raising
        ' bmnuRefresh. The same pair is written at each refresh point in Run_Again and in
        ' mnu_down_cancel_Click.
        g_Set_Ini("EVENT", "time", Date.Now.ToString, Inst_Path_User & "user_setting.ini")

        ' The tray icon is added before Run_Again, so it is present during the long checks that
        ' follow.
        Call AddIcon(Me, "SELSALIO Intelligent Update")

        Dim string_current As String
        Dim string_work_user As String


        string_current = g_read_Ini("userinfo", "current", "")
        string_work_user = Trim(g_read_Ini("userinfo", "work_user", ""))

        Call Run_Again()

        Exit Sub
' A failed step is skipped, so the tray icon and the check still come.
ErrorHandler:
        Resume Next

    End Sub
    Sub Run_Again()

        On Error GoTo ErrorHandler

        ' bReStart stays True while this run is in progress. NotifyIcon_MouseDoubleClick ignores
        ' clicks while it is set, because the DoEvents calls below can dispatch a click in the
        ' middle of the run.
        bReStart = True
        modDownloading.Update_Site_ConCheck()

        Call delete_file(virtual_path)

        System.Windows.Forms.Application.DoEvents()

        modDownloading.User_Current_Job = Trim(g_read_Ini_User("userinfo", "giljabi_job", ""))

        System.Windows.Forms.Application.DoEvents()

        ' i_Connect is read right after Update_Site_ConCheck and picks between the full online run
        ' and the short offline branch below.
        If i_Connect = True Then

            iPNPWait = 0

            ' Pauses about two seconds while keeping the UI responsive. The counter goes 0→1
            ' (sleep), 1→2 (sleep), and the loop exits when it sees 2 > 1.
            Do While 1
                If iPNPWait > 1 Then Exit Do
                iPNPWait = iPNPWait + 1
                System.Threading.Thread.Sleep(1000)
                System.Windows.Forms.Application.DoEvents()
            Loop

            Call g_ShellWaitPnP(Inst_Path & "pnp.exe", System.Diagnostics.ProcessWindowStyle.Normal)

            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(100)

        Else

            ' Offline: refresh the menu, re-add the icon and re-arm tmrTimeCheck, then return
            ' without any list or download steps.
            bmnuRefresh = True
            g_Set_Ini("EVENT", "time", Date.Now.ToString, Inst_Path_User & "user_setting.ini")

            Call AddIcon(Me, "SELSALIO Intelligent Update")

            bStart = True
            User_System_Time = GetTickCount()
            tmrTimeCheck.Enabled = True
            bReStart = False
            Exit Sub

        End If

        Dim objprocess As Process

        ' Runs only when User_Os contains "64". A stale hotfix list is deleted first so that the
        ' file's presence after the helper runs shows fresh output.
        If InStr(1, User_Os, "64") > 0 Then
            If System.IO.File.Exists(sHotfixListFile) = True Then
                ' Attributes are reset to Normal before deleting, because File.Delete throws on a
                ' read-only file.
                System.IO.File.SetAttributes(sHotfixListFile, IO.FileAttributes.Normal)
                System.IO.File.Delete(sHotfixListFile)
            End If

            If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\GetHotfixInfo64.exe") = True Then
                objprocess = New Process()
                objprocess.StartInfo.FileName = "GethotfixInfo64.exe"
                objprocess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                objprocess.Start()
                objprocess.WaitForExit()

                If System.IO.File.Exists(sHotfixListFile) = False Then
                    ' Second attempt when the first run left no list. Shell waits for the process,
                    ' up to 20000 ms.
                    Call Shell(System.Windows.Forms.Application.StartupPath & "\GetHotfixInfo64.exe", AppWinStyle.Hide, True, 20000)
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If
        End If

        User_Type = Get_User_Type()
        System.Windows.Forms.Application.DoEvents()

        ' Writes back the giljabi_job value read at the start of this run, after the hotfix and
        ' user-type steps.
        g_Set_Ini_User("userinfo", "giljabi_job", modDownloading.User_Current_Job, "")
        System.Windows.Forms.Application.DoEvents()

        Call GetPNP_Run()

        Call System.Windows.Forms.Application.DoEvents()
        Call HW_Hide_and_Del_RegKey()

        Call Get_RunSetup_Check()

        Call UP_ListFile_NotDetect_Item_Delete()

        Call Down_ListFile_Item_Delete()

        System.Windows.Forms.Application.DoEvents()

        If i_Connect = True Then
            Call Get_Update_Info()
            System.Windows.Forms.Application.DoEvents()
        End If

        Call Set_VerBigo_UpdateCheck()
        System.Windows.Forms.Application.DoEvents()

        Call SetupFile_Source_Check()
        System.Windows.Forms.Application.DoEvents()

        Call User_Up_List_Delete()

        Dim User_Priority_CNT As Integer


        ' Counts items in up_list_1.xml that still need action; a count above zero leads to the
        ' download or option branches below.
        User_Priority_CNT = Priority_List_Setting_Count()

        bmnuRefresh = True
        g_Set_Ini("EVENT", "time", Date.Now.ToString, Inst_Path_User & "user_setting.ini")

        ' bIconClick False means the run came from startup or tmrTimeCheck; True means it came
        ' from a tray double-click.
        If bIconClick = False Then
            If User_Priority_CNT > 0 Then
                User_Get_Option = Get_UserOption()
                User_System_Time = GetTickCount()
                ' The 24-hour check is stopped while items are pending. Of the branches below,
                ' only the no-items Case Else path at the end of this block turns it back on.
                tmrTimeCheck.Enabled = False
                Select Case User_Get_Option
                    ' Option "4" clears gRunChk and runs kill_exe.exe against this program, then
                    ' leaves without the hotfix cleanup and flag reset at the end.
                    Case "4" : gRunChk = False : Call g_Shell_exe(My.Application.Info.DirectoryPath & "\kill_exe.exe", ProcessWindowStyle.Hidden, "giljabiStart.exe", False) : Exit Sub

                    Case "3", "2" : Call File_Download_Check(User_Get_Option)
                        System.Windows.Forms.Application.DoEvents()

                    Case Else

                        Call Get_Opt_Msg("opt1_msg1")


                End Select
            Else
                ' No pending items. When bStart is False, the other updater is started only if
                ' neither autoupdate.exe nor giljabi.exe is already running, which prevents a
                ' second instance.
                If bStart = False Then
                    If g_Find_ProcessName("autoupdate.exe") = True Then
                    Else
                        If g_Find_ProcessName("giljabi.exe") = True Then
                        Else
                            Call g_Shell_exe(My.Application.Info.DirectoryPath & "\autoupdate.exe", ProcessWindowStyle.Normal, "giljabi", False)
                        End If

                    End If
                    bStart = True
                    bReStart = False
                    Exit Sub
                Else
                    If chkLiveVersion() = True Then
                        Call Get_Opt_Msg("opt_live")
                    Else
                        ' Uses the User_Get_Option value from Get_UserInformation or an earlier
                        ' run; it is not re-read on this path.
                        Select Case User_Get_Option
                            Case "4" : gRunChk = False : Call g_Shell_exe(My.Application.Info.DirectoryPath & "\kill_exe.exe", ProcessWindowStyle.Hidden, "giljabiStart.exe", False) : Exit Sub

                            Case "3", "2" : Call File_Download_Check(User_Get_Option)

                                System.Windows.Forms.Application.DoEvents()

                            Case Else
                                User_System_Time = GetTickCount()
                                tmrTimeCheck.Enabled = True


                        End Select
                    End If
                End If
            End If
        Else
            ' Cleared at once so the next timer-driven run takes the other branch. Option "4" is
            ' not handled here, so a double-click never ends the program.
            bIconClick = False
            If User_Priority_CNT > 0 Then
                User_Get_Option = Get_UserOption()
                tmrTimeCheck.Enabled = False
                ' bDownShow is raised only on the icon-click path before File_Download_Check or
                ' the message.
                bDownShow = True

                Select Case User_Get_Option
                    Case "3", "2" : Call File_Download_Check(User_Get_Option)

                        System.Windows.Forms.Application.DoEvents()
                    Case Else

                        Call Get_Opt_Msg("opt1_msg1")


                End Select
            Else
                ' NotifyIcon_MouseDoubleClick sets bStart to False before calling, so a
                ' double-click with no pending items normally lands in this launch branch.
                If bStart = False Then
                    If g_Find_ProcessName("autoupdate.exe") = True Then
                    Else
                        If g_Find_ProcessName("giljabi.exe") = True Then
                        Else
                            Call g_Shell_exe(My.Application.Info.DirectoryPath & "\autoupdate.exe", ProcessWindowStyle.Normal, "giljabi", False)
                        End If

                    End If
                    bStart = True
                    bReStart = False
                    Exit Sub
                Else
                    If chkLiveVersion() = True Then
                        Call Get_Opt_Msg("opt_live")
                    End If
                End If
            End If
        End If

        ' The hotfix list exists only for this run and is removed on every normal exit path that
        ' reaches here.
        If System.IO.File.Exists(sHotfixListFile) = True Then
            System.IO.File.SetAttributes(sHotfixListFile, IO.FileAttributes.Normal)
            System.IO.File.Delete(sHotfixListFile)
        End If

        bStart = True
        bReStart = False

        Exit Sub
' Resets the flags so a later double-click or timer run is not blocked by bReStart, and re-arms
' the 24-hour check as the offline path does.
ErrorHandler:
        bStart = True
        bReStart = False
        User_System_Time = GetTickCount()
        tmrTimeCheck.Enabled = True

        Err.Clear()
        Exit Sub

    End Sub
    Sub Get_UserInformation()

        ' Loads the saved option before Timer_FStart_Tick uses it to choose the selection
        ' defaults.
        User_Get_Option = Get_UserOption()

        User_Process_Current = Get_User_Process_Current()

        ' Get_User_Process_Current always returns "start", so this condition is False here and
        ' Timer4 is not started from this path.
        If User_Process_Current = "downloading" Then
            Timer4.Enabled = True
        End If

        Exit Sub

    End Sub
    Function Get_User_Process_Current() As String

        Get_User_Process_Current = "start"
        Exit Function

    End Function
    ''' <summary>
    ''' Rewrites up_list_1.xml in place. Each item with a non-empty id gets downselect and
    ''' setupselect set to "1" and curselect set to parStr's choice; items with an empty id are left
    ''' unchanged.
    ''' </summary>
    Sub Set_AllSelect_Default_Check(ByRef parStr As String)


        Dim n_Node_List As System.Xml.XmlNodeList
        Dim n_Node As System.Xml.XmlNode
        Dim New_XML_Node As System.Xml.XmlElement
        Dim xmlDoc As New System.Xml.XmlDocument
        Dim Xml_Node_value As String

        xmlDoc.Load(Inst_Path_V_User & "up_list_1.xml")
        New_XML_Node = xmlDoc.DocumentElement

        ' 항목 읽어 오기 
        n_Node_List = xmlDoc.SelectNodes("//item")

        For Each n_Node In n_Node_List
            ' An item without an id attribute throws here and nothing is saved, since Save runs
            ' only after the loop. Timer_FStart_Tick's handler then goes on with the menu, icon
            ' and Run_Again steps.
            Xml_Node_value = n_Node.Attributes.GetNamedItem("id").InnerText

            If Xml_Node_value <> "" Then
                ' A missing downselect, setupselect or curselect attribute makes GetNamedItem
                ' return Nothing, and the line throws in the same way as a missing id.
                n_Node.Attributes.GetNamedItem("downselect").InnerText = "1"
                n_Node.Attributes.GetNamedItem("setupselect").InnerText = "1"
                If parStr = "0" Then
                    n_Node.Attributes.GetNamedItem("curselect").InnerText = "0"
                Else
                    n_Node.Attributes.GetNamedItem("curselect").InnerText = "1"
                End If
            End If

        Next n_Node

        xmlDoc.Save(Inst_Path_V_User & "up_list_1.xml")

        xmlDoc = Nothing
        New_XML_Node = Nothing
        n_Node = Nothing
        n_Node_List = Nothing

        Exit Sub

    End Sub
    Sub GetPNP_Run()

        ' Waits 100 ms first; Get_User_All_DVS_id runs before the model and version getters.
        System.Threading.Thread.Sleep(100)

        Call Get_User_All_DVS_id()
        User_Giljabi_Model = Get_User_Giljabi_Model()
        User_Giljabi_Ver = Get_User_Giljabi_Ver()

        Exit Sub

    End Sub
    ''' <summary>
    ''' Counts items whose UpPriority(id) is not "0" and whose setup and exclude attributes are both
    ''' "0". For example, items with (priority "2", setup "0", exclude "0"), (setup "1") and
    ''' (exclude "1") give a count of 1.
    ''' </summary>
    Function Priority_List_Setting_Count() As Integer

        Dim List_XML_Doc As New System.Xml.XmlDocument
        List_XML_Doc.Load(Inst_Path_V_User & "up_list_1.xml")
        Dim NewNode_list As XmlNodeList

        Dim Xml_Node_value As String
        Dim Xml_Up_Node_value As String
        Dim Xml_Ex_Node_value As String


        Dim Xml_Node As XmlNode
        Dim New_Xml_Node As XmlElement
        Dim int_cnt As Integer

        int_cnt = 0

        New_Xml_Node = List_XML_Doc.DocumentElement

        NewNode_list = List_XML_Doc.SelectNodes("//item")

        For Each Xml_Node In NewNode_list


            ' A missing setup, id or exclude attribute throws. With no handler here, the error
            ' goes to Run_Again's ErrorHandler.
            Xml_Node_value = Xml_Node.Attributes.GetNamedItem("setup").InnerText
            Xml_Up_Node_value = Xml_Node.Attributes.GetNamedItem("id").InnerText
            Xml_Ex_Node_value = Xml_Node.Attributes.GetNamedItem("exclude").InnerText

            If UpPriority(Xml_Up_Node_value) <> "0" And Xml_Node_value = "0" And Xml_Ex_Node_value = "0" Then
                int_cnt = int_cnt + 1
            End If

        Next Xml_Node

        List_XML_Doc = Nothing
        New_Xml_Node = Nothing
        Xml_Node = Nothing
        NewNode_list = Nothing

        Priority_List_Setting_Count = int_cnt

    End Function

    Private Sub mnu_Prg_Info_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Prg_Info.Click

        ' Each menu item starts the same executable with a different switch; launch failures are
        ' swallowed, so the menu simply does nothing.
        Try
            Call g_Shell_exe(My.Application.Info.DirectoryPath & "\giljabi.exe", ProcessWindowStyle.Normal, "-proinfo", False)
        Catch ex As Exception
        End Try

    End Sub
    Private Sub mnu_Gil_Run_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Gil_Run.Click

        Try
            Call g_Shell_exe(My.Application.Info.DirectoryPath & "\giljabi.exe", ProcessWindowStyle.Normal, "-tray", False)
        Catch ex As Exception
        End Try

    End Sub
    Private Sub mnu_Opt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Opt.Click

        Try
            Call g_Shell_exe(My.Application.Info.DirectoryPath & "\giljabi.exe", ProcessWindowStyle.Normal, "-opt", False)
        Catch ex As Exception
        End Try

    End Sub
    Private Sub mnu_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Exit.Click

        gRunChk = False

        ' The icon is removed before End, because End stops the process without the normal form
        ' shutdown, which would otherwise leave a stale icon in the tray.
        RemoveIcon(Me)

        End
    End Sub

    Private Sub NotifyIcon_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon.MouseDoubleClick

        ' During a download, a double-click only brings up the progress window and does not start
        ' a new run.
        If User_Process_Current = "downloading" Then

            frmDownTmp.Show()
            bIconClick = True

            Exit Sub
        End If

        ' A message window that is already open blocks a new run.
        If frmMSGShow.Visible = True Then Exit Sub

        If bReStart = True Then
        Else

            bStart = False

            bIconClick = True

            Call Run_Again()

        End If


    End Sub

    Private Sub mnu_AlarmExcl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_AlarmExcl.Click
        ' Starts the updater with the exclusion arguments only when neither the target process nor
        ' autoupdate.exe is running.
        If g_Find_ProcessName("Gilautouc.exe") = True Or g_Find_ProcessName("autoupdate.exe") = True Then
        Else
            Call g_Shell_exe(My.Application.Info.DirectoryPath & "\autoupdate.exe", ProcessWindowStyle.Normal, "gilautouc excl restart", False)
            Application.DoEvents()
        End If

    End Sub
    ''' <summary>
    ''' Fires 24 hours after being enabled. It disables itself before Run_Again, which re-enables it
    ''' only on some paths or when a step fails. An error in this handler's own steps lands in
    ''' ErrorHandler, which runs kill_exe.exe for this program.
    ''' </summary>
    Sub tmrTimeCheck_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrTimeCheck.Tick
        On Error GoTo ErrorHandler

        ' Resets the reference tick count and marks the start as done before the run, so Run_Again
        ' takes its timer-driven paths.
        User_System_Time = GetTickCount()
        bStart = True

        tmrTimeCheck.Enabled = False

        ' Run_Again has its own error handler, so errors raised inside it do not reach this
        ' handler's kill_exe step.
        Call Run_Again()


        Exit Sub

ErrorHandler:
        Err.Clear()
        User_System_Time = GetTickCount()

        g_Shell_exe(My.Application.Info.DirectoryPath & "\kill_exe.exe", ProcessWindowStyle.Hidden, "giljabiStart.exe", False)

        Exit Sub

    End Sub
    Private Sub Timer3_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer3.Tick


        Dim Down_Chk As Boolean
        ' Polled until User_GetOPT_Day_Time reports True. The timer then turns itself off before
        ' showing the message, so opt3_msg1 appears once per enabling.
        Down_Chk = User_GetOPT_Day_Time()

        If Down_Chk = True Then
            Timer3.Enabled = False
            Call Get_Opt_Msg("opt3_msg1")
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Sets tray menu captions from msg_lang.xml. The language name from Get_Language_Change
    ''' becomes an element name in the path; for example, "korean" gives "//korean/menu_exit".
    ''' </summary>
    Sub mnu_Caption_Check()

        On Error GoTo ErrorHandler

        Dim xmlDoc As New clsXML

        xmlDoc.OpenXML(Inst_Path & "msg_lang.xml", clsXML.OpenXMLDoc.oxFile)

        Dim strSysLang As String
        strSysLang = Get_Language_Change()

        mnu_Prg_Info.Text = xmlDoc.ReadNode("//" & strSysLang & "/info_msg1")
        mnu_Prg_Info.Visible = True 'giljabiStart.exe 실행시에만 true이다 

        Call Application.DoEvents()

        ' Download mode shows only pause and cancel; otherwise the normal items show. mnu_Line1
        ' stays hidden in both modes.
        If User_Process_Current = "downloading" Then
            mnu_down_pause.Text = xmlDoc.ReadNode("//" & strSysLang & "/downloading_pause_msg1").ToString
            mnu_down_cancel.Text = xmlDoc.ReadNode("//" & strSysLang & "/downloading_cancel_msg1").ToString

            mnu_Line1.Visible = False
            mnu_Line2.Visible = False
            mnu_Gil_Run.Visible = False
            mnu_Exit.Visible = False
            mnu_Opt.Visible = False
            mnu_AlarmExcl.Visible = False
            mnu_down_pause.Visible = True
            mnu_down_cancel.Visible = True

        Else

            mnu_Gil_Run.Text = xmlDoc.ReadNode("//" & strSysLang & "/menu_giljabirun").ToString
            mnu_Opt.Text = xmlDoc.ReadNode("//" & strSysLang & "/menu_opt").ToString
            mnu_Exit.Text = xmlDoc.ReadNode("//" & strSysLang & "/menu_exit").ToString
            mnu_AlarmExcl.Text = xmlDoc.ReadNode("//" & strSysLang & "/menu_alarmexcl").ToString

            mnu_Line1.Visible = False
            mnu_Line2.Visible = True
            mnu_Opt.Visible = True
            mnu_Exit.Visible = True
            mnu_Gil_Run.Visible = True
            mnu_AlarmExcl.Visible = True
            mnu_down_pause.Visible = False
            mnu_down_cancel.Visible = False

        End If

        xmlDoc = Nothing

        Exit Sub


' Any read or caption error ends the sub quietly, leaving the remaining captions and visibility
' settings as they were.
ErrorHandler:
        Err.Clear()
        Exit Sub
    End Sub
    ''' <summary>
    ''' With par, the result is the downloading_msg2 text, a space, par, a space and the parMsg
    ''' text; for example, par "45" gives "&lt;msg2&gt; 45 &lt;text&gt;". Without par, only the
    ''' parMsg text is returned.
    ''' </summary>
    Function User_Tray_Msg(ByRef parMsg As String, Optional ByRef par As String = "") As String

        Dim msgStr1 As String
        Dim tmpLang As String
        Dim retStr As String


        Dim xmlDoc As New clsXML
        xmlDoc.OpenXML(Inst_Path & "msg_lang.xml", clsXML.OpenXMLDoc.oxFile)

        tmpLang = Get_Language_Change()

        If par <> "" Then
            msgStr1 = xmlDoc.ReadNode("//" & tmpLang & "/downloading_msg2")
            retStr = msgStr1 & " " & par & " " & xmlDoc.ReadNode("//" & tmpLang & "/" & parMsg)
        Else
            retStr = xmlDoc.ReadNode("//" & tmpLang & "/" & parMsg)
        End If


        User_Tray_Msg = retStr

    End Function

    Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick

        Dim tmp_strTrayMsg As String
        Dim strSysLang2 As String


        Dim xmlDoc As New clsXML

        On Error GoTo ErrorHandler


        ' bmnuRefresh is a one-time request: it is consumed here, and the captions and cached
        ' tooltip strings are reloaded.
        If bmnuRefresh = True Then
            bmnuRefresh = False

            ' bCheckDownloading is set in Load, so this block runs on every refresh request after
            ' it.
            If bCheckDownloading Then

                xmlDoc.OpenXML(Inst_Path & "msg_lang.xml", clsXML.OpenXMLDoc.oxFile)

                strSysLang2 = Get_Language_Change()

                mnu_Prg_Info.Text = xmlDoc.ReadNode("//" & strSysLang2 & "/info_msg1")
                mnu_Prg_Info.Visible = True 'giljabiStart.exe 실행시에만 true이다 

                Call Application.DoEvents()

                sDownloadingMSG_1 = xmlDoc.ReadNode("//" & strSysLang2 & "/downloading_msg2")
                sDownloadingMSG_2 = xmlDoc.ReadNode("//" & strSysLang2 & "/downloading_msg1")
                sDownloadingMSG_3 = xmlDoc.ReadNode("//" & strSysLang2 & "/downloading_pause_msg2")

                If User_Process_Current = "downloading" Then
                    mnu_down_pause.Text = xmlDoc.ReadNode("//" & strSysLang2 & "/downloading_pause_msg1").ToString
                    mnu_down_cancel.Text = xmlDoc.ReadNode("//" & strSysLang2 & "/downloading_cancel_msg1").ToString

                    mnu_Line1.Visible = False
                    mnu_Line2.Visible = False
                    mnu_Gil_Run.Visible = False
                    mnu_Exit.Visible = False
                    mnu_Opt.Visible = False
                    mnu_AlarmExcl.Visible = False
                    mnu_down_pause.Visible = True
                    mnu_down_cancel.Visible = True

                Else

                    mnu_Gil_Run.Text = xmlDoc.ReadNode("//" & strSysLang2 & "/menu_giljabirun").ToString
                    mnu_Opt.Text = xmlDoc.ReadNode("//" & strSysLang2 & "/menu_opt").ToString
                    mnu_Exit.Text = xmlDoc.ReadNode("//" & strSysLang2 & "/menu_exit").ToString
                    mnu_AlarmExcl.Text = xmlDoc.ReadNode("//" & strSysLang2 & "/menu_alarmexcl").ToString

                    mnu_Line1.Visible = False
                    mnu_Line2.Visible = True
                    mnu_Opt.Visible = True
                    mnu_Exit.Visible = True
                    mnu_Gil_Run.Visible = True
                    mnu_AlarmExcl.Visible = True
                    mnu_down_pause.Visible = False
                    mnu_down_cancel.Visible = False

                End If

                xmlDoc = Nothing

                bmnuRefresh = False
            End If
        End If


        ' Fills the tooltip cache when it is still empty, for example on a tick without a refresh
        ' request.
        If sDownloadingMSG_1 = "" Then
            xmlDoc.OpenXML(Inst_Path & "msg_lang.xml", clsXML.OpenXMLDoc.oxFile)

            strSysLang2 = Get_Language_Change()

            mnu_Prg_Info.Text = xmlDoc.ReadNode("//" & strSysLang2 & "/info_msg1")
            mnu_Prg_Info.Visible = True 'giljabiStart.exe 실행시에만 true이다 

            Call Application.DoEvents()

            sDownloadingMSG_1 = xmlDoc.ReadNode("//" & strSysLang2 & "/downloading_msg2")
            sDownloadingMSG_2 = xmlDoc.ReadNode("//" & strSysLang2 & "/downloading_msg1")
            sDownloadingMSG_3 = xmlDoc.ReadNode("//" & strSysLang2 & "/downloading_pause_msg2")

        End If


        ' Repeats the down.ini polling done in downOnChanged, so the commands still take effect
        ' while this timer runs.
        If Form_Show = True Then

            tmp_strTrayMsg = g_read_Ini("refresh", sUserName & "_giljabistart", System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")
            If LCase(tmp_strTrayMsg) = "refresh" Then
                frmMSGShow.ImgExit_Click(frmMSGShow.ImgExit, New System.EventArgs())
                g_Set_Ini("refresh", sUserName & "_giljabistart", "", System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")

            End If

        End If

        tmp_strTrayMsg = g_read_Ini("command", "cmd", System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")
        If tmp_strTrayMsg = "cancel" Then
            modDownloading.bDone = True
        End If

        ' While downloading, the tooltip shows the pause text or, for example at 45 percent,
        ' "<downloading_msg2> 45% <downloading_msg1>". The timer keeps running in download mode
        ' and turns itself off otherwise.
        If User_Process_Current = "downloading" Then
            If User_Process_Pause = True Then
                NotifyIcon.Text = sDownloadingMSG_3

            Else
                NotifyIcon.Text = sDownloadingMSG_1 & " " & User_Download_Per & "% " & sDownloadingMSG_2
            End If
            Timer4.Enabled = True
        Else

            Timer4.Enabled = False

        End If

        Exit Sub
' Errors keep the timer on, so a failed tick is retried on the next one.
ErrorHandler:
        Timer4.Enabled = True

        Exit Sub

    End Sub

    ''' <summary>
    ''' Toggles pause. The caption always names the action the next click will perform: resume while
    ''' paused, pause while running.
    ''' </summary>
    Private Sub mnu_down_pause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_down_pause.Click

        Dim xmlDoc As New clsXML
        xmlDoc.OpenXML(My.Application.Info.DirectoryPath & "\msg_lang.xml", clsXML.OpenXMLDoc.oxFile)

        Dim User_lang As String
        User_lang = Get_Language_Change()

        If User_Process_Pause = True Then
            mnu_down_pause.Text = xmlDoc.ReadNode("//" & User_lang & "/downloading_pause_msg1")
            User_Process_Pause = False
            ' Resuming also restores the downloading state and turns Timer4 back on, so the
            ' progress tooltip updates again.
            User_Process_Current = "downloading"
            Timer4.Enabled = True
            Application.DoEvents()
        Else
            mnu_down_pause.Text = xmlDoc.ReadNode("//" & User_lang & "/downloading_resume_msg1")

            User_Process_Pause = True
            Application.DoEvents()
        End If

        xmlDoc = Nothing

    End Sub

    Private Sub mnu_down_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_down_cancel.Click

        If User_Process_Current = "downloading" Then
            ' The cleared state is saved to the user ini before the in-memory state is reset, so
            ' the saved state no longer says downloading.
            g_Set_Ini_User("userinfo", "current", "start", "")
            System.Windows.Forms.Application.DoEvents()

        End If

        User_Process_Current = ""

        ' Timer4 is enabled so its next tick handles the refresh raised below. With
        ' User_Process_Current now empty, that tick switches the menu back to normal mode and then
        ' turns the timer off.
        Timer4.Enabled = True

        ' bDone is the same stop signal that a "cancel" command in down.ini sets.
        modDownloading.bDone = True

        User_DownloadFile_TotCount = 0
        User_DownloadFile_CurCount = 0
        ' The two time values are set to -1 rather than 0, unlike the counters around them.
        lStartTime = -1
        ltmpTime = -1
        lSkipTime = 0
        intKReceived = 0
        User_Download_Per = 0
        Down_After_Install = False

        User_Cancel = True

        bmnuRefresh = True

        g_Set_Ini("EVENT", "time", Date.Now.ToString, Inst_Path_User & "user_setting.ini")

        frmVisible = False

        ' The progress form is closed and its reference released; NotifyIcon_MouseDoubleClick
        ' shows frmDownTmp during a download.
        frmDownTmp.Close()
        frmDownTmp = Nothing

        bIconClick = False

        ' Resets the reference tick count and raises cntTimerCheck after the cancel.
        User_System_Time = GetTickCount()
        cntTimerCheck = True

    End Sub
End Class

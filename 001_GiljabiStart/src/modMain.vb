Option Strict Off
Option Explicit On

Module modMain
    ''' <summary>
    ''' Milliseconds since Windows started, held in a 32-bit Integer, so the value turns negative
    ''' after about 24.8 days of uptime and wraps after about 49.7 days.
    ''' </summary>
    Public Declare Function GetTickCount Lib "kernel32" () As Integer

    Public Inst_Path As String                  '설치 폴더 (끝에 \)
    Public Inst_Path_User As String             '사용자 설정 폴더 user\<사용자>\
    Public Inst_Path_V_User As String           '목록 XML 폴더 v_user\
    Public DataPath_User As String
    Public virtual_path As String               'VirtualStore 폴더
    Public sUserName As String                  '로그온 사용자

    Public gRunChk As Boolean
    Public bStart As Boolean
    Public bReStart As Boolean
    Public bmnuRefresh As Boolean
    Public bIconClick As Boolean
    Public bDownShow As Boolean
    Public frmVisible As Boolean
    Public Form_Show As Boolean
    Public User_Cancel As Boolean
    Public User_System_Time As Integer
    Public i_Connect As Boolean
    Public site_TmpName As String
    Public RunCheck_Pool As Boolean
    Public CHECK_M As Boolean

    '============================================
    '시작: frmMain 보다 먼저 실행
    '============================================
    Public Sub Main()
        ' A second running copy ends here, before any path or setting is read, so it changes none
        ' of the globals below.
        If g_PrevInstance() Then End

        Inst_Path = My.Application.Info.DirectoryPath & "\"
        Call read_win()
        Win_Sys64dir = Win_SysWOWdir()
        User_Os = g_Get_OSVersion()
        User_Lang = g_Get_UserSelectedLanguage()

        sUserName = gGetUserName()
        Inst_Path_User = Inst_Path & "user\" & sUserName & "\"
        Inst_Path_V_User = Inst_Path & "v_user\"
        DataPath_User = Inst_Path_User
        virtual_path = Environ("LOCALAPPDATA") & "\VirtualStore\"

        User_Setup_Dir = g_read_Ini("autoplay", "setupdir")
        User_FullSetup_Dir = g_read_Ini("autoplay", "fullsetupdir")
        Call modDownloading.Get_Site_IpName()
        Call User_XmlFile_ErrorCheck()

        ' This is set only after every step above has returned, so it stays False if any of them
        ' throws.
        gRunChk = True
    End Sub
End Module

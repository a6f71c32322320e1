Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Text
Module modLiveCheck
    ''' <summary>
    ''' Set to True only when chkLiveVersion counts at least one update.dat entry whose date in
    ''' filedate.ini is later than the recorded one. It is reset to False at the start of every
    ''' check.
    ''' </summary>
    Public moduleLive As Boolean
    Public tmpSite As String
    Public Function chkLiveVersion() As Boolean
        ' Any runtime error clears itself and resumes at the next statement. A failed download, a
        ' missing file or a failed Kill therefore does not stop the remaining steps.
        On Error GoTo LiveErr

        Dim site_file_tmp As String

        Dim t_Ini_Val As String
        Dim versionOK As Boolean
        Dim i_Up_loop2 As Integer

        moduleLive = False

        site_file_tmp = User_Internet_Link()

        ' The file lists are downloaded and compared only when the server reports a newer module
        ' version, or when no version has been recorded yet.
        versionOK = chkModuleVer(site_file_tmp)

        If versionOK = True Then
            i_Up_loop2 = 0

            Default_File_Down(site_file_tmp)
            System.Windows.Forms.Application.DoEvents()

            ' Counting must happen before the deletions below, because the count reads update.dat,
            ' filedate.ini and filedate_old_tmp.ini.
            i_Up_loop2 = Get_Update_Count()
            If i_Up_loop2 > 0 Then
                moduleLive = True
            Else
                moduleLive = False
            End If

            If g_Exist_File(My.Application.Info.DirectoryPath & "\filedate_old_tmp.ini") = True Then
                Kill(My.Application.Info.DirectoryPath & "\filedate_old_tmp.ini")
                System.Windows.Forms.Application.DoEvents()
            End If

            If g_Exist_File(My.Application.Info.DirectoryPath & "\update.dat") = True Then
                Kill(My.Application.Info.DirectoryPath & "\update.dat")
                System.Windows.Forms.Application.DoEvents()
            End If

            If g_Exist_File(My.Application.Info.DirectoryPath & "\filedate.ini") = True Then
                Kill(My.Application.Info.DirectoryPath & "\filedate.ini")
                System.Windows.Forms.Application.DoEvents()
            End If


        End If

        chkLiveVersion = moduleLive

        Exit Function

LiveErr:
        Err.Clear()
        Resume Next
    End Function
    ''' <summary>
    ''' Builds the update URL. The first line of server.dat is decrypted and "/auto_four" is
    ''' appended. If the connection check sets i_Connect, the model is looked up first directly,
    ''' then again after running pnp.exe -model, and finally from userinfo/cmodel. For example, base
    ''' "S", model "M" and language "0012" give "S/auto_four/M/0012". The function returns "" when
    ''' there is no connection or no model.
    ''' </summary>
    Function User_Internet_Link() As String
        Dim site_file_tmp As String
        '============================================
        '각 자회사별 홈페이지별로 변경되는부분 시작
        '============================================

        FileOpen(1, My.Application.Info.DirectoryPath & "\server.dat", OpenMode.Input)
        '서로 위치를 바꾸면 BOM#NOT이 삽입 된다.
        '수정하지 말것

        site_TmpName = LineInput(1)
        ' File number 1 is shared by several routines in this module, so it must be closed before
        ' any of them opens it again.
        FileClose(1)
        ' Unblender site name
        site_TmpName = Trim(g_WS_Decrypt(site_TmpName))

        site_file_tmp = site_TmpName & "/auto_four"
        modDownloading.Update_Site_ConCheck()
        If i_Connect = True Then
            User_Giljabi_Model = Get_User_Giljabi_Model()
            If User_Giljabi_Model = "" Then
                ' pnp.exe is started with the application folder as the current directory. Any
                ' relative paths it uses then resolve inside that folder.
                ChDir(My.Application.Info.DirectoryPath)
                g_ShellWaitPnP(My.Application.Info.DirectoryPath & "\pnp.exe -model", ProcessWindowStyle.Normal)
                System.Windows.Forms.Application.DoEvents()
                User_Giljabi_Model = Get_User_Giljabi_Model()
            End If
            If User_Giljabi_Model = "" Then
                User_Giljabi_Model = g_read_Ini("userinfo", "cmodel")
            End If
            If User_Giljabi_Model <> "" Then
                Dim user_Lang As String
                ' Only "0012" is passed through unchanged. Every other language ID falls back to
                ' "0009".
                If User_Lang_ID = "0012" Then
                    user_Lang = "0012"
                Else
                    user_Lang = "0009"
                End If
                User_Internet_Link = site_file_tmp & "/" & User_Giljabi_Model & "/" & user_Lang
            Else
                User_Internet_Link = ""
            End If
        Else
            User_Internet_Link = ""
        End If
        '============================================
        '각 자회사별 홈페이지별로 변경되는부분 끝
        '============================================

    End Function

    ''' <summary>
    ''' Returns True when an update check should go ahead. The routine downloads
    ''' address/filever.dat, reads its first line, deletes the file again and compares that version
    ''' with the stored userinfo/filever. Any error returns True and closes file number 1, so a
    ''' missing or unreadable download also lets the check proceed.
    ''' </summary>
    Public Function chkModuleVer(ByVal address As String) As Boolean
        On Error GoTo modVerErr
        Dim bret As Boolean
        Dim fileVer As String

        chkModuleVer = False
        If g_Exist_File(My.Application.Info.DirectoryPath & "\filever.dat") = True Then
            Kill(My.Application.Info.DirectoryPath & "\filever.dat")
            System.Windows.Forms.Application.DoEvents()
        End If

        Dim file_tmp As String
        file_tmp = address & "/filever.dat"
        modDownloading.bDone = False
        bret = DownLoad_HTTP(file_tmp, My.Application.Info.DirectoryPath & "\filever.dat")

        FileOpen(1, My.Application.Info.DirectoryPath & "\filever.dat", OpenMode.Input)
        fileVer = LineInput(1)
        FileClose(1)
        Kill(My.Application.Info.DirectoryPath & "\filever.dat")
        System.Windows.Forms.Application.DoEvents()

        str_RegString = g_read_Ini("userinfo", "filever")

        ' The result is True when the remote version is non-empty and g_Check_VerString reports it
        ' as newer, or when no version is stored. For example, an empty stored value gives True
        ' whatever the server sends.
        If (fileVer <> "" And g_Check_VerString(fileVer, str_RegString) > 0) Or str_RegString = "" Then
            chkModuleVer = True
        End If
        Exit Function
modVerErr:
        chkModuleVer = True
        FileClose(1)
        Err.Clear()
    End Function

    Public Sub Default_File_Down(ByVal address As String)
        ' Old copies are deleted first so that a failed download cannot leave a stale list that
        ' Get_Update_Count would then read.
        If g_Exist_File(My.Application.Info.DirectoryPath & "\update.dat") = True Then
            Kill(My.Application.Info.DirectoryPath & "\update.dat")
            System.Windows.Forms.Application.DoEvents()
        End If
        If g_Exist_File(My.Application.Info.DirectoryPath & "\filedate.ini") = True Then
            Kill(My.Application.Info.DirectoryPath & "\filedate.ini")
            System.Windows.Forms.Application.DoEvents()
        End If

        Dim file_tmp As String
        Dim bret As Boolean
        Dim lp As Integer

        file_tmp = address & "/update.dat"
        modDownloading.bDone = False
        bret = DownLoad_HTTP(file_tmp, My.Application.Info.DirectoryPath & "\update.dat")

        file_tmp = address & "/filedate.ini"
        modDownloading.bDone = False
        bret = DownLoad_HTTP(file_tmp, My.Application.Info.DirectoryPath & "\filedate.ini")

        ' ini_Sec_Dec is run three times, with a 100 ms pause after each call, and only when
        ' filedate_old.ini exists.
        If g_Exist_File(My.Application.Info.DirectoryPath & "\filedate_old.ini") = True Then
            For lp = 0 To 2
                ini_Sec_Dec()
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(100)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Counts the update.dat entries that need updating. Empty lines and lines starting with ";"
    ''' are skipped. A line must contain exactly one "=", and only the text to its left is checked.
    ''' For example, "a.exe=1" checks "a.exe", while "a=b=c" gives UBound 2 and is skipped.
    ''' </summary>
    Public Function Get_Update_Count() As Integer
        Dim config_File_Text As String
        Dim i_up As Integer
        Dim arrTemp_line() As String
        Dim arr_temp
        Dim strConfig As String

        strConfig = My.Application.Info.DirectoryPath & "\update.dat"

        i_up = 0

        FileOpen(1, strConfig, OpenMode.Input)

        Do Until EOF(1)

            config_File_Text = LineInput(1)

            ' 주석제거.
            If (config_File_Text <> "") And (Left(config_File_Text, 1) <> ";") And (Trim(config_File_Text) <> " ") Then
                If InStr(1, config_File_Text, "=", CompareMethod.Text) > 0 Then
                    arrTemp_line = Split(config_File_Text, "=")
                    arr_temp = Split(config_File_Text, "=")

                    If UBound(arr_temp) = 1 Then
                        If User_Update_File_Check(arrTemp_line(0)) = True Then
                            i_up = i_up + 1
                        End If
                    End If

                End If
            End If

            ' The UI is kept responsive on every line, but each line also adds at least 10 ms. A
            ' 100-line list therefore takes a second or more.
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Loop

        FileClose(1)

        Get_Update_Count = i_up
    End Function

    ''' <summary>
    ''' Returns True when the date for parStr in filedate.ini sorts after its recorded date. The
    ''' comparison is a plain string comparison, so dates only order correctly when both files use
    ''' the same fixed-width format. A recorded value of "" counts as older than any non-empty new
    ''' date.
    ''' </summary>
    Public Function User_Update_File_Check(ByVal parStr As String) As Boolean
        Dim Current_InifileDate As String
        Dim New_InifileDate As String

        Dim tmpFlag As Boolean
        tmpFlag = False

        Current_InifileDate = get_infoDateini("dateinfo", parStr, My.Application.Info.DirectoryPath & "\filedate_old_tmp.ini")
        System.Windows.Forms.Application.DoEvents()
        New_InifileDate = get_infoDateini("dateinfo", parStr, My.Application.Info.DirectoryPath & "\filedate.ini")
        System.Windows.Forms.Application.DoEvents()

        If Current_InifileDate < New_InifileDate Then tmpFlag = True

        User_Update_File_Check = tmpFlag

    End Function

    Public Function get_infoDateini(ByVal sec_1 As String, ByVal sec_2 As String, ByVal fname As String) As String
        Dim tmp_buf As StringBuilder
        Dim i_Len As Integer
        Dim tmpStr As String
        tmp_buf = New StringBuilder(128)

        ' At most 127 characters plus the terminator fit in the buffer. i_Len is the number of
        ' characters copied, and Left trims the result to that count.
        i_Len = GetPrivateProfileString(sec_1, sec_2, "", tmp_buf, 128, fname)

        tmpStr = Left(tmp_buf.ToString(), i_Len)
        ' An empty value or "0" counts as missing. Only when reading filedate_old_tmp.ini does the
        ' code then fall back to the userinfo/filedate value in peltara.ini.
        If tmpStr = "" Or tmpStr = "0" Then
            ' default 파일사라짐때문에 바로 레지스트리 적용.
            If InStr(1, fname, "filedate_old_tmp.ini") > 0 Then
                If tmpStr = "" Or tmpStr = "0" Then
                    tmpStr = Trim(g_read_Ini("userinfo", "filedate"))
                End If
            End If
        End If

        get_infoDateini = tmpStr

    End Function

End Module

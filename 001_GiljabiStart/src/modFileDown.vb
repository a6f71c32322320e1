' Keeps the per-user item list in up_list_1.xml and downloads the selected installers, reading
' file names, sizes, titles and prerequisite conditions from up_down_tmp.xml. File_Download_Check
' drives a run. It picks qualifying items and sums their sizes. It orders them in frmDownTmp's
' list boxes so prerequisites come first. It then calls File_Downloading, which calls
' down_Starting, for each item, and marks finished items as downloaded. Progress is shared through
' the module-level size, count and timing fields, which File_Download_Check resets before the
' loop. File_Downloaded then decides the follow-up from par_Opt. INI keys record the current state
' and which user is fetching which file.
Imports System.IO
Imports System.Management

Module modFileDown
    ''' <summary>
    ''' Reloaded from the user INI key "totalsize" on each File_Downloading call, so it always
    ''' equals the sum File_Download_Check stored for the run.
    ''' </summary>
    Public User_FileDown_TotSize As Long                       '총 다운로드 용량
    ''' <summary>
    ''' Running byte total across all files of a run. It is reset to 0 before the loop, raised by
    ''' the full size of any file whose download is skipped, and lowered by the partial file size
    ''' before a retry in down_Starting.
    ''' </summary>
    Public User_FileDown_CurSize As Long                       ' 현재 파일의 다운 받은 용량
    Public User_Download_Per As Long, lSkipTime As Single      '설치 프로그램 전버젼에서 남은 시간 알려주기.
    Public ltmpTime As Double                                  '이전값
    Public lStartTime As Single                                '계산에 소요된 시간
    Public intKReceived As Long                                '이번 함수가 호출되기전 다운로드된 길이
    Public User_DownloadFile_String As String                  '현재 파일이름 임시저정
    ''' <summary>
    ''' Holds the last list index, not a count: it stays -1 when no item qualifies, and the progress
    ''' label shows TotCount + 1 as the number of files.
    ''' </summary>
    Public User_DownloadFile_TotCount As Short                 '다운로드 파일개수 51 => 0~50
    ''' <summary>
    ''' One-based position of the file being fetched, raised before each File_Downloading call and
    ''' shown in the progress label.
    ''' </summary>
    Public User_DownloadFile_CurCount As Short                 '현재 다운로드중인 파일개수
    ''' <summary>
    ''' Set True only in down_Starting, after the retries for a failed download are given up.
    ''' </summary>
    Public cntTimerCheck As Boolean                            '다운로드 후 현재 수행할 작업이 다운로드 인지 실행인지
    Public Down_After_Install As Boolean                      '01=다운로드 후 실행 02=다운로드 및 실행
    ''' <summary>
    ''' Every item whose id matches parID case-insensitively gets the same value in downselect,
    ''' curselect and setupselect. The file is saved even when nothing matched.
    ''' </summary>
    Public Sub User_Download_Select(ByRef parID As String, ByRef parValue As String)
        Dim Doc As New Xml.XmlDocument
        Dim oNode As Xml.XmlNode
        Doc.Load(Inst_Path_V_User & "\up_list_1.xml")
        Dim oRoot As Xml.XmlElement = Doc.DocumentElement()
        Dim oNodes As Object = Doc.SelectNodes("//item")
        For Each oNode In oNodes
            If UCase(oNode.Attributes.GetNamedItem("id").Value) = UCase(parID) Then
                oNode.Attributes.GetNamedItem("downselect").Value = parValue '선택
                oNode.Attributes.GetNamedItem("curselect").Value = parValue '선택
                oNode.Attributes.GetNamedItem("setupselect").Value = parValue
            End If
        Next
        Doc.Save(Inst_Path_V_User & "\up_list_1.xml")
        Doc = Nothing
        oRoot = Nothing
        oNode = Nothing
        oNodes = Nothing
    End Sub
    ''' <summary>
    ''' Like User_Download_Select, but only the setupselect attribute of the matching items is
    ''' changed.
    ''' </summary>
    Public Sub User_Install_Select(ByRef parID As String, ByRef parValue As String)
        Dim Doc As New Xml.XmlDocument
        Dim oNode As Xml.XmlNode
        Doc.Load(Inst_Path_V_User & "\up_list_1.xml")
        Dim oRoot As Xml.XmlElement = Doc.DocumentElement()
        Dim oNodes As Object = Doc.SelectNodes("//item")
        For Each oNode In oNodes
            If UCase(oNode.Attributes.GetNamedItem("id").Value) = UCase(parID) Then
                oNode.Attributes.GetNamedItem("setupselect").Value = parValue
            End If
        Next
        Doc.Save(Inst_Path_V_User & "\up_list_1.xml")
        Doc = Nothing
        oRoot = Nothing
        oNode = Nothing
        oNodes = Nothing
    End Sub
    '설치 할 내용이 있는지 체크 : 다운로드 체크 및 설치는 안됨, 선택 다운로드 하고 있거나 현재 버젼이 설치 안되어 있거나
    Public Function File_Exist_Check() As Boolean
        ' Returns True at the first item that is not yet downloaded, has downselect and
        ' setupselect both "1", is neither installed nor excluded, and has a priority other than
        ' "0". The file is only read, never saved.
        Dim Doc As New Xml.XmlDocument
        Dim oNode As Xml.XmlNode
        Dim Child_Download, Child_Exclude, Child_ID, Child_curselect, Child_setup, Child_setupselect As String
        File_Exist_Check = False
        Doc.Load(Inst_Path_V_User & "\up_list_1.xml")
        Dim oRoot As Xml.XmlElement = Doc.DocumentElement()
        Dim oNodes As Object = Doc.SelectNodes("//item")
        For Each oNode In oNodes
            Child_curselect = oNode.Attributes.GetNamedItem("downselect").Value
            Child_Download = oNode.Attributes.GetNamedItem("download").Value
            Child_setupselect = oNode.Attributes.GetNamedItem("setupselect").Value
            Child_setup = oNode.Attributes.GetNamedItem("setup").Value
            Child_Exclude = oNode.Attributes.GetNamedItem("exclude").Value
            Child_ID = oNode.Attributes.GetNamedItem("id").Value
            If UpPriority(Child_ID) <> "0" And Child_setup = "0" And Child_Exclude = "0" Then
                If Child_Download = "0" Then '다운로드 하지 않은것
                    If Child_curselect = "1" And Child_setupselect = "1" Then '선택됨
                        File_Exist_Check = True
                        Exit For
                    End If
                End If
            End If
        Next

        Doc = Nothing
        oRoot = Nothing
        oNode = Nothing
        oNodes = Nothing
    End Function
    ''' <summary>
    ''' par_Opt is passed through unchanged to File_Downloaded, which runs only when at least one
    ''' item downloaded or when there was nothing to fetch.
    ''' </summary>
    Public Sub File_Download_Check(ByRef par_Opt As String)
        '000000000000000000000000000000미설치 상태 파일 다운로드 시작000000000000000000000000000000000
        Dim Doc As New Xml.XmlDocument
        Dim oNode As Xml.XmlNode
        Dim File_Down_Ok As Boolean = False

        '클래스 변수 다운로드 파일크기 초기화 및 설치폴더 생성
        Dim tmpFileDown_TotSize As Integer = 0      '총 다운로드 파일크기 임시 변수(폴더 생성시 사용)
        Dim tmpID As String = ""                    '임시 ID변수
        Dim tmpUpList_All As String = ""            '선택 업데이트 파일 아이디 목록(+,-표시된 아이디)
        Dim tmpUpList_SetupAll As String = ""       '설치 선택 파일 아이디 목록(+,-표시된 아이디)
        Dim i As Short

        Dim Child_Download, Child_Exclude, Child_ID, Child_runsetup, Child_curselect, Child_cursel, Child_setup As String

        '설치 폴더 생성을 위한 아이디 조회 및 크기 저장
        g_Set_Ini("userinfo", "current", "downloading", "")
        ' Both INI markers set here are cleared again at the end of this sub, whatever the
        ' outcome.
        g_Set_Ini("userinfo", "work_user", sUserName, "")
        Dim up_list_arr() As String
        Dim up_list1_arr() As String
        Doc.Load(Inst_Path_V_User & "\up_list_1.xml")
        Make_Dir_Id("update") '폴더 생성

        ' Incremented once per qualifying item, so it ends as the last index of List4 and of the
        ' lists built from it.
        User_DownloadFile_TotCount = -1
        '각 리스트 박스 클리어 및 사이즈 계산
        frmDownTmp.List1.Items.Clear()                             '리스트 클리어 : 화면에 나타날 리스트 
        frmDownTmp.List2.Items.Clear()                             '리스트 클리어 : 다운로드 완료 파일 리스트
        frmDownTmp.List3.Items.Clear()                             '리스트 클리어 : 조건체크 결과 리스트
        frmDownTmp.List4.Items.Clear()                             '리스트 클리어 : 다운로드 할 파일 총 리스트
        '업데이트 항목 체크
        Dim oRoot As Xml.XmlElement = Doc.DocumentElement()
        Dim oNodes As Object = Doc.SelectNodes("//item")
        For Each oNode In oNodes
            Child_curselect = oNode.Attributes.GetNamedItem("downselect").Value                   '현재 선택 여부
            Child_Download = oNode.Attributes.GetNamedItem("download").Value                   ' 다운로드 된것인가
            Child_cursel = oNode.Attributes.GetNamedItem("curselect").Value                    '설치 조건에 만족하지 못함
            Child_runsetup = oNode.Attributes.GetNamedItem("runsetup").Value                   '다운로드 완료 후 설치를 실행 하였는가?
            Child_setup = oNode.Attributes.GetNamedItem("setup").Value                         '설치 되었나?
            Child_Exclude = oNode.Attributes.GetNamedItem("exclude").Value                     '제거된 아이템인가?
            Child_ID = oNode.Attributes.GetNamedItem("id").Value                               '아이디
            ' An item qualifies only when downselect and curselect are "1", its setup has not been
            ' run, it is not installed or excluded, and its priority is not "0".
            If Child_curselect = "1" And Child_cursel = "1" And Child_runsetup = "0" Then
                If UpPriority(Child_ID) <> "0" And Child_setup = "0" And Child_Exclude = "0" Then  '설치선택도 되어 있으며 제거된 아이템이 아닌 경우만 처리한다.
                    User_DownloadFile_TotCount = User_DownloadFile_TotCount + 1
                    tmpID = ""
                    ' Only items whose source is NETWORK and that are not yet downloaded add to
                    ' the total size. Other qualifying items are still counted and listed.
                    If Web_Download_PreCheck(Child_ID, tmpID) Then
                        tmpFileDown_TotSize = tmpFileDown_TotSize + Download_Total_Size(Child_ID)
                    End If
                    ' IDs need at least three underscore parts. For example,
                    ' 02_00003_00007_00000001 is stored in List4 as 00003_02_00007_00000001, with
                    ' the first two parts swapped.
                    up_list_arr = Split(Child_ID, "_")        '리스트 임시 아이디 생성 02_00003_00007_00000001
                    up_list1_arr = Split(Child_ID, "_")
                    If UBound(up_list1_arr) = 3 Then
                        tmpUpList_SetupAll = up_list_arr(2) & "_" & up_list_arr(3)
                    Else
                        tmpUpList_SetupAll = up_list_arr(2)
                    End If
                    frmDownTmp.List4.Items.Add(up_list_arr(1) & "_" & up_list_arr(0) & "_" & tmpUpList_SetupAll)
                End If
            End If
        Next
        '다운로드 파일 크기가 저장된 경우 (다운로드 할 파일이 존재)
        If tmpFileDown_TotSize = 0 Then '다운로드 할 파일이 없음
            ' A zero total means nothing needs fetching. This includes items that qualified but
            ' failed the network check. The download loop is skipped, but File_Down_Ok is set so
            ' File_Downloaded still runs.
            Doc = Nothing
            oRoot = Nothing
            oNode = Nothing
            oNodes = Nothing
            File_Down_Ok = True
        Else
            g_Set_Ini_User("userinfo", "totalsize", tmpFileDown_TotSize, "")
            System.Windows.Forms.Application.DoEvents()

            '설치된 화일은 다시 설치 리스트에 추가
            If User_DownloadFile_TotCount > -1 Then
                System.Windows.Forms.Application.DoEvents()
                For i = 0 To User_DownloadFile_TotCount
                    ' Applying the same swap again restores the original ID. For example,
                    ' 00003_02_00007_00000001 becomes 02_00003_00007_00000001 again in List1.
                    Dim Setup_Tmp_value As String = Microsoft.VisualBasic.Compatibility.VB6.GetItemString(frmDownTmp.List4, i)
                    up_list_arr = Split(Setup_Tmp_value, "_")
                    up_list1_arr = Split(Setup_Tmp_value, "_")
                    If UBound(up_list1_arr) = 3 Then
                        tmpUpList_SetupAll = up_list_arr(2) & "_" & up_list_arr(3)
                    Else
                        tmpUpList_SetupAll = up_list_arr(2)
                    End If
                    frmDownTmp.List1.Items.Add(up_list_arr(1) & "_" & up_list_arr(0) & "_" & tmpUpList_SetupAll)
                Next
                System.Windows.Forms.Application.DoEvents()
            End If

            '메인리스트  => 속도를 고려 따로 추가
            '다운리스트
            '선택조건 리스트
            frmDownTmp.List2.Items.Clear() '클리어
            ' List2 and List3 are built as parallel lists: index i of List3 holds the
            ' comma-separated prerequisite IDs of List2 item i.
            For i = 0 To User_DownloadFile_TotCount
                frmDownTmp.List2.Items.Add(Microsoft.VisualBasic.Compatibility.VB6.GetItemString(frmDownTmp.List1, i))
                tmpUpList_All = Microsoft.VisualBasic.Compatibility.VB6.GetItemString(frmDownTmp.List1, i)
                Dim tmpStr As String = Condition_Check_Str(tmpUpList_All)
                If tmpStr = "" Then '선택되어 있지 않은 조건은 리스트 삭제 대상임
                    tmpStr = "0"
                End If
                ' The value "0" marks an item without prerequisites. User_Con_Sort_Check1 and
                ' User_Con_Sort_Check test for exactly this value.
                frmDownTmp.List3.Items.Add(tmpStr)
            Next
            ' List1 is emptied so that User_Con_Sort_Check1 can refill it in dependency order from
            ' List2 and List3.
            frmDownTmp.List1.Items.Clear() '클리어
            '********
            User_Con_Sort_Check1(frmDownTmp)
            '********
            System.Windows.Forms.Application.DoEvents()

            ' frmDownTmp실제 파일 다운로드 실행
            '메인 프로그레스바 초기화
            frmDownTmp.Pic_PicPrg.Width = 0 'Twip
            frmDownTmp.Pic_PicPrg.Visible = True
            '메인 리스트박스 사이즈 및 목록 구하기

            '변수 초기화 : 다운로드 카운터 및 속도 관련 파라메타
            User_DownloadFile_CurCount = 0          '다운로드 횟수 초기화
            ' The size, count and timing fields are reset before the first file so the shared
            ' progress figures start from zero for this run.
            lStartTime = -1                'Sys 타이머로 현재 컴퓨터 시간을 구하여 다운로드 소요시간을 계산
            ltmpTime = -1                  '이전값
            lSkipTime = 0                  '다운받는데 소요된 시간
            intKReceived = 0               '이번 함수가 호출되기전 다운로드된 길이
            User_FileDown_CurSize = 0               '현재 다운로드한 량
            User_Download_Per = 0
            '화면에 현재 총 파일 퍼센트 초기화
            frmDownTmp.lbl_Per.Text = "0%"
            frmDownTmp.Pic_PicPrg.Width = 0

            '화면 속성 조정
            User_SelectItem_Msg()
            ' The title box must get one line per List1 entry, in the same order, so that
            ' User_TxtBox_SetColor(i) bolds the entry being fetched.
            Txt_List_Str_Set(frmDownTmp, User_DownloadFile_TotCount)

            ' Walks List1 in its sorted order. Each entry is fetched only if it still passes the
            ' network and not-downloaded check.
            For i = 0 To User_DownloadFile_TotCount
                User_DownloadFile_CurCount = User_DownloadFile_CurCount + 1
                tmpID = Microsoft.VisualBasic.Compatibility.VB6.GetItemString(frmDownTmp.List1, i)
                User_TxtBox_SetColor(i)
                ' The flag is cleared first, so an item skipped by the precheck is never marked as
                ' downloaded. File_Downloading sets it True and leaves it True only on success.
                User_Download_OK_Check = False
                If Web_Download_PreCheck(tmpID) Then
                    User_Process_Current = "downloading"
                    bmnuRefresh = True
                    frmMain.Timer4.Enabled = True
                    If bDownShow = True Then
                        frmDownTmp.Show()
                        bIconClick = True '다운로드가 실행되면 다운로드 창을 클릭하게한다.
                    End If
                    Make_Dir_Id(tmpID)              '폴더 생성 : 01_00897 형태로 들어 옴
                    System.Windows.Forms.Application.DoEvents()
                    File_Downloading(tmpID)
                End If
                ' The download attribute is changed only in the in-memory document. All marks are
                ' written in the single save after the loop.
                If User_Download_OK_Check Then
                    oRoot = Doc.DocumentElement()
                    oNodes = Doc.SelectNodes("//item")

                    For Each oNode In oNodes
                        If UCase(tmpID) = UCase(oNode.Attributes.GetNamedItem("id").Value) Then
                            oNode.Attributes.GetNamedItem("download").Value = "1"
                            System.Windows.Forms.Application.DoEvents()
                            Exit For
                        End If
                    Next
                    File_Down_Ok = True
                End If
            Next
            Doc.Save(Inst_Path_V_User & "\up_list_1.xml")
        End If

        ' These end-of-run state keys and the hidden form are applied on both the empty path and
        ' the download path.
        g_Set_Ini_User("userinfo", "current", "downloaded", "")
        g_Set_Ini("userinfo", "current", "", "")            '다운로드 완료
        g_Set_Ini("userinfo", "work_user", "", "")
        User_Process_Current = "downloaded"
        bmnuRefresh = True
        frmMain.Timer4.Enabled = True
        g_Set_Ini_User("userinfo", "pri", "", "")
        System.Windows.Forms.Application.DoEvents()

        Doc = Nothing
        oRoot = Nothing
        oNode = Nothing
        oNodes = Nothing
        frmDownTmp.Hide()
        frmVisible = False
        frmDownTmp.Close()
        bIconClick = False
        If File_Down_Ok Then
            File_Downloaded(par_Opt)
        End If
    End Sub                                 '파일 다운로드 수행 : 아이템 생성 및 설치 파일 다운로드
    Public Sub Make_Dir_Id(ByRef parID As String)
        If parID = "update" Then        '최초 update 폴더 생성
            Dim tmpStr As String = IO.Directory.GetDirectoryRoot(IO.Directory.GetCurrentDirectory) & "lg_swupdate\" & parID
            If (System.IO.Directory.Exists(tmpStr)) Then
            Else
                MkDir(tmpStr)
            End If
        Else
            ' An ID that resolves outside the update folder, such as one containing "..\", creates
            ' nothing and returns without an error.
            If Not IsInsideFolder(IO.Directory.GetDirectoryRoot(IO.Directory.GetCurrentDirectory) & "lg_swupdate\update\" & parID, IO.Directory.GetDirectoryRoot(IO.Directory.GetCurrentDirectory) & "lg_swupdate\update\") Then
            ElseIf (System.IO.Directory.Exists(IO.Directory.GetDirectoryRoot(IO.Directory.GetCurrentDirectory) & "lg_swupdate\update\" & parID)) Then
            Else
                MkDir(IO.Directory.GetDirectoryRoot(IO.Directory.GetCurrentDirectory) & "lg_swupdate\update\" & parID)
            End If
        End If
    End Sub                              '아이디 정보 받아 폴더 생성(공통 : 임시 폴더 생성, web 다운로드 폴더)
    ''' <summary>
    ''' Both paths are resolved with GetFullPath before a case-insensitive prefix test. Any
    ''' exception, for example from invalid path characters, yields False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal parPath As String, ByVal parBase As String) As Boolean
        Try
            Dim fullBase As String = IO.Path.GetFullPath(parBase)
            If Not fullBase.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then fullBase &= IO.Path.DirectorySeparatorChar
            Return IO.Path.GetFullPath(parPath).StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Scans every user_update node, so the last node with a matching up_listid wins. With no match
    ''' the function returns the Integer default of 0.
    ''' </summary>
    Public Function Download_Total_Size(ByRef parID As String) As Integer
        Dim Doc As New Xml.XmlDocument
        Dim oNode As Xml.XmlNode
        Doc.Load(Inst_Path_V_User & "\up_down_tmp.xml")
        Dim Child_ID As String
        Dim oRoot As Xml.XmlElement = Doc.DocumentElement()
        Dim oNodes As Object = Doc.SelectNodes("//user_update")
        For Each oNode In oNodes
            Child_ID = oNode.Attributes.GetNamedItem("up_listid").Value
            If UCase(Child_ID) = UCase(parID) Then
                Download_Total_Size = CInt(oNode.Attributes.GetNamedItem("up_filesize").Value)
            End If
        Next

        Doc = Nothing
        oRoot = Nothing
        oNode = Nothing
        oNodes = Nothing
    End Function                 '아이디별 파일 다운로드 크기 반환
    ''' <summary>
    ''' Fetches the file for one ID, or, for a non-patch item whose installed version is already
    ''' detected, only advances the progress. It reports the outcome through User_Download_OK_Check.
    ''' </summary>
    Public Sub File_Downloading(ByRef parID As String)
        Dim Doc As New Xml.XmlDocument
        Dim oNode As Xml.XmlNode
        Dim Child_path, Child_cdc, Child_type, Child_typever, Child_filesize, Child_Style, Child_patch As String
        Dim Child_id As String
        Dim site_Name, Local_name As String
        Dim fileSize As Integer

        '클래스 변수 사용자 총 다운로드 파일크기
        User_FileDown_TotSize = g_read_Ini_User("userinfo", "totalsize", "")
        '클래스 변수 파일다운로드 오류 변수 초기화
        User_Download_OK_Check = True '에러 없음
        '다운로드 전체 사이즈 표시 및 파일 다운로드 크기 표시
        frmDownTmp.lbl_Downsize.Text = FormatFileSize(User_FileDown_CurSize) & " / " & FormatFileSize(User_FileDown_TotSize)
        '클래스 변수 파일다운로드 오류 변수 초기화
        User_Download_OK_Check = True '에러 없음
        '다운받을 파일 검색
        Doc.Load(Inst_Path_V_User & "\up_down_tmp.xml")
        Dim oRoot As Xml.XmlElement = Doc.DocumentElement()
        Dim oNodes As Object = Doc.SelectNodes("//user_update")
        ' Only the first node whose up_listid matches is handled, because of the Exit For below.
        ' If none matches, the flag stays True.
        For Each oNode In oNodes
            Child_id = oNode.Attributes.GetNamedItem("up_listid").Value
            If UCase(Child_id) = UCase(parID) Then         '아이디 매칭되는 파일

                Child_path = oNode.Attributes.GetNamedItem("up_filepath").Value
                Child_cdc = oNode.Attributes.GetNamedItem("up_filename").Value
                site_Name = site_TmpName & "/drvdata/" & Child_path & "/" & Child_cdc
                Local_name = IO.Directory.GetDirectoryRoot(IO.Directory.GetCurrentDirectory) & "lg_swupdate\update\" & Child_id & "\" & Child_cdc
                ' A file name that would land outside the update folder fails the item without
                ' downloading anything.
                If Not IsInsideFolder(Local_name, IO.Directory.GetDirectoryRoot(IO.Directory.GetCurrentDirectory) & "lg_swupdate\update\") Then
                    User_Download_OK_Check = False
                    Exit For
                End If
                fileSize = CInt(oNode.Attributes.GetNamedItem("up_filesize").Value)

                User_DownloadFile_String = Get_Web_Total_Setup_Message("web_down_ins_msg3")
                ' For the second of three files this reads like "<message> ( 2 / 3 => 1.5 MB )",
                ' because TotCount holds the last index.
                frmDownTmp.lbl_downPro.Text = User_DownloadFile_String & " ( " & User_DownloadFile_CurCount & " / " & User_DownloadFile_TotCount + 1 & " => " & FormatFileSize(fileSize) & " )"

                Child_Style = oNode.Attributes.GetNamedItem("up_typevds").Value
                Child_type = oNode.Attributes.GetNamedItem("up_type").Value
                Child_typever = oNode.Attributes.GetNamedItem("up_typever").Value
                Child_filesize = oNode.Attributes.GetNamedItem("up_filesize").Value
                Child_patch = oNode.Attributes.GetNamedItem("up_patch").Value
                ' The skip check applies only to non-patch items, and only when the user key "pri"
                ' is not "1". Otherwise the file is always downloaded.
                If Child_patch = "0" And g_read_Ini_User("userinfo", "pri", "") <> "1" Then
                    '실행되었는지 확인(최초 다운로드 파일 실행시)
                    '설치 이력확인
                    If Updatexml_Install_DownLoad_Check(Child_id) = False Then

                        ' When the item has no install or download record and its version is
                        ' detected as installed, no bytes are fetched. The full file size is still
                        ' added so the overall percentage stays in step.
                        If Updatexml_DetectId_Check(Child_Style, Child_type, Child_typever, "0") = True Then '파일이 존재한다면 다운로드를 수행하지 않음
                            '이미 다운로드 되어 있으며 해당 버젼으로 설치되어 있음 : 다운로드 수행하지않음
                            '클래스 변수 사용자 총 다운로드 파일크기
                            User_FileDown_TotSize = g_read_Ini_User("userinfo", "totalsize", "")
                            '클래스 변수 파일다운로드 오류 변수 초기화
                            User_Download_OK_Check = True '에러 없음
                            '파일 크기 증가
                            User_FileDown_CurSize = User_FileDown_CurSize + CDbl(Child_filesize)

                            '퍼센트 계산
                            If Int(User_FileDown_CurSize / User_FileDown_TotSize * 100) > 99 Then
                                ' Example: 512000 of 1024000 bytes gives Int(50) = 50. Anything
                                ' that truncates above 99 is shown as 100.
                                User_Download_Per = 100
                            Else
                                User_Download_Per = Int(User_FileDown_CurSize / User_FileDown_TotSize * 100)
                            End If
                            If User_Download_Per > 100 Then User_Download_Per = 100
                            If User_Download_Per < 0 Then User_Download_Per = 0

                            frmDownTmp.lbl_Per.Text = User_Download_Per & "%"
                            ' The bar is Int(434 * percent / 100) pixels wide, so 50% gives 217.
                            frmDownTmp.Pic_PicPrg.Width = Int(434 * CInt(User_Download_Per) / 100)
                            frmDownTmp.lbl_Downsize.Text = FormatFileSize(User_FileDown_CurSize) & " / " & FormatFileSize(User_FileDown_TotSize)

                            '클래스 변수 파일다운로드 오류 변수 초기화
                            User_Download_OK_Check = True '에러 없음
                        Else
                            down_Starting(site_Name, Local_name)
                        End If
                    Else
                        down_Starting(site_Name, Local_name)
                    End If
                Else
                    down_Starting(site_Name, Local_name)
                End If
                ' Processing stops after the first matching node, whichever branch ran.
                Exit For
            End If
        Next

        Doc = Nothing
        oRoot = Nothing
        oNode = Nothing
        oNodes = Nothing
    End Sub                             '전체 다운로드 통합 함수 : 설치 파일 정보를 받아 인터넷으로 복사( 동일한 화일 존재시 실행하지 않고 복사)
    ''' <summary>
    ''' Looks for an item that is selected and downloaded but neither installed nor excluded. On
    ''' cancel it logs nothing and only resets User_Cancel for the next run.
    ''' </summary>
    Public Sub File_Downloaded(ByRef par_Opt As String)
        Dim Doc As New Xml.XmlDocument
        '다운로드 되었으며 선택한 건은 모두 다운로드 되었음 : 설치 버튼 활성
        Dim Child_Download, Child_Exclude, Child_setup, Child_curselect As String
        Dim File_Down_Chk As Boolean

        File_Down_Chk = False
        Doc.Load(Inst_Path_V_User & "\up_list_1.xml")
        Dim oRoot As Xml.XmlElement = Doc.DocumentElement()
        Dim oNodes As Object = Doc.SelectNodes("//item")
        For Each oNode As Xml.XmlNode In oNodes
            Child_setup = oNode.Attributes.GetNamedItem("setup").Value
            Child_Exclude = oNode.Attributes.GetNamedItem("exclude").Value
            Child_curselect = oNode.Attributes.GetNamedItem("downselect").Value
            Child_Download = oNode.Attributes.GetNamedItem("download").Value
            If Child_setup = "0" And Child_Exclude = "0" Then '설치안된것중 배제 목록이 아닌것 체크
                If Child_curselect = "1" And Child_Download = "1" Then
                    File_Down_Chk = True                        '설치될 항목이 존재 하는지 존재시에만 실행 가능하도록
                    Exit For
                End If
            End If
        Next
        '다운로드 종료 후 취소가 아닌 경우에만 설치 로그 남김
        If User_Cancel = False Then
            ' par_Opt "1" and "2" only show a tray message. "3" starts frmMain.Timer3, and any
            ' other value does nothing beyond the state key.
            If File_Down_Chk Then
                g_Set_Ini_User("userinfo", "current", "downloaded", "")
                '**********************************************************************
                '화면 트레이에 표시할 메세지 : 옵션 사용자 설정에 따라 변경
                '**********************************************************************
                Select Case par_Opt
                    Case "1" '설치후 종료
                        '메세지
                        user_Msg.Get_Opt_Msg("opt1_msg1")
                    Case "2" ' 설치후 재부팅
                        '메세지
                        user_Msg.Get_Opt_Msg("opt2_msg1")
                    Case "3" '에약 설치
                        frmMain.Timer3.Enabled = True
                End Select
            Else
                ' The state returns to "start" when no selected, downloaded item is waiting for
                ' installation.
                g_Set_Ini_User("userinfo", "current", "start", "")
            End If
        Else
            ' After a cancel, neither state key is written here. Only the flag is cleared.
            User_Cancel = False
        End If
    End Sub                                 '다운로드 완료 후 실행처리
    ''' <summary>
    ''' Without frmCall, only an item whose filesrc is NETWORK and whose download is "0" passes. A
    ''' missing item or any error returns False.
    ''' </summary>
    Public Function Web_Download_PreCheck(ByRef parID As String, Optional ByRef frmCall As String = "") As Boolean
        ' Any failing statement is skipped, so a load error leaves oNode at Nothing and the
        ' function falls through to False.
        On Error Resume Next
        Dim Doc As New Xml.XmlDocument
        Dim oRoot As Xml.XmlElement
        Dim oNode As Xml.XmlNode
        Dim tmpfilesrc As String
        Dim tmpdownload As String

        Web_Download_PreCheck = False
        Doc.Load(Inst_Path_V_User & "up_list_1.xml")
        oRoot = Doc.DocumentElement()
        ' The id match in this XPath is exact and case-sensitive, unlike the UCase comparisons
        ' used elsewhere in the module.
        oNode = Doc.SelectSingleNode("//item [@id='" & parID & "']")
        If oNode Is Nothing Then
        Else
            tmpfilesrc = oNode.Attributes.GetNamedItem("filesrc").Value
            tmpdownload = oNode.Attributes.GetNamedItem("download").Value
            ' Called as "frmPri", a CD item that is already downloaded also passes, besides a
            ' network item not yet downloaded.
            If UCase(frmCall) = UCase("frmPri") Then
                If (UCase(tmpfilesrc) = UCase("NETWORK") And tmpdownload = "0") Or (UCase(tmpfilesrc) = UCase("CD") And tmpdownload = "1") Then  '네트워크 인경우
                    Web_Download_PreCheck = True
                End If
            Else
                If UCase(tmpfilesrc) = UCase("NETWORK") And tmpdownload = "0" Then
                    Web_Download_PreCheck = True
                End If
            End If
        End If

        Doc = Nothing
        oRoot = Nothing
        oNode = Nothing
    End Function      '웹 다운로드 가능 한가 : down / curdown 노드 체크
    ''' <summary>
    ''' Returns the trimmed up_condition, a comma-separated list of prerequisite IDs, or "" when the
    ''' ID is not in up_down_tmp.xml.
    ''' </summary>
    Public Function Condition_Check_Str(ByRef parID As String) As String '조건문 반환 함수
        Dim Doc As New Xml.XmlDocument
        Dim oNodes As Object
        Doc.Load(Inst_Path_V_User & "up_down_tmp.xml")
        Condition_Check_Str = ""
        Dim oRoot As Xml.XmlElement = Doc.DocumentElement()
        Dim oNode As Xml.XmlNode = Doc.SelectSingleNode("//user_update [@up_listid='" & parID & "']")
        If oNode Is Nothing Then
        Else
            Condition_Check_Str = Trim(oNode.Attributes.GetNamedItem("up_condition").Value)
        End If

        Doc = Nothing
        oRoot = Nothing
        oNode = Nothing
        oNodes = Nothing
    End Function            '조건 반환 함수
    ''' <summary>
    ''' Rebuilds List1 with all unconditioned items first, then each conditioned item after its
    ''' prerequisites. Example: List2 [A, B, C] with List3 ["0", "C", "0"] gives [A, C], and B is
    ''' then added after its already present prerequisite C, giving [A, C, B].
    ''' </summary>
    Public Sub User_Con_Sort_Check1(ByRef frmName As Object)
        Dim tmpBoo_Driver As Boolean '드라이버 업데이트
        Dim i, j As Short
        Dim tmpCheck As Boolean
        Try
            '추가리스트 체크 : List1목록에 없으면 추가 선행 루틴임
            For i = 0 To frmDownTmp.List2.Items.Count - 1 '()가 1개짜리임
                '조건이 만족되면
                If frmDownTmp.List3.Items(i) = "0" Then
                    ' Unconditioned items keep their List2 order. The flag only records that a
                    ' second pass is needed.
                    frmDownTmp.List1.Items.Add(frmDownTmp.List2.Items(i))
                Else '조건이 만족되지 않으면 드라이버 /환경설정 업데이트 뒤로 보냄
                    tmpBoo_Driver = True
                End If
                System.Windows.Forms.Application.DoEvents()
                ' Yields to the UI for each item, so the form stays responsive while the lists are
                ' built.
                System.Threading.Thread.Sleep(10)
            Next
            '조건이 만족되지 않는건들
            If tmpBoo_Driver Then
                For i = 0 To frmDownTmp.List2.Items.Count - 1 '()가 1개짜리임
                    If frmDownTmp.List3.Items(i) <> "0" Then
                        '조건에 대한 리스트 박스가 존재하지 않는다면 삭제
                        User_Con_Sort_Check(frmDownTmp, frmDownTmp.List3.Items(i))
                        ' The item itself is appended only after its prerequisites, and only if it
                        ' is not already in List1.
                        tmpCheck = False
                        For j = 0 To frmDownTmp.List1.Items.Count - 1
                            If frmDownTmp.List2.Items(i) = frmDownTmp.List1.Items(j) Then
                                tmpCheck = True
                                Exit For
                            End If
                        Next
                        If tmpCheck = False Then
                            frmDownTmp.List1.Items.Add(frmDownTmp.List2.Items(i))
                        End If
                    End If
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' For each ID in parStr, finds it in List2, resolves that entry's own conditions first, then
    ''' appends it to List1 if absent. IDs that are not in List2 are ignored.
    ''' </summary>
    Public Sub User_Con_Sort_Check(ByRef frmName As Object, ByRef parStr As String)
        Dim tmpStr(), tmpStr1() As String
        Dim i, j, k As Short
        Dim tmpCheck As Boolean
        '콤마로 자르기 
        tmpStr = Split(parStr, ",")
        tmpStr1 = Split(parStr, ",")
        '리스트비교 체크 => 조건에 해당하는 것들 모두 찾아서
        For i = 0 To UBound(tmpStr1)
            For j = 0 To frmDownTmp.List2.Items.Count - 1 '()가 1개짜리임
                '조건이 만족되면
                If frmDownTmp.List2.Items(j) = Trim(tmpStr(i)) Then
                    '기존리스트에 있는것이 다른 조건이 있다면
                    If frmDownTmp.List3.Items(j) <> "0" Then
                        ' Recursing before appending puts deeper prerequisites earlier in List1.
                        User_Con_Sort_Check(frmDownTmp, frmDownTmp.List3.Items(j))
                    End If
                    '리스트가 없으면 재귀적으로 가야하므로
                    tmpCheck = False
                    For k = 0 To frmDownTmp.List1.Items.Count - 1
                        If frmDownTmp.List2.Items(j) = frmDownTmp.List1.Items(k) Then
                            tmpCheck = True
                            Exit For
                        End If
                    Next
                    ' This duplicate check keeps an item that is shared by several conditions from
                    ' appearing twice in List1.
                    If tmpCheck = False Then
                        frmDownTmp.List1.Items.Add(frmDownTmp.List2.Items(j))
                    End If
                End If
            Next
        Next
    End Sub       '리스트 정렬 처리 : 조건 비교 하면서 리스트 정렬 시켜주기
    ''' <summary>
    ''' Fills the four status labels from message keys and makes the progress labels visible before
    ''' the first file starts.
    ''' </summary>
    Public Sub User_SelectItem_Msg()
        frmDownTmp.lbl_label.Text = Get_Web_Total_Setup_Message("web_down_ins_msg1")
        frmDownTmp.lbl_downPro.Text = Get_Web_Total_Setup_Message("web_down_ins_msg3")
        frmDownTmp.lbl_Remain.Text = Get_Web_Total_Setup_Message("new_down1") '남은 시간
        frmDownTmp.lbl_installPro.Text = Get_Web_Total_Setup_Message("web_down_ins_msg4")
        '화면에 표시
        frmDownTmp.lbl_label.Visible = True '선택한 항목 다운로드
        frmDownTmp.lbl_Title.Visible = True
        frmDownTmp.lbl_downPro.Visible = True '선택한 항목 다운로드
        frmDownTmp.lbl_Remain.Visible = True '다운로드(남은시간)
        frmDownTmp.lbl_installPro.Visible = True
        frmDownTmp.lbl_Downsize.Visible = True
        frmDownTmp.lbl_RemainTime.Visible = True
    End Sub
    ''' <summary>
    ''' index is the last List1 index. Each title goes on its own line, inserted at the end of the
    ''' text, so line i matches List1 item i even when a title is empty.
    ''' </summary>
    Public Sub Txt_List_Str_Set(ByRef frmName As Object, ByRef index As Short)
        Dim Str1, Str2 As String
        '텍스트 리스트 초기화
        frmDownTmp.Title_List.Text = ""
        frmDownTmp.Title_List.SelectionStart = 70
        Dim i As Short
        For i = 0 To index '선택된 다운로드 대상만큼
            Str1 = frmDownTmp.List1.Items(i)
            Str2 = Xml_Title_Get(Str1)
            frmDownTmp.Title_List.SelectionStart = Len(frmDownTmp.Title_List.Text)
            frmDownTmp.Title_List.SelectionColor = System.Drawing.Color.Black
            If i = 0 Then
                frmDownTmp.Title_List.SelectedText = Str2
            Else
                ' Only lines after the first get a leading line break, so the box has no blank
                ' first line.
                frmDownTmp.Title_List.SelectedText = vbCrLf & Str2
            End If
            frmDownTmp.Title_List.SelectionLength = 0
        Next
        frmDownTmp.Title_List.Visible = True
    End Sub
    ''' <summary>
    ''' Returns up_reasontitle for the ID, or "" when no user_update node matches.
    ''' </summary>
    Public Function Xml_Title_Get(ByRef parID As String) As String
        Dim Doc As New Xml.XmlDocument
        Dim oRoot As Xml.XmlElement
        Dim oNodes As Object
        Dim oNode As Xml.XmlNode
        Xml_Title_Get = ""
        '비교
        Doc.Load(Inst_Path_V_User & "\up_down_tmp.xml")
        oRoot = Doc.DocumentElement()
        oNode = Doc.SelectSingleNode("//user_update [@up_listid='" & parID & "']")
        If oNode Is Nothing Then
        Else
            Xml_Title_Get = oNode.Attributes.GetNamedItem("up_reasontitle").Value
        End If
        Doc = Nothing
        oRoot = Nothing
        oNode = Nothing
        oNodes = Nothing
    End Function                   'ID값에 따른 타이들 구하기
    ''' <summary>
    ''' Resets the whole box to regular and then bolds line lineCnt. When lineCnt is past the last
    ''' line, the SelectAll selection is still active, so the bold font goes on the whole text.
    ''' </summary>
    Public Sub User_TxtBox_SetColor(ByRef lineCnt As Short)
        With frmDownTmp.Title_List
            .Font = New System.Drawing.Font(.Font, System.Drawing.FontStyle.Regular)
            .SelectAll()
            .SelectionFont = New System.Drawing.Font(.Font, FontStyle.Regular)
            System.Threading.Thread.Sleep(10)
            ' For a middle line, the length runs to the start of the next line minus one, which
            ' leaves out the line break. The last line is selected from its start to the end of
            ' the text.
            If .Lines.Length > lineCnt + 1 Then
                .Select(.GetFirstCharIndexFromLine(lineCnt), .GetFirstCharIndexFromLine(lineCnt + 1) - .GetFirstCharIndexFromLine(lineCnt) - 1)
            ElseIf .Lines.Length = lineCnt + 1 Then '마지막줄 선택
                .Select(.GetFirstCharIndexFromLine(lineCnt), .TextLength)
            End If
            .SelectionFont = New System.Drawing.Font(.Font, FontStyle.Bold)
        End With
    End Sub '라인별 텍스트 변경(상태 표시)
    ''' <summary>
    ''' Values that match no case, such as negatives, keep the default "0 bytes".
    ''' </summary>
    Private Function FormatFileSize(ByVal dblFileSize As Double) As String
        FormatFileSize = "0 bytes"

        Select Case dblFileSize
            Case 0 To 999
                FormatFileSize = Microsoft.VisualBasic.Compatibility.VB6.Format(dblFileSize, "") & " bytes"

            ' KB and MB divide by 1024 and 1048576. For example, 512000 gives "500.0 KB" and
            ' 1572864 gives "1.5 MB".
            Case 1000 To 1023999
                FormatFileSize = Microsoft.VisualBasic.Compatibility.VB6.Format(dblFileSize / 1024, "##0.0") & " KB"

            Case 1024000 To 1023999999
                FormatFileSize = Microsoft.VisualBasic.Compatibility.VB6.Format(dblFileSize / 1048576, "##0.0#") & " MB"

            Case Is > 1024000000
                FormatFileSize = Microsoft.VisualBasic.Compatibility.VB6.Format(dblFileSize / 1073741824, "##0.0#") & " GB"
        End Select
    End Function                  '파일 크기 반환 함수
    ''' <summary>
    ''' Downloads one file while coordinating through down.ini with other users of the machine. It
    ''' blocks until the download reports done, and it retries after a failure while the server is
    ''' reachable again.
    ''' </summary>
    Public Sub down_Starting(ByRef site_Name As String, ByRef Local_name As String)
        Dim temp(), user_st, tmpID As String
        Dim chk_down As Boolean
        Dim k As Short
        Dim File_Local_Size As Integer = 0

' A retry returns here, so the error text, the failure counter, the result flag and the done flag
' all start fresh on every attempt.
RETRY_DOWN:
        User_Download_ErrStr = ""
        k = 0
        User_Download_OK_Check = False
        modDownloading.bDone = False
        '기존폴더 존재확인 화일등록여부확인
        chk_down = True
        temp = Split(gGetAllUserName, ",")
        For Each user_st In temp
            If UCase(Microsoft.VisualBasic.Right(Local_name, Local_name.Length - InStrRev(Local_name, "\"))) = UCase(g_read_Ini("down", Trim(user_st) & "_file", IO.Directory.GetDirectoryRoot(IO.Directory.GetCurrentDirectory) & "lg_swupdate\update\down.ini")) Then
                chk_down = False
                tmpID = user_st
            End If
        Next

        ' If no user has this file recorded, this user claims it in down.ini and downloads it.
        ' Otherwise the download runs through Virtual_Download with the name of the user who holds
        ' it.
        If chk_down Then
            'ini기록
            g_Set_Ini("down", sUserName & "_file", UCase(Microsoft.VisualBasic.Right(Local_name, Local_name.Length - InStrRev(Local_name, "\"))), IO.Directory.GetDirectoryRoot(IO.Directory.GetCurrentDirectory) & "lg_swupdate\update\down.ini")
            ' The value stored as the state is Timer, the number of seconds since midnight at the
            ' moment the download starts.
            g_Set_Ini("down", sUserName & "_state", Microsoft.VisualBasic.DateAndTime.Timer, IO.Directory.GetDirectoryRoot(IO.Directory.GetCurrentDirectory) & "lg_swupdate\update\down.ini")


            '다운로드
            modDownloading.Download(site_Name, Local_name, "", "")
        Else
            '다운로드
            Virtual_Download(site_Name, Local_name, tmpID)
        End If


        ' Waits by polling the done flag every 50 ms, pumping messages so the form keeps updating
        ' during the download.
        Do While modDownloading.bDone = False                          '다운완료
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(50)
        Loop
        ' This user's claim is cleared after every attempt, whether or not it was written on this
        ' pass.
        g_Set_Ini("down", sUserName & "_file", "", IO.Directory.GetDirectoryRoot(IO.Directory.GetCurrentDirectory) & "lg_swupdate\update\down.ini")
        g_Set_Ini("down", sUserName & "_state", "", IO.Directory.GetDirectoryRoot(IO.Directory.GetCurrentDirectory) & "lg_swupdate\update\down.ini")

        If User_Download_ErrStr <> "" Then
            Do While True
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(10)
                ' k counts connection checks since the last retry. After five failed checks the
                ' user is told, the forms close, and the timer state is set for a later run.
                k = k + 1
                If k >= 5 Then
                    If frmVisible Then
                        MsgBox(Get_Web_Total_Setup_Message("server_msg1") & vbCrLf & vbCrLf & Get_Web_Total_Setup_Message("server_msg2"), vbOKOnly + vbInformation, Get_Web_Total_Setup_Message("title_msg1"))
                    End If

                    User_Pri_Get_Check = False
                    frmVisible = False
                    frmTrans.Close()
                    frmDownTmp.Close()
                    bIconClick = False
                    User_System_Time = GetTickCount
                    cntTimerCheck = True
                    Exit Do
                Else
                    System.Threading.Thread.Sleep(1000)
                    modDownloading.Update_Site_ConCheck()

                    If i_Connect = True Then
                        ' Before retrying, the size of any partial file left on disk is taken off
                        ' the running total.
                        File_Local_Size = If(g_Exist_File(Local_name), FileLen(Local_name), 0)
                        User_FileDown_CurSize = User_FileDown_CurSize - File_Local_Size
                        GoTo RETRY_DOWN

                    End If
                End If
            Loop
        Else

        End If
    End Sub                          '다운로드 파일 및 에러 처리
    ''' <summary>
    ''' Option "3" returns True only when the stored day matches and the current hour has reached
    ''' the stored hour. Every other option returns True.
    ''' </summary>
    Public Function User_GetOPT_Day_Time() As Boolean
        Dim tmp1 As String
        Dim tmpDay As String
        Dim up_list_arr() As String '업데이트 리스트
        Dim tmpUpData_Chk_L1, tmptime_L1, tmpData_Chk_L1 As String
        User_GetOPT_Day_Time = False
        'USER옵션 설정 사항이 실행하기로 한것이라면
        tmpUpData_Chk_L1 = g_read_Ini_User("userinfo", "opt", Inst_Path & "user\" & sUserName & "\user_setting.ini") '사용자 설정 저장파일
        Select Case tmpUpData_Chk_L1
            Case "3" '지정시간 선택됨
                '저장된 이전 요일과 시간 확인하여 실행
                User_Get_Option_Opt = g_read_Ini_User("userinfo", "optdate", Inst_Path & "user\" & sUserName & "\user_setting.ini")
                If User_Get_Option_Opt = "" Then
                    ' With no stored schedule, "0,3" is written and used, meaning every day from
                    ' hour 03.
                    g_Set_Ini_User("userinfo", "optdate", "0,3", "")
                    User_Get_Option_Opt = "0,3"
                End If
                tmp1 = Now.Hour.ToString
                ' Both hours are padded to two digits, so the string comparison gives the numeric
                ' order. For example, "09" >= "03" is True.
                If Len(tmp1) = 1 Then tmp1 = "0" & tmp1
                up_list_arr = Split(User_Get_Option_Opt, ",")
                tmpData_Chk_L1 = up_list_arr(0)
                tmptime_L1 = up_list_arr(1)
                If tmpData_Chk_L1 = "" Then '요일선택 정보 없음
                    tmpDay = "0"
                Else
                    tmpDay = tmpData_Chk_L1
                End If
                If Len(tmptime_L1) = 1 Then
                    tmpData_Chk_L1 = "0" & tmptime_L1
                Else
                    tmpData_Chk_L1 = tmptime_L1
                End If
                If tmpDay = "0" Then '매일
                    If tmp1 >= tmpData_Chk_L1 Then
                        User_GetOPT_Day_Time = True
                    End If
                Else
                    ' Day values 1 to 7 are matched against DayOfWeek + 1, which runs from Sunday
                    ' = 1 to Saturday = 7.
                    If tmpDay = Now.DayOfWeek + 1 Then '오늘이면
                        If tmp1 >= tmpData_Chk_L1 Then
                            User_GetOPT_Day_Time = True
                        End If
                    End If
                End If
            ' Any option other than "3", including an empty one, allows the download at once.
            Case Else
                '자동실행 실행
                User_GetOPT_Day_Time = True
        End Select
    End Function    '지정 시간에 다운로드 수행 옵션 처리
End Module

Imports System.Net
Imports System.Net.WebRequest
Imports System.IO


Module _modDownload
    ''' <summary>
    ''' Bytes requested per Read in DownLoad. The buffer bytes(BUFFERSIZE) has 1025 elements, but
    ''' only indexes 0 to 1023 are ever filled.
    ''' </summary>
    Const BUFFERSIZE As Integer = 1024
    Const OFFSET As Integer = 0

    Public sIPAddress As String
    Public sSiteAddress As String
    ''' <summary>
    ''' Set True just before each file's read loop in DownLoad; that loop keeps reading while it
    ''' stays True.
    ''' </summary>
    Public downStart As Boolean

    ''' <summary>
    ''' Elapsed milliseconds of the current DownLoad call. DownLoad resets it to 0, and OnTimedEvent
    ''' adds 100 to it on each timer tick. It is the time base for the transfer-rate figure.
    ''' </summary>
    Private gMilliSecond As Integer
    ''' <summary>
    ''' When True, the read loop in DownLoad stops writing, closes its streams and ends that file
    ''' with a False result.
    ''' </summary>
    Public g_IsStopDownload As Boolean = False

    Public WB1_Job_EndCheck As Boolean
    Public User_Current_Job As String

    ''' <summary>
    ''' Holds the server address: the decrypted serverip.dat value after testPing, or the INI value
    ''' after Get_Site_IpName, whichever ran last.
    ''' </summary>
    Public ip_TmpName As String


    Public bDone As Boolean
    Public Get_UserUpdate_Check As Boolean
    Public User_Install_OK_Check As Boolean
    Public Current_VDSKey_Value As String

    '사용자 망 체크
    Public Function checkNetWork() As Boolean
        ' Reports only whether a network interface is up; no host is contacted.
        If My.Computer.Network.IsAvailable Then
            Return True
        Else
            Return False
        End If
    End Function

    '인터넷 연결가능
    '사용자 망 체크
    Public Function connectNetwork(ByVal cnt As Integer) As Boolean
        If My.Computer.Network.IsAvailable Then
            ' Or does not short-circuit, so testSite also runs, with its own attempts, even after
            ' testPing succeeds.
            If testPing(cnt) Or testSite(cnt) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the first line of serverip.dat in the install folder through the fixed file number 1,
    ''' so that number must not already be open. It decrypts the line, then pings it with a 200 ms
    ''' timeout.
    ''' </summary>
    Public Function testPing(ByVal cnt As Integer) As Boolean

        FileOpen(1, Inst_Path & "serverip.dat", OpenMode.Input)
        ip_TmpName = LineInput(1)
        FileClose(1)

        ip_TmpName = Trim(g_WS_Decrypt(ip_TmpName)) '복호화

        Dim i As Integer
        ' Do...Loop While makes at least one attempt even when cnt is 0 or negative. The result is
        ' that of the last attempt, so with cnt = 3, a failure, a failure and then a success
        ' return True.
        Do
            If My.Computer.Network.IsAvailable Then
                If My.Computer.Network.Ping(ip_TmpName, 200) Then
                    testPing = True
                    Exit Do
                Else
                    testPing = False
                End If
            Else
                testPing = False
            End If
            ' Keeps the UI responsive and spaces the attempts by 10 ms.
            Application.DoEvents()
            System.Threading.Thread.Sleep(10)
            i += 1
        Loop While i < cnt

    End Function
    ''' <summary>
    ''' Same retry pattern as testPing, against sSiteAddress with a 500 ms timeout. sSiteAddress
    ''' must be set before this is called.
    ''' </summary>
    Public Function testSite(ByVal cnt As Integer) As Boolean
        Dim i As Integer
        Do
            If My.Computer.Network.IsAvailable Then
                If My.Computer.Network.Ping(sSiteAddress, 500) Then
                    testSite = True
                    Exit Do
                Else
                    testSite = False
                End If
            Else
                testSite = False
            End If
            Application.DoEvents()
            System.Threading.Thread.Sleep(10)
            i += 1
        Loop While i < cnt
    End Function

    ''' <summary>
    ''' Sends a GET and returns True only for status 200. HttpWebRequest raises WebException for
    ''' error statuses, so those return False, as does any other failure.
    ''' </summary>
    Public Function g_Find_URLFile(ByVal sUrl As String) As Boolean
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse

        ' request을 생성한다.
        Try

            ' Create resolves to WebRequest.Create through the Imports. A non-HTTP scheme yields a
            ' request that cannot be assigned to HttpWebRequest, and the resulting exception
            ' returns False.
            request = Create(sUrl)

            response = request.GetResponse()

            If response.StatusCode = HttpStatusCode.OK Then
                g_Find_URLFile = True
            Else
                g_Find_URLFile = False
            End If

            response.Close()
        Catch ex As WebException
            Return False
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends a GET and returns the value of the header whose name equals sKey, or "" when no name
    ''' matches. Request errors are not caught and reach the caller.
    ''' </summary>
    Public Function getHeaders(ByVal sUrl As String, ByVal sKey As String) As String
        Dim myRequest As HttpWebRequest = CType(WebRequest.Create(sUrl), HttpWebRequest)
        Dim myResponse As HttpWebResponse = CType(myRequest.GetResponse(), HttpWebResponse)

        Dim header As String
        Dim header_val As String
        Dim sValue As String = ""

        For i As Integer = 0 To myResponse.Headers.Count - 1 Step 1
            header = myResponse.Headers.Keys(i)
            header_val = myResponse.Headers(i)

            If header = sKey Then
                sValue = header_val
            End If
        Next

        myResponse.Close()
        getHeaders = sValue
    End Function
    ''' <summary>
    ''' Adds up ContentLength across all URLs. Unknown (-1) or zero lengths are ignored, and
    ''' requests that fail are skipped. For example, lengths 500, -1 and 300 give 800. DownLoad uses
    ''' this total as the denominator for its progress figures.
    ''' </summary>
    Public Function totalSize(ByVal sUrl() As String) As Long
        Dim fileTotalSize As Long
        Dim fileSize As Long: Dim request As Net.HttpWebRequest
        Dim response As Net.HttpWebResponse
        For i As Integer = 0 To sUrl.Length - 1 Step 1
            Try
                request = System.Net.HttpWebRequest.Create(sUrl(i))
                response = request.GetResponse

                fileSize = response.ContentLength
                If fileSize > 0 Then
                    fileTotalSize += fileSize
                End If
                response.Close()

            Catch ex As WebException
            Catch ex As Exception
                ' Both handlers move on to the next URL; the empty WebException handler also falls
                ' through to Next.
                Continue For
            End Try
        Next
        totalSize = fileTotalSize
    End Function

    ''' <summary>
    ''' Downloads each URL into the application folder, one after another. Files already at full
    ''' size are skipped, and shorter files are resumed with a Range request. Returns the result of
    ''' the last file that was transferred.
    ''' </summary>
    Public Function DownLoad(ByVal sUrl() As String) As Boolean
        Try
            Dim reqHttp As HttpWebRequest
            Dim rspHttp As HttpWebResponse
            Dim remoteStream As Stream

            Dim fileSize As Long

            Dim bytes(BUFFERSIZE) As Byte
            Dim localStream As FileStream
            Dim count1 As Integer
            Dim lastPos As Integer
            Dim tmpSize As Long
            Dim sOUTPUTFILE_Full As String
            Dim fi As System.IO.FileInfo
            Dim bComplete As Boolean
            Dim mod_Date As Date
            Dim bDownload As Boolean
            Dim bResult As Boolean

            Dim remainTime As Integer
            Dim current_BYTESIN As Long
            Dim currentBytesInPerSecond As Long
            Dim percentDone As Integer
            Dim fileSizex As Long
            Dim nRetry As Integer
            Dim totalPos As Long


            ' Total size of all files, fetched by separate requests before any transfer begins. It
            ' drives percentDone and remainTime.
            fileSizex = totalSize(sUrl)
            gMilliSecond = 0

            current_BYTESIN = 0
            ' The timer ticks every 100 ms on a thread-pool thread, advancing gMilliSecond until
            ' it is disabled at the end of the call.
            Dim timerSecond As New System.Timers.Timer()
            AddHandler timerSecond.Elapsed, AddressOf OnTimedEvent
            timerSecond.Interval = 100
            timerSecond.AutoReset = True
            timerSecond.Enabled = True
            tmpSize = 0

            For i As Integer = 0 To sUrl.Length - 1 Step 1
                ' Snapshot of totalPos at the start of each file, so a failed read can roll
                ' progress back to this point before retrying.
                current_BYTESIN = totalPos
                ' This loop exists only for retries: Continue Do restarts the same file from its
                ' size request, and Exit Do leaves after one pass.
                Do
                    bComplete = True
                    bDownload = True
                    Try
                        ' The first request reads only the length and last-modified date. Any
                        ' failure here abandons all remaining URLs with a False result.
                        reqHttp = System.Net.HttpWebRequest.Create(sUrl(i))
                        rspHttp = reqHttp.GetResponse()
                        fileSize = rspHttp.ContentLength
                        mod_Date = rspHttp.LastModified()
                        rspHttp.Close()

                    Catch ex As Exception
                        bDownload = False
                        bResult = False
                        Exit For
                    End Try

                    If bDownload Then

                        sOUTPUTFILE_Full = My.Application.Info.DirectoryPath & "\" & Right(sUrl(i), sUrl(i).Length - InStrRev(sUrl(i), "/", , CompareMethod.Text))

                        fi = New System.IO.FileInfo(sOUTPUTFILE_Full)
                        If fi.Exists Then

                            ' An equal size counts as complete and is only added to the progress.
                            ' A shorter file resumes from its length. A longer file is truncated
                            ' to empty and downloaded again.
                            If fi.Length = fileSize Then
                                bComplete = False
                                totalPos = totalPos + fi.Length
                                ' The ratio is formatted to two decimals and then scaled. For
                                ' example, 250 / 1000 gives ".25", which becomes 25.
                                percentDone = Format(totalPos / fileSizex, "#.00") * 100
                            ElseIf fi.Length < fileSize Then

                                lastPos = fi.Length
                            Else '파일 사이즈가 잘못됐을 경우

                                Dim fs1 As FileStream = New FileStream(sOUTPUTFILE_Full, FileMode.Create)
                                fs1.Close()
                                lastPos = 0
                            End If
                        Else

                            Dim fs1 As FileStream = New FileStream(sOUTPUTFILE_Full, FileMode.Create)
                            fs1.Close()
                            lastPos = 0
                        End If

                        downStart = True
                        If bComplete Then
                            fi = New System.IO.FileInfo(sOUTPUTFILE_Full)
                            ' The Seek from position 0 with SeekOrigin.Current lands on lastPos,
                            ' the end of the existing data, so writes append. The StreamReader
                            ' only serves to reach the base stream.
                            localStream = New FileStream(sOUTPUTFILE_Full, FileMode.Open)
                            Dim srLocal As New StreamReader(localStream)
                            srLocal.BaseStream.Seek(lastPos, SeekOrigin.Current)
                            reqHttp = System.Net.HttpWebRequest.Create(sUrl(i))
                            ' Requests bytes from the local length onward. CInt overflows for
                            ' sizes above Integer.MaxValue, and the outer handler then returns
                            ' False.
                            reqHttp.AddRange(CInt(fi.Length), CInt(fileSize))
                            rspHttp = reqHttp.GetResponse()
                            ' Counts the bytes already on disk so the percentage includes them.
                            totalPos = totalPos + fi.Length

                            remoteStream = rspHttp.GetResponseStream()

                            While downStart
                                Try
                                    count1 = remoteStream.Read(bytes, 0, BUFFERSIZE)

                                    ' A zero-byte read marks the end of the stream. A zero read or
                                    ' a stop request closes all three streams and ends this file,
                                    ' and bResult becomes False only when a stop was requested.
                                    If count1 > 0 And Not g_IsStopDownload Then
                                        ' The rate that follows is bytes moved in this call
                                        ' divided by elapsed seconds. For example, 50,000 bytes
                                        ' after 2,000 ms gives 50000 / 2.001 ≈ 24,988 B/s. The
                                        ' remaining time is (fileSizex − totalPos) divided by that
                                        ' rate.
                                        localStream.Write(bytes, 0, count1)
                                        totalPos = totalPos + count1
                                        tmpSize += count1
                                        '1초당 크기=
                                        currentBytesInPerSecond = tmpSize / ((gMilliSecond + 1) / 1000)
                                        '초로환산 남은시간=총사이즈-복사진행량/1초당손도
                                        remainTime = (fileSizex - totalPos) / currentBytesInPerSecond
                                        '진행
                                        percentDone = Format(totalPos / fileSizex, "#.00") * 100
                                        Application.DoEvents()
                                        ' Reset after every good chunk, so the limit counts
                                        ' consecutive failures only.
                                        nRetry = 0
                                    Else

                                        localStream.Close()
                                        remoteStream.Close()
                                        rspHttp.Close()

                                        System.Threading.Thread.Sleep(50)
                                        bResult = Not g_IsStopDownload
                                        Exit While
                                    End If

                                Catch ex As Exception
                                    ' On a read error: wait 1 s, close everything and roll
                                    ' progress back, then rerun the file. The local file keeps the
                                    ' bytes already written, so the next pass resumes from its new
                                    ' length.
                                    System.Threading.Thread.Sleep(1000)

                                    nRetry = nRetry + 1
                                    localStream.Close()
                                    remoteStream.Close()
                                    rspHttp.Close()

                                    bResult = True
                                    totalPos = current_BYTESIN

                                    ' After more than 10 consecutive failures the timer stops and
                                    ' the function exits without setting its value, so it returns
                                    ' False.
                                    If nRetry > 10 Then
                                        timerSecond.Enabled = False
                                        Exit Function
                                    Else
                                        Continue Do
                                    End If
                                End Try

                            End While
                            localStream.Close()
                            remoteStream.Close()
                            rspHttp.Close()
                        End If

                    End If
                    Exit Do

                Loop

            Next
            ' Files skipped as already complete never set bResult. If every file is complete, the
            ' call therefore returns False.
            timerSecond.Enabled = False
            DownLoad = bResult


        Catch ex As Exception
            DownLoad = False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the timer's thread, adding one tick's worth of milliseconds.
    ''' </summary>
    Private Sub OnTimedEvent(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        gMilliSecond = gMilliSecond + 100
    End Sub

    ''' <summary>
    ''' Picks a unit by range and divides by powers of 1024. For example, 1,536,000 falls in the MB
    ''' range, and 1536000 / 1048576 gives "1.46 MB". Values from 1000 upward already use KB, so
    ''' 1000 bytes shows as "0.98 KB". A negative size matches no case.
    ''' </summary>
    Private Function formatSize(ByVal fileSize As Long) As String
        Dim amount As Double = fileSize
        Dim sRetVal As String = ""
        Select Case amount
            Case 0.0 To 999.0               '바이트 파악 

                sRetVal = Format(fileSize, "") & " bytes"

            Case 1000.0 To 1023999.0        '킬로바이트  

                sRetVal = Format((fileSize / 1024), "##0.00") & " KB"

            Case 1024000.0 To 1023999999.0  '메가  

                sRetVal = Format((fileSize / 1048576), "##0.00") & " MB"

            Case Is > 1024000000.0          '기가  

                sRetVal = Format((fileSize / (1024 ^ 3)), "##0.00") & " GB"

        End Select

        formatSize = sRetVal
    End Function
    ''' <summary>
    ''' Turns seconds into Korean text. For example, 125 gives "2분 5초", any value from 60 to 119
    ''' starts with "1분", and 7500 gives Int(7500/3600) = 2 hours with 125 Mod 60 = 5 minutes, so
    ''' "2시간 5분".
    ''' </summary>
    Private Function FormatTime(ByVal sglTime As Integer) As String
        Dim strTemp As String
        Select Case sglTime
            Case 0 To 59
                strTemp = Format(sglTime, "0") & "초"
            Case 60 To 3599
                If Int(sglTime / 60) <= 1 Then
                    strTemp = "1분 " & Format(sglTime Mod 60, "0") & "초"
                Else
                    strTemp = Format(Int(sglTime / 60), "#0") & "분 " & Format(sglTime Mod 60, "0") & "초"
                End If
            Case Else
                If Int(sglTime / 3600) <= 1 Then
                    strTemp = "1시간 " & Format((sglTime / 60) Mod 60, "0") & "분"
                Else
                    strTemp = Format(Int(sglTime / 3600), "#0") & "시간 " & Format((sglTime / 60) Mod 60, "0") & "분"
                End If
        End Select
        Return strTemp
    End Function

    ''' <summary>
    ''' Scans backward for the last occurrence of find_Gubun. It returns the text after it, or, when
    ''' find_Front is True, the text before it. For example, "C:\a\b.txt" gives "b.txt" or "C:\a".
    ''' Without a match the input is returned unchanged.
    ''' </summary>
    Public Function find_Data(ByVal What As String, Optional ByVal find_Gubun As String = "\", Optional ByVal find_Front As Boolean = False) As String
        If InStr(What, find_Gubun) = 0 Then
            find_Data = What
        Else
            Dim i As Integer
            Dim nGubunLen As Integer = Len(find_Gubun)
            Dim nWhatLen As Integer = Len(What)
            For i = nWhatLen + 1 To nGubunLen + 1 Step -1
                If Mid(What, i - nGubunLen, nGubunLen) = find_Gubun Then
                    find_Data = IIf(find_Front, Left(What, i - nGubunLen - 2 + 1), Mid(What, i))
                    Exit Function
                End If
            Next
            find_Data = What
        End If
    End Function

    ''' <summary>
    ''' Makes four rounds, each trying a server ping and then the check.dat URL under site_TmpName;
    ''' the first success sets i_Connect True. A failed round waits about 2001 × 10 ms ≈ 20 s while
    ''' pumping messages. Any error, such as serverip.dat being unreadable, ends with i_Connect
    ''' False.
    ''' </summary>
    Public Sub Update_Site_ConCheck()
        On Error GoTo ErrHandler
        Dim i As Integer
        Dim nTry As Integer
        Dim sTmp As String = ""
        For nTry = 0 To 3
            If testPing(3) Then
                i_Connect = True
                Exit Sub
            End If
            If g_Find_URLFile(site_TmpName & "/drvdata/check.dat") Then
                i_Connect = True
                Exit Sub
            End If
            i_Connect = False
            If Not i_Connect Then
                For i = 0 To 2000
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(10)
                Next
            End If
        Next
        Exit Sub
ErrHandler:
        Err.Clear()
        On Error Resume Next
        i_Connect = False
    End Sub

    ''' <summary>
    ''' Loads both addresses from the userinfo section of the INI. ip_TmpName is later overwritten
    ''' by testPing.
    ''' </summary>
    Public Sub Get_Site_IpName()
        ip_TmpName = g_read_Ini("userinfo", "ipname", "")
        Application.DoEvents()
        site_TmpName = g_read_Ini("userinfo", "sitename", "")
        Application.DoEvents()
    End Sub
  
End Module


Module user_Msg_
    '1 트레이 icon
    '2 폼
    '3 auto_updt
    Public Sub User_Tray_Msg(ByRef parMsg As String, Optional ByRef par As String = "")

        Dim xmlDoc As New clsXML

        '언어 선택
        xmlDoc.OpenXML(Inst_Path & "msg_lang.xml", clsXML.OpenXMLDoc.oxFile)
        xmlDoc = Nothing

    End Sub

    ''' <summary>
    ''' Changes the tray tooltip through the default frmMain instance. The framework rejects text
    ''' over its length limit with an exception.
    ''' </summary>
    Public Sub TrayIcon_Msg(ByRef msg As String)

        Dim mFrmMain As frmMain = My.Forms.frmMain

        mFrmMain.NotifyIcon.Text = msg


    End Sub

    ''' <summary>
    ''' frm is late-bound, so every control name below is resolved at run time, and a form missing
    ''' one of them throws. The language name returned by Get_Language_Change becomes the element
    ''' name in each XPath.
    ''' </summary>
    Public Sub opt_All_Caption(ByRef frm As Object)


        Dim xmlDoc As clsXML
        Dim xmlNode As String
        Dim sRead As String
        Dim i As Short
        Dim tmp() As String

        xmlDoc = New clsXML
        xmlNode = Get_Language_Change()
        xmlDoc.OpenXML(Inst_Path & "msg_lang.xml", clsXML.OpenXMLDoc.oxFile)
        With frm
            .Frame1.text = xmlDoc.ReadNode("//" & xmlNode & "/opt_title")
            .Option1.text = xmlDoc.ReadNode("//" & xmlNode & "/opt_opt1")
            .Option2.text = xmlDoc.ReadNode("//" & xmlNode & "/opt_opt2")
            .Option3.text = xmlDoc.ReadNode("//" & xmlNode & "/opt_opt3")
            .Option4.text = xmlDoc.ReadNode("//" & xmlNode & "/opt_opt4")
            .lbl_label.text = xmlDoc.ReadNode("//" & xmlNode & "/opt_opt5")
            .cmd_OK.text = xmlDoc.ReadNode("//" & xmlNode & "/opt_but_ok")
            .cmd_Cancle.text = xmlDoc.ReadNode("//" & xmlNode & "/opt_but_cancel")

            '콤보박스 초기화
            .combo1.items.clear()
            ' Combo1 gets the eight localized entries opt_combo1_1 to opt_combo1_8, and the first
            ' one is selected.
            For i = 1 To 8
                .Combo1.items.Add(xmlDoc.ReadNode("//" & xmlNode & "/opt_combo1_" & i))
            Next
            .Combo1.selectedindex = 0   '자동

            '콤보박스 초기화
            .combo2.items.clear()
            ' Combo2 lists whole hours from 00:00 to 23:00, and index 3 preselects 03:00.
            For i = 0 To 23
                If i < 10 Then
                    .Combo2.items.Add("0" & i & ":00")
                Else
                    .Combo2.items.Add(i & ":00")
                End If
            Next
            .Combo2.selectedindex = 3

            ' opt_time must contain "@": the part before it selects the layout and the part after
            ' it is the label text, so "right@Time" gives the fixed positions. A value without "@"
            ' makes tmp(1) throw.
            sRead = xmlDoc.ReadNode("//" & xmlNode & "/opt_time")
            tmp = Split(sRead, "@")
            .lbl_Time.text = tmp(1)

            If UCase(tmp(0)) = UCase("right") Then
                .Combo2.Left = 200.0
                .lbl_Time.Left = 312.0
            Else
                ' In the other layout the label sits 10 units right of Combo1, and Combo2 sits
                ' 400/30 ≈ 13.3 units right of the label.
                .lbl_Time.Left = .Combo1.Left + .Combo1.Width + 10.0
                .Combo2.Left = .lbl_Time.Left + .lbl_Time.Width + (400 / 30)
            End If

            .cmd_Dec.text = xmlDoc.ReadNode("//" & xmlNode & "/decline_msg1")
            xmlDoc = Nothing
        End With
    End Sub

    Public Sub Get_Down_Message()
        Dim xmlDoc As New clsXML

        '언어 선택
        xmlDoc.OpenXML(Inst_Path & "msg_lang.xml", clsXML.OpenXMLDoc.oxFile)
        xmlDoc = Nothing

    End Sub


End Module

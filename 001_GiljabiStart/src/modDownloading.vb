Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO


''' <summary>
''' Shared state and helpers for the update downloader. Public fields here, plus globals such as
''' User_FileDown_CurSize, User_FileDown_TotSize, intKReceived, lStartTime, ltmpTime and lSkipTime,
''' carry progress across successive calls. The download routines and the progress form all read and
''' write that same state.
''' </summary>
Module modDownloading

    ''' <summary>
    ''' Each network read asks for at most 7000 bytes. Arrays declared with an upper bound of
    ''' BUFFERSIZE - 1 hold exactly that many.
    ''' </summary>
    Private Const BUFFERSIZE As Integer = 7000
    Private Const OFFSET As Integer = 0

    Dim sIPAddress As String
    Dim sSiteAddress As String

    Public g_IsStopDownload As Boolean = False
    Public downStart As Boolean
    Dim gMilliSecond As Integer

    Public WB1_Job_EndCheck As Boolean
    Public User_Current_Job As String
    ''' <summary>
    ''' Holds the host name from whichever of testPing or Get_Site_IpName ran last, since both
    ''' assign it.
    ''' </summary>
    Public ip_TmpName As String
    ''' <summary>
    ''' Shared stop flag. Download and Virtual_Download return early when it is already True, a
    ''' "cancel" command sets it, and both routines set it to True on every exit path. A caller must
    ''' therefore reset it to False before starting the next file.
    ''' </summary>
    Public bDone As Boolean

    Public Get_UserUpdate_Check As Boolean
    Public User_Install_OK_Check As Boolean
    Public Current_VDSKey_Value As String
    ''' <summary>
    ''' Content-Length recorded by Download or Virtual_Download, only when the destination file
    ''' already existed locally.
    ''' </summary>
    Public cur_SiteFileSize As Long

    ''' <summary>
    ''' True only when some network interface is up. No host is contacted.
    ''' </summary>
    Public Function checkNetWork() As Boolean

        If My.Computer.Network.IsAvailable = True Then
            checkNetWork = True
        Else
            checkNetWork = False
        End If
    End Function

    ''' <summary>
    ''' `Or` does not short-circuit, so testSite runs even after testPing succeeds. With cnt = 3
    ''' that means up to 3 server pings and then up to 3 site pings before the result is known.
    ''' </summary>
    Public Function connectNetwork(ByVal cnt As Integer) As Boolean
        Dim tf As Boolean

        If My.Computer.Network.IsAvailable = True Then
            tf = testPing(cnt)
            tf = tf Or testSite(cnt)

            If tf = True Then
                connectNetwork = True
            Else
                connectNetwork = False
            End If
        Else
            connectNetwork = False
        End If
    End Function

    ''' <summary>
    ''' Tries up to cnt pings with a 1000 ms timeout each and 10 ms between tries. Loop Until tests
    ''' at the bottom, so cnt of 0 or less still pings once. Any error, such as a missing
    ''' server.dat, jumps to L and returns False.
    ''' </summary>
    Public Function testPing(ByVal cnt As Integer) As Boolean
        Dim i As Integer

        On Error GoTo L

        Dim ms As String
        Dim md As Double

        ' Only the first line of server.dat under Inst_Path is read, on every call.
        Call FileOpen(1, Inst_Path & "server.dat", OpenMode.Input)
        ip_TmpName = LineInput(1)
        FileClose(1)

        ' The decrypted, trimmed host is kept in the shared ip_TmpName as well as being pinged
        ' here.
        ip_TmpName = Trim(g_WS_Decrypt((ip_TmpName)))

        Do
            If My.Computer.Network.IsAvailable = True Then
                If My.Computer.Network.Ping(ip_TmpName, 1000) Then
                    testPing = True
                    Exit Function
                Else
                    testPing = False
                End If
            Else
                testPing = False
            End If

            ' DoEvents between attempts keeps the UI responsive while this loop blocks the calling
            ' thread.
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
            i = i + 1
        Loop Until i >= cnt
        Exit Function
L:
        Call Err.Clear()
        Return False
    End Function

    ''' <summary>
    ''' Same retry loop as testPing, but pings sSiteAddress with a 500 ms timeout. It has no error
    ''' handler, so an exception thrown by Ping reaches the caller.
    ''' </summary>
    Public Function testSite(ByVal cnt As Integer) As Boolean
        Dim i As Integer

        Do
            If My.Computer.Network.IsAvailable = True Then
                If My.Computer.Network.Ping(sSiteAddress, 500) Then
                    testSite = True
                    Exit Function
                Else
                    testSite = False
                End If
            Else
                testSite = False
            End If

            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
            i = i + 1
        Loop Until i >= cnt
    End Function

    ''' <summary>
    ''' Returns True only for an HTTP 200 reply. GetResponse throws WebException for 4xx/5xx
    ''' statuses, so a missing file ends in the Catch and returns False.
    ''' </summary>
    Public Function g_Find_URLFile(ByVal sUrl As String) As Boolean

        Try
            ' WebRequest을 생성한다.
            If My.Computer.Network.IsAvailable = True Then
                Dim request As System.Net.HttpWebRequest = _
                           System.Net.HttpWebRequest.Create(sUrl)

                ' WebResponse를 구한다.
                Dim response As System.Net.HttpWebResponse = _
                        request.GetResponse()

                ' 여기서 Error 가 나면 File Not Found...
                If response.StatusCode = Net.HttpStatusCode.OK Then
                    g_Find_URLFile = True
                Else
                    g_Find_URLFile = False
                End If
                response.Close()
            Else
                g_Find_URLFile = False
            End If
            Exit Function
        Catch excp As System.Net.WebException

            Call Err.Clear()
            Return False
        Catch excp As System.Exception
            Call Err.Clear()
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Performs a full request and scans every response header with an exact, case-sensitive name
    ''' comparison. The last match wins, and "" is returned when no header matches. Request errors
    ''' propagate to the caller.
    ''' </summary>
    Public Function getHeaders(ByVal sUrl As String, ByVal sKey As String) As String
        Dim sRetString As String
        Dim sTmpKey As String
        Dim sTmpValue As String
        Dim i As Integer

        Dim req As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create(sUrl), System.Net.HttpWebRequest)
        Dim res As System.Net.HttpWebResponse = CType(req.GetResponse(), System.Net.HttpWebResponse)

        sRetString = ""
        For i = 0 To res.Headers.Count - 1
            sTmpKey = res.Headers.Keys(i)
            sTmpValue = res.Headers(i)


            If sTmpKey = sKey Then
                sRetString = sTmpValue
            End If
        Next

        res.Close()

        getHeaders = sRetString
    End Function

    ''' <summary>
    ''' Sums Content-Length over all URLs. A URL that fails, or reports -1 (unknown) or 0, adds
    ''' nothing, so lengths 1000, -1 and a failed request total 1000.
    ''' </summary>
    Public Function totalSize(ByVal sUrl() As String) As Long
        Dim i As Integer
        Dim nTotalSize As Long
        Dim nTmpLength As Long

        Dim req As System.Net.HttpWebRequest
        Dim res As System.Net.HttpWebResponse

        nTotalSize = 0

        For i = 0 To (sUrl.Length - 1)
            Try
                req = CType(System.Net.HttpWebRequest.Create(sUrl(i)), System.Net.HttpWebRequest)
                res = CType(req.GetResponse(), System.Net.HttpWebResponse)
                nTmpLength = res.ContentLength

                If nTmpLength > 0 Then
                    nTotalSize = nTotalSize + nTmpLength
                End If

                res.Close()
            Catch excp As System.Net.WebException

            Catch excp As System.Exception

            End Try
        Next

        totalSize = nTotalSize
    End Function

    ''' <summary>
    ''' Resumable download into strDestination. A first request learns the server length, and an
    ''' existing local file is then treated as complete, resumed or restarted. A ranged request then
    ''' appends the missing tail in 7000-byte chunks while updating shared progress, the progress
    ''' form and a heartbeat in down.ini.
    ''' </summary>
    Function Download(ByRef strUrl As String, ByRef strDestination As String, Optional ByRef UserName As String = "", Optional ByRef Password As String = "") As Boolean
        Dim arrBuff As Byte()
        Dim TmpBuff As Byte()
        Dim DownBuff() As Byte

        Dim fTimeStamp As Single
        Dim sngSpeed As Single
        Dim sngTimeLeft As Single

        Dim nFileLen As Long
        Dim nLenReceived As Long
        Dim nPrevLen As Long

        Dim nStatusBarTextCount As Short
        Dim nTmpLength As Long

        arrBuff = New Byte(BUFFERSIZE - 1) {}
        TmpBuff = New Byte(BUFFERSIZE - 1) {}
        DownBuff = New Byte(BUFFERSIZE) {}
        nPrevLen = -1

        ' Writes the current Timer value (seconds since midnight) under "<sUserName>_state" in
        ' section "down" of down.ini. Virtual_Download polls this heartbeat to tell whether a
        ' download is still running.
        g_Set_Ini("down", sUserName & "_state", Timer, Directory.GetDirectoryRoot(Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")

        Try
            ' This request only learns Content-Length; its body is never read. If bDone is already
            ' set, control leaves at once for L2.
            Dim request As System.Net.HttpWebRequest = _
                       System.Net.HttpWebRequest.Create(strUrl)
            Dim response As System.Net.HttpWebResponse = _
                     request.GetResponse()
            nTmpLength = response.ContentLength
            If bDone = True Then GoTo L2
            response.Close()
        Catch
            ' Without the length a partial file cannot be judged, so it is left as it is.
            Throw
        End Try

        g_Set_Ini("down", sUserName & "_state", Timer, Directory.GetDirectoryRoot(Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")

        ' Three cases, assuming a 50000-byte server file. A 50000-byte local file counts as done.
        ' A 20000-byte file is resumed and its 20000 bytes are credited, with the label showing
        ' 40%. A 60000-byte file is deleted and fetched from zero.
        If g_Exist_File(strDestination) = True Then
            nFileLen = FileLen(strDestination)
            Application.DoEvents()

            cur_SiteFileSize = nTmpLength

            If CInt(nTmpLength) = nFileLen Then
                User_Download_OK_Check = True
                User_FileDown_CurSize = User_FileDown_CurSize + nFileLen
                ' Percent is Int(CurSize / TotSize * 100), forced into 0..100. For example, 37500
                ' of 50000 bytes gives 75.
                If Int(User_FileDown_CurSize / User_FileDown_TotSize * 100) > 99 Then
                    User_Download_Per = 100
                Else
                    User_Download_Per = Int(User_FileDown_CurSize / User_FileDown_TotSize * 100)
                End If

                If User_Download_Per > 100 Then
                    User_Download_Per = 100
                End If

                If User_Download_Per < 0 Then
                    User_Download_Per = 0
                End If

                frmDownTmp.lbl_Per.Text = User_Download_Per & "%"
                ' 434 pixels is a full bar, so 75% gives Int(325.5) = 325.
                frmDownTmp.Pic_PicPrg.Width = Int(434 * User_Download_Per / 100)
                frmDownTmp.lbl_Downsize.Text = formatSize(User_FileDown_CurSize) & " / " & formatSize(User_FileDown_TotSize)
                GoTo L2
            ElseIf CInt(nTmpLength) > nFileLen Then
                User_FileDown_CurSize = User_FileDown_CurSize + nFileLen
                frmDownTmp.lbl_Per.Text = CInt(nFileLen / nTmpLength * 100) & "%"
            Else
                ' Clears read-only and similar attributes first, because File.Delete refuses
                ' read-only files.
                File.SetAttributes(strDestination, FileAttributes.Normal)
                File.Delete(strDestination)
                nFileLen = 0
                frmDownTmp.lbl_Per.Text = "0%"
            End If
        End If

        g_Set_Ini("down", sUserName & "_state", Timer, Directory.GetDirectoryRoot(Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")

        nStatusBarTextCount = 1
        Dim intT As Integer = FreeFile()
        ' Binary write mode creates the file when it is missing and keeps existing bytes when
        ' resuming.
        FileOpen(intT, strDestination, OpenMode.Binary, OpenAccess.Write)

        frmDownTmp.Text1.Text = Loc(intT)
        frmDownTmp.Text1.Text = LOF(intT)
        If LOF(intT) > 0 Then
            ' VB file positions are 1-based, so seeking to LOF + 1 makes the next FilePut append.
            ' A 20000-byte file is positioned at 20001.
            Seek(intT, LOF(intT) + 1)
            frmDownTmp.Text1.Text = Seek(intT)
        End If

        ' -1 marks "not started". lSkipTime accumulates the time since the last progress tick
        ' (ltmpTime), and that time is left out of the speed calculation. Timer restarts at
        ' midnight, so 86400 is added on wrap: with ltmpTime = 86390 and Timer = 5, the result is
        ' 15 seconds.
        If lStartTime = -1 Then lStartTime = Timer
        If ltmpTime = -1 Then ltmpTime = Timer
        If ltmpTime > Timer Then
            lSkipTime = lSkipTime + (86400 + Timer - ltmpTime)
        Else
            lSkipTime = lSkipTime + (Timer - ltmpTime)
        End If

        Dim request2 As System.Net.HttpWebRequest = _
                System.Net.HttpWebRequest.Create(strUrl)

        ' Asks only for bytes from the current local length onward. A 20000-byte local file of a
        ' 50000-byte resource sends the range 20000-50000.
        request2.AddRange(CInt(FileLen(strDestination)), CInt(nTmpLength))

        Dim response2 As System.Net.HttpWebResponse = _
                request2.GetResponse()

        Dim stream2 As IO.Stream

        stream2 = response2.GetResponseStream

        System.Windows.Forms.Application.DoEvents()
        ' This first chunk is added to User_FileDown_CurSize but not to intKReceived, so it does
        ' not count toward the speed.
        nLenReceived = stream2.Read(arrBuff, 0, BUFFERSIZE)

        If nLenReceived > 0 Then
            User_FileDown_CurSize = User_FileDown_CurSize + nLenReceived
        End If


        g_Set_Ini("down", sUserName & "_state", Timer, Directory.GetDirectoryRoot(Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")
        ' Stream.Read returns 0 only at end of stream, which ends the loop.
        Do While nLenReceived > 0

            Dim szCmd As String
            ' down.ini is re-read on every chunk. A "cancel" value sets bDone and leaves through
            ' L1, which closes the stream, response and file without setting
            ' User_Download_OK_Check.
            szCmd = g_read_Ini("command", "cmd", Directory.GetDirectoryRoot(Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")
            ' 일시정지 메뉴에서 선택됨
            If szCmd = "cancel" Then
                bDone = True
            End If
            If bDone = True Then GoTo L1

            ' While paused, the chunk already in arrBuff stays unwritten. The jump to L3 skips the
            ' read, so the loop spins here, refreshing the heartbeat every 100 ms so
            ' Virtual_Download sees activity, and writes the chunk once the pause ends.
            If User_Process_Pause = True Then
                Application.DoEvents()
                System.Threading.Thread.Sleep(100)
                g_Set_Ini("down", sUserName & "_state", Timer, Directory.GetDirectoryRoot(Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")
                GoTo L3
            End If

            ' FilePut writes the whole array, so a short final read is copied into TmpBuff sized
            ' to exactly the bytes received. A 3000-byte read becomes TmpBuff(2999).
            If arrBuff.Length <> nLenReceived Then
                ReDim Preserve TmpBuff(nLenReceived - 1)
                Array.Copy(arrBuff, 0, TmpBuff, 0, nLenReceived)
                FilePut(intT, TmpBuff)
                Application.DoEvents()
            Else
                FilePut(intT, arrBuff)
                Application.DoEvents()
            End If

            arrBuff = New Byte(BUFFERSIZE - 1) {}

            ' Jumping to L4 bypasses L2, so the "error" text is not overwritten by
            ' Err.Description.
            If My.Computer.Network.IsAvailable = False Then
                User_Download_ErrStr = "error"
                GoTo L4
            End If

            nLenReceived = stream2.Read(arrBuff, 0, BUFFERSIZE)
            Application.DoEvents()

            intKReceived = intKReceived + nLenReceived
            User_FileDown_CurSize = User_FileDown_CurSize + nLenReceived
            If Int(User_FileDown_CurSize / User_FileDown_TotSize * 100) > 99 Then
                User_Download_Per = 100
            Else
                User_Download_Per = Int(User_FileDown_CurSize / User_FileDown_TotSize * 100)
            End If

            If User_Download_Per > 100 Then
                User_Download_Per = 100
            End If

            If User_Download_Per < 0 Then
                User_Download_Per = 0
            End If

            frmDownTmp.lbl_Per.Text = User_Download_Per & "%"
            Application.DoEvents()

            '================ 좌측 Remain Time Code
            fTimeStamp = Timer

            If lStartTime > Timer Then
                ' Speed in bytes per second is intKReceived over elapsed time minus lSkipTime,
                ' with 0.001 guarding against a zero divisor. 700000 bytes over 100 s with 20 s
                ' skipped gives about 8750 B/s, and 1,750,000 bytes remaining then shows as 200 s.
                sngSpeed = intKReceived / (86400 + fTimeStamp - lStartTime - lSkipTime + 0.001)
            Else
                sngSpeed = intKReceived / (fTimeStamp - lStartTime - lSkipTime + 0.001)
            End If
            ltmpTime = Timer

            If sngSpeed > 0 Then sngTimeLeft = (User_FileDown_TotSize - User_FileDown_CurSize) / sngSpeed

            frmDownTmp.lbl_RemainTime.Text = FormatTime(CInt(sngTimeLeft)) & " " & frmDownTmp.lbl_Remain.Text

            Application.DoEvents()
            '================
            frmDownTmp.lbl_Downsize.Text = formatSize(User_FileDown_CurSize) & " / " & formatSize(User_FileDown_TotSize)
            frmDownTmp.Pic_PicPrg.Width = Int(434 * User_Download_Per / 100)

            Application.DoEvents()

            If User_FileDown_CurSize >= User_FileDown_TotSize Then
                frmDownTmp.lbl_Downsize.Text = formatSize(User_FileDown_TotSize) & " / " & formatSize(User_FileDown_TotSize)
                frmDownTmp.Pic_PicPrg.Width = 434
                Application.DoEvents()
            End If

            ' The counter starts at 1 and is reset to 0 after each write, so the heartbeat is
            ' written on every tenth chunk.
            If nStatusBarTextCount >= 10 Then
                nStatusBarTextCount = 0
                g_Set_Ini("down", sUserName & "_state", Timer, Directory.GetDirectoryRoot(Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")
            End If

            System.Threading.Thread.Sleep(1)
            System.Windows.Forms.Application.DoEvents()

            nStatusBarTextCount = nStatusBarTextCount + 1

L3:
        Loop
L1:
        stream2.Close()
        response2.Close()

        FileClose(intT)
        System.Windows.Forms.Application.DoEvents()


        g_Set_Ini("down", sUserName & "_state", Timer, Directory.GetDirectoryRoot(Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")


        ' Success is flagged only when the loop was not cancelled. bDone is then set in both
        ' cases.
        If bDone = True Then
        Else
            User_Download_OK_Check = True
        End If

        bDone = True

        Exit Function
' Reached when bDone was already set or the local file was already complete. It records
' Err.Description and closes the file number.
L2:
        User_Download_ErrStr = Err.Description
L4:
        FileClose(intT)
        System.Windows.Forms.Application.DoEvents()

        bDone = True

    End Function

    ''' <summary>
    ''' Follows a download that is being written to strDestination without reading the network
    ''' itself. It polls the file length and the down.ini heartbeat every 500 ms to drive the shared
    ''' progress. When the heartbeat stops changing between polls, it removes this file's credited
    ''' bytes and hands the work to Download.
    ''' </summary>
    Function Virtual_Download(ByRef strUrl As String, ByRef strDestination As String, ByVal UserName As String) As Boolean
        Dim arrBuff As Byte()
        Dim TmpBuff As Byte()
        Dim DownBuff() As Byte

        Dim fTimeStamp As Single
        Dim sngSpeed As Single
        Dim sngTimeLeft As Double

        Dim nFileLen As Long
        Dim nStatusBarTextCount As Short


        Dim tSize As Long
        Dim ftSize As Long

        Dim nTmpLength As Long

        Dim ntmp_CurSize As Single
        Dim ntmp_RuningSize As Long

        Dim sCurSize As String

        arrBuff = New Byte(BUFFERSIZE - 1) {}
        TmpBuff = New Byte(BUFFERSIZE - 1) {}
        DownBuff = New Byte(BUFFERSIZE) {}

        Dim szFileName As String
        ' Takes the text after the last backslash. With no backslash, InStrRev returns 0 and the
        ' whole string is kept.
        szFileName = Right(strDestination, strDestination.Length - InStrRev(strDestination, "\"))

        ' Unlike Download, a failed request is swallowed here and nTmpLength stays 0.
        Try
            Dim request As System.Net.HttpWebRequest = _
                       System.Net.HttpWebRequest.Create(strUrl)
            Dim response As System.Net.HttpWebResponse = _
                     request.GetResponse()
            nTmpLength = response.ContentLength

            If bDone = True Then GoTo L2
            response.Close()
        Catch
        End Try

        ' Same complete/partial handling as Download, except that an oversized local file is left
        ' untouched.
        If g_Exist_File(strDestination) = True Then
            nFileLen = FileLen(strDestination)
            Application.DoEvents()

            cur_SiteFileSize = nTmpLength

            If CInt(nTmpLength) = nFileLen Then
                User_Download_OK_Check = True
                User_FileDown_CurSize = User_FileDown_CurSize + nFileLen
                If Int(User_FileDown_CurSize / User_FileDown_TotSize * 100) > 99 Then
                    User_Download_Per = 100
                Else
                    User_Download_Per = Int(User_FileDown_CurSize / User_FileDown_TotSize * 100)
                End If

                If User_Download_Per > 100 Then
                    User_Download_Per = 100
                End If

                If User_Download_Per < 0 Then
                    User_Download_Per = 0
                End If

                frmDownTmp.lbl_Per.Text = User_Download_Per & "%"
                frmDownTmp.Pic_PicPrg.Width = Int(434 * User_Download_Per / 100)
                frmDownTmp.lbl_Downsize.Text = formatSize(User_FileDown_CurSize) & " / " & formatSize(User_FileDown_TotSize)
                GoTo L2
            ElseIf CInt(nTmpLength) > nFileLen Then
                User_FileDown_CurSize = User_FileDown_CurSize + nFileLen
                frmDownTmp.lbl_Per.Text = CInt(User_FileDown_CurSize / User_FileDown_TotSize * 100) & "%"
            End If
        End If

        nStatusBarTextCount = 1

        If lStartTime = -1 Then lStartTime = Timer
        If ltmpTime = -1 Then ltmpTime = Timer
        If ltmpTime > Timer Then
            lSkipTime = lSkipTime + (86400 + Timer - ltmpTime)
        Else
            lSkipTime = lSkipTime + (Timer - ltmpTime)
        End If

        ' Measures growth since nFileLen was read. If there is none, it waits one second and
        ' measures again; still no growth means no writer is active, and it gives up via L2. Going
        ' from 20000 to 27000 bytes credits 7000, leaving tSize at 27000.
        ftSize = FileLen(strDestination) - nFileLen
        tSize = nFileLen + ftSize

        If ftSize > 0 Then
            User_FileDown_CurSize = User_FileDown_CurSize + ftSize
        Else
            System.Threading.Thread.Sleep(1000)
            ftSize = FileLen(strDestination) - nFileLen

            tSize = nFileLen + ftSize

            If ftSize > 0 Then
                User_FileDown_CurSize = User_FileDown_CurSize + ftSize
            Else
                GoTo L2
            End If
        End If

        Try

            ' Monitoring ends once the local file reaches the server length. L3 sits inside the
            ' loop, so a pause restarts the poll from the command check.
            Do While FileLen(strDestination) < nTmpLength
L3:
                Dim szCmd As String
                szCmd = g_read_Ini("command", "cmd", Directory.GetDirectoryRoot(Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")
                ' 일시정지 메뉴에서 선택됨
                If szCmd = "cancel" Then
                    bDone = True
                End If

                ' Reads the heartbeat by the UserName parameter, while Download writes it under
                ' sUserName, so the two must match. An empty value counts as 0.
                sCurSize = g_read_Ini("down", UserName & "_state", Directory.GetDirectoryRoot(Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")
                If sCurSize = "" Then
                    ntmp_CurSize = 0
                Else
                    ntmp_CurSize = sCurSize
                End If
                ' An unchanged heartbeat since the previous poll means the writer stopped. The
                ' tSize bytes credited so far are subtracted because Download credits the existing
                ' file again itself. ntmp_RuningSize starts at 0, so the first poll only triggers
                ' this on an empty or zero heartbeat.
                If ntmp_CurSize = ntmp_RuningSize Then
                    User_FileDown_CurSize = User_FileDown_CurSize - tSize
                    g_Set_Ini("down", sUserName & "_file", szFileName, Directory.GetDirectoryRoot(Directory.GetCurrentDirectory) + "lg_swupdate\update\down.ini")
                    Download(strUrl, strDestination)
                    Exit Function
                Else
                    ntmp_RuningSize = ntmp_CurSize
                    If bDone = True Then GoTo L1
                    If User_Process_Pause = True Then
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(10)
                        GoTo L3
                    End If

                    ' Bytes written since the last poll are added to tSize, intKReceived and
                    ' User_FileDown_CurSize.
                    ftSize = FileLen(strDestination) - tSize

                    Application.DoEvents()

                    tSize = tSize + ftSize
                    intKReceived = intKReceived + ftSize
                    User_FileDown_CurSize = User_FileDown_CurSize + ftSize
                    If Int(User_FileDown_CurSize / User_FileDown_TotSize * 100) > 99 Then
                        User_Download_Per = 100
                    Else
                        User_Download_Per = Int(User_FileDown_CurSize / User_FileDown_TotSize * 100)
                    End If

                    If User_Download_Per > 100 Then
                        User_Download_Per = 100
                    End If

                    If User_Download_Per < 0 Then
                        User_Download_Per = 0
                    End If

                    frmDownTmp.lbl_Per.Text = User_Download_Per & "%"
                    Application.DoEvents()

                    '================ 좌측 Remain Time Code
                    fTimeStamp = Timer

                    If lStartTime > Timer Then
                        ' Here 1 is added after dividing, so the speed is at least 1 for the
                        ' time-left division. 70000 bytes over 10 s gives 7001.
                        sngSpeed = intKReceived / (86400 + fTimeStamp - lStartTime - lSkipTime) + 1
                    Else
                        sngSpeed = intKReceived / (fTimeStamp - lStartTime - lSkipTime) + 1
                    End If
                    ltmpTime = Timer

                    sngTimeLeft = CInt(CSng((User_FileDown_TotSize - User_FileDown_CurSize) / sngSpeed))

                    frmDownTmp.lbl_RemainTime.Text = FormatTime(CInt(sngTimeLeft)) & " " & frmDownTmp.lbl_Remain.Text

                    Application.DoEvents()
                    '================
                    frmDownTmp.lbl_Downsize.Text = formatSize(User_FileDown_CurSize) & " / " & formatSize(User_FileDown_TotSize)
                    frmDownTmp.Pic_PicPrg.Width = Int(434 * User_Download_Per / 100)

                    Application.DoEvents()

                    If User_FileDown_CurSize >= User_FileDown_TotSize Then
                        frmDownTmp.lbl_Downsize.Text = formatSize(User_FileDown_TotSize) & " / " & formatSize(User_FileDown_TotSize)
                        frmDownTmp.Pic_PicPrg.Width = 434
                        Application.DoEvents()
                    End If

                    ' The half-second sleep sets the polling interval against which heartbeat
                    ' changes are judged.
                    System.Threading.Thread.Sleep(500)
                    System.Windows.Forms.Application.DoEvents()

                    nStatusBarTextCount = nStatusBarTextCount + 1
                End If
            Loop
' Any exception inside the loop ends monitoring and is treated like completion unless bDone is
' set.
L1:
        Catch excp As Exception
            Call Err.Clear()
        End Try

        System.Windows.Forms.Application.DoEvents()


        If bDone = True Then
        Else
            User_Download_OK_Check = True
        End If

        bDone = True
        Exit Function
' Reached when the file was already complete or stopped growing. It records Err.Description and
' sets bDone.
L2:
        User_Download_ErrStr = Err.Description
        bDone = True
    End Function

    ''' <summary>
    ''' Non-resumable download. Any existing file is deleted, one GET is made and the body is
    ''' written in 7000-byte chunks. It returns False only through the error handler. A body with no
    ''' positive Content-Length, such as an unknown length of -1, writes no file but still returns
    ''' True.
    ''' </summary>
    Function DownLoad_HTTP(ByVal strUrl As String, ByVal strDestination As String) As Boolean
        Dim arrBuff As Byte()
        Dim TmpBuff As Byte()
        Dim DownBuff() As Byte

        arrBuff = New Byte(BUFFERSIZE - 1) {}
        TmpBuff = New Byte(BUFFERSIZE - 1) {}
        DownBuff = New Byte(BUFFERSIZE) {}

        DownLoad_HTTP = True

        On Error GoTo L

        If g_Exist_File(strDestination) = True Then
            File.SetAttributes(strDestination, FileAttributes.Normal)
            File.Delete(strDestination)
        End If

        Dim intT As Short
        Dim intR As Integer

        Dim request As System.Net.HttpWebRequest = _
                System.Net.HttpWebRequest.Create(strUrl)
        Dim response As System.Net.HttpWebResponse = _
                request.GetResponse()

        If (response.ContentLength > 0) Then

            intT = FreeFile()
            FileOpen(intT, strDestination, OpenMode.Binary, OpenAccess.Write)
            Dim stream As IO.Stream = response.GetResponseStream

            Application.DoEvents()
            intR = stream.Read(arrBuff, 0, BUFFERSIZE)
            Do While intR > 0
                If arrBuff.Length <> intR Then
                    ReDim Preserve TmpBuff(intR - 1)
                    Array.Copy(arrBuff, 0, TmpBuff, 0, intR)
                    FilePut(intT, TmpBuff)
                    Application.DoEvents()
                Else
                    FilePut(intT, arrBuff)
                    Application.DoEvents()
                End If
                arrBuff = New Byte(BUFFERSIZE - 1) {}
                intR = stream.Read(arrBuff, 0, BUFFERSIZE)
                Application.DoEvents()
            Loop

            stream.Close()
            FileClose(intT)
        End If

        response.Close()
        Application.DoEvents()

        Exit Function
L:
        User_Download_ErrStr = Err.Description
        DownLoad_HTTP = False
        ' response is Nothing when GetResponse itself failed.
        If response IsNot Nothing Then response.Close()

        FileClose(intT)
        Application.DoEvents()
    End Function

    ''' <summary>
    ''' Bands use 1000-based limits but divide by powers of 1024. 1500 bytes shows as "1.46 KB" and
    ''' 5,000,000 shows as "4.77 MB". A negative size matches no case and returns "".
    ''' </summary>
    Private Function formatSize(ByVal fileSize As Long) As String
        Dim strSize As Double = fileSize
        Dim result As String = ""
        Select Case strSize
            Case 0 To 999
                result = Format(fileSize, "") & " bytes"
            Case 1000 To 1024000 - 1
                result = Format(fileSize / 1024, "##0.00") & " KB"
            Case 1024000 To 1024000000 - 1
                result = Format(fileSize / 1048576, "##0.00") & " MB"
            Case Is > 1024000000
                result = Format(fileSize / 1073741824, "##0.00") & " GB"
        End Select
        Return result
    End Function

    Private Function FormatTime(ByVal sglTime As Integer) As String
        If User_Lang = "Korean" Then
            ' Cases are tested in order, so exactly 60 shows as "60 초" and 3600 falls in the
            ' minutes band. Beyond that, 3700 gives Int(3700/3600) = 1 hour and (3700/60) Mod 60 ≈
            ' 1.67, formatted as 2 minutes.
            Select Case Math.Abs(sglTime)
                Case 0 To 60
                    'Seconds
                    FormatTime = Format(Math.Abs(sglTime), "0") & " 초"
                Case 60 To 3600
                    'Minutes and seconds
                    FormatTime = Format(Int(Math.Abs(sglTime) / 60), "#0") & "분 " & Format(Math.Abs(sglTime) Mod 60, "0") & "초"
                Case Else
                    'Hours and minutes
                    FormatTime = Format(Int(Math.Abs(sglTime) / 3600), "#0") & "시간 " & Format((Math.Abs(sglTime) / 60) Mod 60, "0") & "분"
            End Select
        Else
            ' Same bands and arithmetic as the Korean branch. 60 gives "60 Seconds", 3600 gives
            ' "60 Minutes 0 Seconds" and 3700 gives "1 Hours 2 Minutes". The sign is dropped by
            ' Math.Abs.
            Select Case Math.Abs(sglTime)
                Case 0 To 60
                    'Seconds
                    FormatTime = Format(Math.Abs(sglTime), "0") & " Seconds"
                Case 60 To 3600
                    'Minutes and seconds
                    FormatTime = Format(Int(Math.Abs(sglTime) / 60), "#0") & " Minutes " & Format(Math.Abs(sglTime) Mod 60, "0") & " Seconds"
                Case Else
                    'Hours and minutes
                    FormatTime = Format(Int(Math.Abs(sglTime) / 3600), "#0") & " Hours " & Format((Math.Abs(sglTime) / 60) Mod 60, "0") & " Minutes"
            End Select
        End If
    End Function

    'find_Front / False : find string after (\)
    Public Function find_Data(ByVal What As String, Optional ByVal find_Gubun As String = "\", Optional ByVal find_Front As Boolean = False) As String
        ' Scans backwards for the last occurrence of find_Gubun. For "C:\a\b.txt" the match is at
        ' position 5, found at j = 6, which returns "b.txt", or "C:\a" when find_Front is True.
        ' The lower bound Len(find_Gubun) + 1 keeps the Mid start position at 1 or more.
        If InStr(What, find_Gubun) = 0 Then find_Data = What : Exit Function

        Dim j As Integer
        For j = Len(What) To Len(find_Gubun) + 1 Step -1
            If Mid(What, j - Len(find_Gubun), Len(find_Gubun)) = find_Gubun Then
                find_Data = IIf(find_Front, Left(What, j - Len(find_Gubun) - 2 + 1), Mid(What, j))
                Exit Function
            End If
        Next j
        find_Data = What
    End Function

    ''' <summary>
    ''' Makes up to four attempts to fetch check.dat under site_TmpName, waiting about one second
    ''' (101 × 10 ms with DoEvents) after each failure. The outcome is left in the shared i_Connect.
    ''' </summary>
    Public Sub Update_Site_ConCheck()
        Dim count As Integer
        Dim j As Integer, k As Integer

        Dim strPortNum As String

        On Error GoTo L

        strPortNum = ""

        ' Reset first so that a check where every attempt fails never leaves an earlier True in
        ' place.
        i_Connect = False
        For k = 0 To 3
            If g_Find_URLFile(Trim(site_TmpName) & "/drvdata/check.dat") Then
                i_Connect = True
                Exit For
            Else
                i_Connect = False
            End If

            If i_Connect = False Then
                For count = 0 To 100
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(10)
                Next
            End If
        Next
        Exit Sub
L:
        Call Err.Clear()
    End Sub

    ''' <summary>
    ''' Overwrites ip_TmpName and site_TmpName with the "ipname" and "sitename" values from section
    ''' "userinfo".
    ''' </summary>
    Public Sub Get_Site_IpName()
        ip_TmpName = g_read_Ini("userinfo", "ipname", "")
        Application.DoEvents()
        site_TmpName = g_read_Ini("userinfo", "sitename", "")
        Application.DoEvents()
    End Sub

End Module

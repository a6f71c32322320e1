Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Threading.Thread

Module modFileSystemWatcher

    ''' <summary>
    ''' This single watcher is shared by the module. StartWatcher attaches onChanged each time it
    ''' runs.
    ''' </summary>
    Dim watcher As New FileSystemWatcher
    Public thisWinShow, isDownloading As Boolean

    ''' <summary>
    ''' Watches only user_event.ini in DataPath_User for last-write changes. onChanged then runs on
    ''' a thread-pool thread, not the UI thread. If autoupdate.exe is already running at start,
    ''' Get_Opt_Msg is called with the key opt4_msg1.
    ''' </summary>
    Public Sub StartWatcher()
        watcher.Path = DataPath_User
        watcher.NotifyFilter = IO.NotifyFilters.LastWrite
        watcher.Filter = "user_event.ini"
        AddHandler watcher.Changed, AddressOf onChanged
        watcher.EnableRaisingEvents = True

        If g_Find_ProcessName("autoupdate.exe") = True Then
            Get_Opt_Msg("opt4_msg1")
        End If

    End Sub

    ''' <summary>
    ''' Re-reads the EVENT section on every write. A single save can raise Changed more than once,
    ''' and each run just reads the same values again. Only "TRUE", in any case, sets a flag; any
    ''' other text, including an empty value, clears it.
    ''' </summary>
    Private Sub onChanged(ByVal source As Object, ByVal e As FileSystemEventArgs)
        Dim strread As String

        strread = g_read_Ini_User("EVENT", "windowshow", DataPath_User & "user_event.ini")
        If strread.ToUpper = "TRUE" Then
            thisWinShow = True
        Else
            thisWinShow = False
        End If

        strread = g_read_Ini_User("EVENT", "Downloading", DataPath_User & "user_event.ini")
        If strread.ToUpper = "TRUE" Then
            ' Download_per is read only while Downloading is TRUE. A value that is not a whole
            ' number makes TryParse store 0 in User_Download_Per.
            Long.TryParse(g_read_Ini_User("EVENT", "Download_per", DataPath_User & "user_event.ini").ToString, User_Download_Per)
            isDownloading = True

        Else
            isDownloading = False
        End If

    End Sub

    ''' <summary>
    ''' For each top-level file in DataPath_User (subfolders are not walked), this runs takeown /f
    ''' and then, only if takeown exits with 0, runs icacls to grant sUserName full control (":f").
    ''' One Process object is reused, so the Hidden window style set before takeown also applies to
    ''' icacls. The inner Try lets one failing file not stop the rest. The outer Try covers a
    ''' missing or unreadable folder.
    ''' </summary>
    Public Sub fileRightChange()
        Try
            Dim mFile() As String = Directory.GetFiles(DataPath_User)
            Dim newProc As New System.Diagnostics.Process()
            Dim i As Integer

            For i = 0 To mFile.Length - 1
                Try
                    newProc.StartInfo.FileName = Environment.SystemDirectory & "\takeown.exe"
                    newProc.StartInfo.Arguments = "/f """ & mFile(i) & """"
                    newProc.StartInfo.WindowStyle = Diagnostics.ProcessWindowStyle.Hidden
                    newProc.Start()
                    newProc.WaitForExit()
                    If newProc.ExitCode = 0 Then
                        newProc.StartInfo.FileName = Environment.SystemDirectory & "\icacls.exe"
                        newProc.StartInfo.Arguments = """" & mFile(i) & """ /grant """ & sUserName & ":f"""
                        newProc.Start()
                        newProc.WaitForExit()
                    End If
                Catch ex As Exception
                End Try
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Single-file form of the same takeown-then-icacls sequence. The grant is skipped when takeown
    ''' returns a non-zero exit code, and any exception is swallowed.
    ''' </summary>
    Public Sub ChangeFileRight(ByVal sFileName As String)
        Dim newProc As New System.Diagnostics.Process()

        Try
            newProc.StartInfo.FileName = Environment.SystemDirectory & "\takeown.exe"
            newProc.StartInfo.Arguments = "/f """ & sFileName & """"
            newProc.StartInfo.WindowStyle = Diagnostics.ProcessWindowStyle.Hidden
            newProc.Start()
            newProc.WaitForExit()
            If newProc.ExitCode = 0 Then
                newProc.StartInfo.FileName = Environment.SystemDirectory & "\icacls.exe"
                newProc.StartInfo.Arguments = """" & sFileName & """ /grant """ & sUserName & ":f"""
                newProc.Start()
                newProc.WaitForExit()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same ownership-then-grant loop, applied to the top-level files of Inst_Path_User instead of
    ''' DataPath_User.
    ''' </summary>
    Public Sub orgfileRightChange()
        Try
            Dim mFile() As String = Directory.GetFiles(Inst_Path_User)
            Dim newProc As New System.Diagnostics.Process()
            Dim i As Integer

            For i = 0 To mFile.Length - 1
                Try
                    newProc.StartInfo.FileName = Environment.SystemDirectory & "\takeown.exe"
                    newProc.StartInfo.Arguments = "/f """ & mFile(i) & """"
                    newProc.StartInfo.WindowStyle = Diagnostics.ProcessWindowStyle.Hidden
                    newProc.Start()
                    newProc.WaitForExit()
                    If newProc.ExitCode = 0 Then
                        newProc.StartInfo.FileName = Environment.SystemDirectory & "\icacls.exe"
                        newProc.StartInfo.Arguments = """" & mFile(i) & """ /grant """ & sUserName & ":f"""
                        newProc.Start()
                        newProc.WaitForExit()
                    End If
                Catch ex As Exception
                End Try
            Next

        Catch ex As Exception
        End Try
    End Sub

    '가상화 파일 삭제: sPath 는 VirtualStore 폴더 (virtual_path)
    Public Sub Delete_file(ByVal sPath As String)
        DeleteVirtual()
    End Sub

    'virtual stroe에 생성된 giljabi 폴더를 삭제한다.
    Public Sub DeleteVirtual()
        Dim vPath, vgiljabi As String

        ' If LOCALAPPDATA is not set, Environ returns "". The paths then begin at "\virtualstore\"
        ' on the current drive.
        vPath = Environ("LOCALAPPDATA")
        'C:\Users\"user_name"\AppData\Local\VirtualStore\Program Files\lg_swupdate 
        vgiljabi = vPath & "\virtualstore\"

        If Directory.Exists(vgiljabi & "Program files\lg_swupdate") Then
            Try
                Directory.Delete(vgiljabi & "Program files\lg_swupdate", True)
            Catch ex As Exception
            End Try
        End If

        If Directory.Exists(vgiljabi & "Program files (x86)\lg_swupdate") Then
            Try
                Directory.Delete(vgiljabi & "Program files (x86)\lg_swupdate", True)
            Catch ex As Exception
            End Try
        End If

        If Directory.Exists(vgiljabi & "Programdata\lg_swupdate") Then
            Try
                Directory.Delete(vgiljabi & "Programdata\lg_swupdate", True)
            Catch ex As Exception
            End Try
        End If

        If File.Exists(vgiljabi & "windows\lgcenter.ini") Then
            Try
                ' The attributes are reset to Normal first because File.Delete fails on a
                ' read-only file.
                File.SetAttributes(vgiljabi & "windows\lgcenter.ini", FileAttributes.Normal)
                File.Delete(vgiljabi & "windows\lgcenter.ini")
            Catch ex As Exception
            End Try
        End If
    End Sub

End Module

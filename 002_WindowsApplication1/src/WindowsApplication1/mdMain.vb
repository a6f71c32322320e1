' Runs as a background monitor that keeps writing the machine's network state into a per-user INI
' file, and exits once none of three named executables is running in its session. Main ends at
' once if another copy already runs in this session. It then builds the INI path from the
' logged-on user name and loops. Each pass reads [userinfo] current, writes [userinfo] internet
' from the OS availability flag and, when a URL was given on the command line, checks that URL
' with an HTTP request to set [userinfo] network. g_Set_Ini and g_read_Ini wrap the kernel32
' profile-string calls used for every INI access.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Environment

Namespace WindowsApplication1
Module mdMain

    ''' <summary>
    ''' ANSI entry point; it creates the file, section or key as needed when writing.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" _
                                                       (ByVal lpApplicationName As String, _
                                                        ByVal lpKeyName As String, _
                                                        ByVal lpString As String, _
                                                        ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' ANSI entry point; it copies at most nSize characters into the builder and falls back to
    ''' lpDefault when the key is absent.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" _
                                                       (ByVal lpApplicationName As String, _
                                                        ByVal lpKeyName As String, _
                                                        ByVal lpDefault As String, _
                                                        ByVal lpReturnedString As System.Text.StringBuilder, _
                                                        ByVal nSize As Integer, _
                                                        ByVal lpFileName As String) As Integer

   
    Sub main()
        Dim isInternet As Boolean
        Dim isNet As Boolean = False

        ' A second copy in the same session ends immediately, so only one monitor writes to the
        ' user's INI file.
        If g_PrevInstance() Then End

        ' The whole trimmed command line is used as the URL to probe; when it is empty, any
        ' available network counts as connected.
        Dim Parameters As String = Trim(Command())
        Dim nPass, nWait As Integer
        Dim ini_file, user_name As String
        Dim net_Res As Net.HttpWebResponse
        Dim net_Req As Net.HttpWebRequest
        Dim read_current As String
        user_name = gGetUserName()
        ini_file = My.Application.Info.DirectoryPath & "\"
        ini_file = ini_file & "user\" & user_name & "\user_setting.ini"

        ' The loop has no exit condition of its own; the process stops only through the End in the
        ' process check below.
        Do

            ' Both flags are reset on each pass, so a probe that throws leaves isNet False when
            ' the catch block records it.
            isInternet = False
            isNet = False
            read_current = g_read_Ini("userinfo", "current", ini_file)
            ' While the INI says a download is in progress, the internet flag is refreshed more
            ' often: once up front, once after the probe, then seven times 300 ms apart, about 2.9
            ' seconds per pass including the trailing sleep.
            If UCase(read_current) = UCase("downloading") Then
                ' The Boolean becomes the text True or False because Value is a String under
                ' Option Strict Off.
                g_Set_Ini("userinfo", "internet", My.Computer.Network.IsAvailable, ini_file)
                Application.DoEvents()
                System.Threading.Thread.Sleep(200)
                Try
                    If My.Computer.Network.IsAvailable Then
                        If Parameters <> "" Then
                            net_Req = CType(Net.WebRequest.Create(Parameters), Net.HttpWebRequest)
                            ' GetResponse throws a WebException for HTTP error statuses and
                            ' unreachable hosts, which lands in the catch with isNet still False.
                            net_Res = CType(net_Req.GetResponse, Net.HttpWebResponse)
                            If net_Res.StatusCode = Net.HttpStatusCode.OK Then
                                isNet = True
                            Else
                                isNet = False
                            End If

                            ' Closing the response releases the connection before the next probe a
                            ' few seconds later.
                            net_Res.Close()

                        Else
                            isNet = True
                        End If
                    Else

                        isNet = False

                    End If
                    g_Set_Ini("userinfo", "internet", My.Computer.Network.IsAvailable, ini_file)
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(200)
                    ' network holds the probe result plus the VB Timer seconds since midnight,
                    ' e.g. True-36125.5, so the stored text changes on every write.
                    g_Set_Ini("userinfo", "network", CStr(isNet) & "-" & Timer.ToString, ini_file)
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(200)
                    For nPass = 0 To 6
                        g_Set_Ini("userinfo", "internet", My.Computer.Network.IsAvailable, ini_file)
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(300)
                    Next
                Catch ex As Exception
                    Err.Clear()
                    g_Set_Ini("userinfo", "network", CStr(isNet) & "-" & Timer.ToString, ini_file)
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(200)
                    For nPass = 0 To 6
                        g_Set_Ini("userinfo", "internet", My.Computer.Network.IsAvailable, ini_file)
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(300)
                    Next
                End Try
            Else
                ' Idle path: one availability check, one probe, then eight 200 ms waits, about 2
                ' seconds per pass with the trailing sleep.
                Try
                    isInternet = My.Computer.Network.IsAvailable
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(200)
                    g_Set_Ini("userinfo", "internet", isInternet, ini_file)
                    If isInternet Then

                        If Parameters <> "" Then
                            net_Req = CType(Net.WebRequest.Create(Parameters), Net.HttpWebRequest)
                            net_Res = CType(net_Req.GetResponse, Net.HttpWebResponse)
                            If net_Res.StatusCode = Net.HttpStatusCode.OK Then
                                isNet = True
                            Else
                                isNet = False
                            End If

                            net_Res.Close()

                        Else
                            isNet = True
                        End If
                    Else
                        isNet = False
                    End If

                    g_Set_Ini("userinfo", "network", CStr(isNet) & "-" & Timer.ToString, ini_file)

                    For nWait = 0 To 7
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(200)
                    Next
                Catch ex As Exception
                    Err.Clear()
                    g_Set_Ini("userinfo", "network", CStr(isNet) & "-" & Timer.ToString, ini_file)
                    For nWait = 0 To 7
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(200)
                    Next
                End Try

            End If

            ' Ends the program when none of the three named executables runs in this session; any
            ' one of them keeps the monitor alive.
            If Not g_Find_ProcessName("giljabi.exe") Then
                If Not g_Find_ProcessName("gilautouc.exe") Then
                    If Not g_Find_ProcessName("autoupdate.exe") Then
                        End
                    End If
                End If
            End If
            Application.DoEvents()
            System.Threading.Thread.Sleep(200)

        Loop


    End Sub

    ''' <summary>
    ''' Errors are swallowed and the API's return value is ignored, so a failed write is silent.
    ''' </summary>
    Sub g_Set_Ini(ByVal Section As String, ByVal Key As String, ByVal Value As String, Optional ByVal sFile As String = "")
        Try
            WritePrivateProfileString(Section, Key, Value, sFile)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the trimmed value, or an empty string when the key or file is missing or the call
    ''' throws; the 4096-character buffer includes the terminating null.
    ''' </summary>
    Public Function g_read_Ini(ByVal Section As String, ByVal Key As String, Optional ByVal sFile As String = "") As String

        Dim temp As New System.Text.StringBuilder(4096)

        Try
            GetPrivateProfileString(Section, Key, "", temp, 4096, sFile)
            g_read_Ini = Trim(temp.ToString)

        Catch ex As Exception
            g_read_Ini = ""
        End Try

    End Function
End Module
End Namespace

' Gathers operating-system, language and directory facts for the rest of the program, and can also
' reboot the machine. g_Get_OSVersion calls g_Get_OSMainVersion to classify the platform from
' Environment.OSVersion. It then refines that result with the full OS name or a registry edition
' string, plus the digit from getOSServicePack, producing tags such as "W7-PRO-SP1". The language
' functions map a culture's primary language id to four-hex-digit code strings, and
' g_Get_UserSelectedLanguage writes its results into the public fields User_Lang_ID and
' User_Def_Lang_ID. WMI queries against Win32_OperatingSystem supply the manufacturer and Windows
' directory and carry out the reboot.
Imports Microsoft.Win32
Imports System.Globalization
Imports System.Management
Module modOS
    ''' <summary>
    ''' Module-level public state shared with other modules; within this module only User_Lang_ID
    ''' and User_Def_Lang_ID are ever written, both by g_Get_UserSelectedLanguage.
    ''' </summary>
    Public Win_Sys64dir As String
    Public Win_Dir As String
    Public Win_Dir_V As String
    Public Win_Sysdir As String
    Public User_Def_Lang_ID As String
    Public User_Lang As String
    Public User_Lang_ID As String
    Public User_Os As String
    Public User_Type As String
    Public User_Ver As String
    Public User_LastDate As String
    Public User_Giljabi_Model As String
    Public User_Giljabi_SubModel As String
    Public User_Giljabi_Subsys As String
    Public User_Giljabi_Ver As String
    Public User_Get_Option As String
    Public User_Get_Option_Date As String
    Public User_Get_Option_Time As String
    Public User_Get_Option_Opt As String
    Public User_Current_Ing As String
    Public User_Later_Frm As String
    Public User_Update_Reboot As Boolean
    Public User_Process_Current As String
    Public User_Install_Total_Count As Short
    Public Declined_ClickCheck As Boolean
    Public User_Total_Install_Answer As Short
    Public User_Process_Pause As Boolean
    Public User_Msg_Click As String
    Public Total_Download_Cancel As Boolean
    Public First_User_Process_Current As String
    Public User_Download_ErrStr As String
    Public User_Download_OK_Check As Boolean
    Public User_Temp_Dir As String
    Public User_Priority_Run_Check As Boolean
    Public win_lang As String


    ''' <summary>
    ''' Returns only the third space-separated word of the service-pack text, or "0" when that word
    ''' does not exist, so callers receive a digit string rather than the full phrase.
    ''' </summary>
    Function getOSServicePack() As String
        Dim sParts() As String
        Dim osInfo As OperatingSystem = Environment.OSVersion

        ' Just in case there is no service pack installed
        Try
            ' For "Service Pack 5" this gives the parts "Service", "Pack" and "5", so index 2 is
            ' "5". An empty service-pack string yields fewer than three parts, and indexing it
            ' then throws.
            sParts = Split(osInfo.ServicePack, " ", -1, CompareMethod.Text)

            ' We might get the string "Service Pack 5", but the userInterface
            ' just wants the digit.
            getOSServicePack = sParts(2)
        Catch ex As Exception
            ' The numeric 0 is converted to the string "0" by the String return type;
            ' g_Get_OSVersion treats "0" the same as an empty result and appends "-SP0".
            getOSServicePack = 0
        End Try
    End Function
    ''' <summary>
    ''' Returns the same descriptive name that g_Get_OSVersion searches for "Windows XP Home
    ''' Edition".
    ''' </summary>
    Function getOSFullName() As String
        Dim os = My.Computer.Info.OSFullName()
        Return os
    End Function


    ''' <summary>
    ''' Builds a short OS tag of the form family, optional edition suffix, then "-SP" plus the
    ''' service-pack digit. The family comes from g_Get_OSMainVersion's platform string, and each
    ''' Select branch adds the edition and service-pack parts.
    ''' </summary>
    Public Function g_Get_OSVersion() As String
        Dim intMajor As Short
        Dim intMinor As Short
        Dim current_os, current_os_full As String
        Dim current_os_tmp As String
        Dim sp_info As String
        current_os = ""

        current_os_full = ""
        sp_info = ""
        current_os_tmp = ""

        ' Default result, returned unchanged whenever the platform string matches no case below,
        ' for example "Windows 95", "Windows 2000"-era Win32S strings, or the empty string left
        ' after a failure in g_Get_OSMainVersion.
        g_Get_OSVersion = "XP"

        ' current_os_tmp starts as "" and is passed ByRef, so it stays "" if g_Get_OSMainVersion
        ' assigns nothing, such as for NT major versions other than 5 or 6.
        g_Get_OSMainVersion(intMajor, intMinor, current_os_tmp)
        Select Case current_os_tmp
            Case "Windows ME"
                g_Get_OSVersion = "ME"
            Case "Windows 98SE"
                g_Get_OSVersion = "98"
            Case "Windows 98"
                g_Get_OSVersion = "98"
            Case "Windows 2000"
                g_Get_OSVersion = "2K"
            Case "Windows XP"

                current_os_full = My.Computer.Info.OSFullName
                sp_info = getOSServicePack()
                ' Binary comparison is case-sensitive, so only that exact capitalization selects
                ' XP-HOME; any other full name becomes XP-PRO.
                If InStr(1, current_os_full, "Windows XP Home Edition", CompareMethod.Binary) > 0 Then
                    g_Get_OSVersion = "XP-HOME"
                Else
                    g_Get_OSVersion = "XP-PRO"
                End If
                ' Both an empty string and "0" from getOSServicePack produce "-SP0", so every XP
                ' tag ends in an explicit service-pack suffix, e.g. "XP-PRO-SP3" or "XP-HOME-SP0".
                If sp_info <> "" And Not sp_info = "0" Then
                    g_Get_OSVersion = g_Get_OSVersion & "-SP" & sp_info
                Else
                    g_Get_OSVersion = g_Get_OSVersion & "-SP0"
                End If


            Case "Windows XP64"

                current_os_full = My.Computer.Info.OSFullName
                sp_info = getOSServicePack()
                ' Same Home-versus-Pro split as the 32-bit XP branch, but it looks for the 64-bit
                ' wording in the full name and appends "64" to the tag.
                If InStr(1, current_os_full, "Windows XP Home 64 Edition", CompareMethod.Binary) > 0 Then
                    g_Get_OSVersion = "XP-HOME64"
                Else
                    g_Get_OSVersion = "XP-PRO64"
                End If
                If sp_info <> "" And Not sp_info = "0" Then
                    g_Get_OSVersion = g_Get_OSVersion & "-SP" & sp_info
                Else
                    g_Get_OSVersion = g_Get_OSVersion & "-SP0"
                End If
            Case "Windows VS"
                current_os = "VS"


                g_Get_OSVersion = current_os
                ' The edition check is a case-insensitive substring search, and the first matching
                ' test wins. "Enter" matches any edition text containing that fragment. If nothing
                ' matches, the tag stays the bare "VS" before the service-pack suffix, e.g.
                ' "VS-SP0".
                Dim edition As String = g_Get_RegValue(HKEY_LOCAL_MACHINE, "Software\Microsoft\Windows NT\CurrentVersion\", _
                              "EditionID", RegistryValueKind.String)
                If InStr(1, UCase(edition), UCase("Business"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-BUS"
                ElseIf InStr(1, UCase(edition), UCase("Enter"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-ENT"
                ElseIf InStr(1, UCase(edition), UCase("HomePremium"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-HOMP"
                ElseIf InStr(1, UCase(edition), UCase("Ultimate"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-ULT"
                ElseIf InStr(1, UCase(edition), UCase("HomeBasic"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-HOMB"
                ElseIf InStr(1, UCase(edition), UCase("Starter"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-STA"
                End If
                sp_info = getOSServicePack()
                If sp_info <> "" And Not sp_info = "0" Then
                    g_Get_OSVersion = g_Get_OSVersion & "-SP" & sp_info
                Else
                    g_Get_OSVersion = g_Get_OSVersion & "-SP0"
                End If
            Case "Windows VS64"
                current_os = "VS"


                g_Get_OSVersion = current_os
                ' The 64-bit branch reads ProductName rather than EditionID, so its patterns use
                ' spaced words such as "Home Premium" that appear in product-name text. Every
                ' edition suffix here ends in "64".
                Dim edition As String = g_Get_RegValue(HKEY_LOCAL_MACHINE, "Software\Microsoft\Windows NT\CurrentVersion\", _
                              "ProductName", RegistryValueKind.String)
                If InStr(1, UCase(edition), UCase("Business"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-BUS64"
                ElseIf InStr(1, UCase(edition), UCase("Enter"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-ENT64"
                ElseIf InStr(1, UCase(edition), UCase("Home Premium"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-HOMP64"
                ElseIf InStr(1, UCase(edition), UCase("Ultimate"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-ULT64"
                ElseIf InStr(1, UCase(edition), UCase("Home Basic"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-HOMB64"
                ElseIf InStr(1, UCase(edition), UCase("Starter"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-STA64"
                End If
                sp_info = getOSServicePack()
                If sp_info <> "" And Not sp_info = "0" Then
                    g_Get_OSVersion = g_Get_OSVersion & "-SP" & sp_info
                Else
                    g_Get_OSVersion = g_Get_OSVersion & "-SP0"
                End If

            ' Example: EditionID "Professional" and service-pack text "Service Pack 1" give "W7"
            ' then "W7-PRO" then "W7-PRO-SP1".
            Case "Windows 7"


                current_os = "W7"


                g_Get_OSVersion = current_os
                Dim edition As String = g_Get_RegValue(HKEY_LOCAL_MACHINE, "Software\Microsoft\Windows NT\CurrentVersion\", _
                                              "EditionID", RegistryValueKind.String)
                ' Professional is tested first, so an edition string containing both
                ' "Professional" and a later pattern resolves to "-PRO".
                If InStr(1, UCase(edition), UCase("Professional"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-PRO"
                ElseIf InStr(1, UCase(edition), UCase("Enter"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-ENT"
                ElseIf InStr(1, UCase(edition), UCase("HomePremium"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-HOMP"
                ElseIf InStr(1, UCase(edition), UCase("Ultimate"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-ULT"
                ElseIf InStr(1, UCase(edition), UCase("HomeBasic"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-HOMB"
                ElseIf InStr(1, UCase(edition), UCase("Starter"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-STA"
                End If
                sp_info = getOSServicePack()
                If sp_info <> "" And Not sp_info = "0" Then
                    g_Get_OSVersion = g_Get_OSVersion & "-SP" & sp_info
                Else
                    g_Get_OSVersion = g_Get_OSVersion & "-SP0"
                End If
            Case "Windows 764"


                current_os = "W7"


                g_Get_OSVersion = current_os
                ' Like the 64-bit VS branch, this reads ProductName and matches the spaced edition
                ' names, producing tags such as "W7-HOMP64-SP1".
                Dim edition As String = g_Get_RegValue(HKEY_LOCAL_MACHINE, "Software\Microsoft\Windows NT\CurrentVersion\", _
                                             "ProductName", RegistryValueKind.String)
                If InStr(1, UCase(edition), UCase("Professional"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-PRO64"
                ElseIf InStr(1, UCase(edition), UCase("Enter"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-ENT64"
                ElseIf InStr(1, UCase(edition), UCase("Home Premium"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-HOMP64"
                ElseIf InStr(1, UCase(edition), UCase("Ultimate"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-ULT64"
                ElseIf InStr(1, UCase(edition), UCase("Home Basic"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-HOMB64"
                ElseIf InStr(1, UCase(edition), UCase("Starter"), CompareMethod.Text) > 0 Then
                    g_Get_OSVersion = current_os & "-STA64"
                End If
                sp_info = getOSServicePack()
                If sp_info <> "" And Not sp_info = "0" Then
                    g_Get_OSVersion = g_Get_OSVersion & "-SP" & sp_info
                Else
                    g_Get_OSVersion = g_Get_OSVersion & "-SP0"
                End If
        End Select

    End Function
    ''' <summary>
    ''' Fills the ByRef outputs with the raw major and minor version numbers and a platform label
    ''' that g_Get_OSVersion switches on. Any exception resets the label to "", which
    ''' g_Get_OSVersion then reports as its default "XP".
    ''' </summary>
    Public Sub g_Get_OSMainVersion(ByRef intMajor As Short, ByRef intMinor As Short, ByRef strPlatform As String)
        ' obtains core OS information
        Dim oInfo As OperatingSystem = Environment.OSVersion

        Try

            intMajor = oInfo.Version.Major
            intMinor = oInfo.Version.Minor

            Select Case oInfo.Platform
                Case PlatformID.Win32S
                    ' For Win32S the label is built from the numbers themselves, e.g. major 3 and
                    ' minor 1 give "Windows 3.1", which g_Get_OSVersion does not recognize.
                    strPlatform = "Windows " & intMajor & "." & intMinor
                Case PlatformID.Win32Windows
                    ' On the Win32Windows platform, minor 10 gives "Windows 98", minor 90 gives
                    ' "Windows ME", and every other minor value gives "Windows 95".
                    If intMinor = 10 Then
                        strPlatform = "Windows 98"
                    ElseIf intMinor = 90 Then
                        strPlatform = "Windows ME"
                    Else
                        strPlatform = "Windows 95"
                    End If
                Case PlatformID.Win32NT
                    ' Get the OS, we're only looking for certain
                    ' ones so there may be some missing from
                    ' the select case
                    Select Case intMajor
                        ' Minor 0 means 2000 and minor 1 means XP; any minor of 2 or more is
                        ' labelled "Windows XP64".
                        Case 5

                            If intMinor = 0 Then
                                strPlatform = "Windows 2000"
                            ElseIf intMinor = 1 Then
                                strPlatform = "Windows XP"
                            ElseIf intMinor >= 2 Then
                                strPlatform = "Windows XP64"
                            End If

                        Case 6
                            Select Case intMinor
                                Case 0
                                    ' A non-empty result from wow64.Win_SysWOWdir selects the
                                    ' 64-bit label; an empty string selects the 32-bit one.
                                    If wow64.Win_SysWOWdir() <> "" Then
                                        strPlatform = "Windows VS64"
                                    Else
                                        strPlatform = "Windows VS"
                                    End If
                                Case 1
                                    If wow64.Win_SysWOWdir() <> "" Then
                                        strPlatform = "Windows 764"
                                    Else
                                        strPlatform = "Windows 7"
                                    End If
                                ' Any other minor under major 6 falls back to the 32-bit "Windows
                                ' VS" label without checking wow64.
                                Case Else
                                    strPlatform = "Windows VS"
                            End Select

                    End Select
            End Select

        Catch oErr As Exception
            ' Clearing the label ensures a failure never leaves a partially built platform string
            ' for the caller.
            strPlatform = ""
        End Try
    End Sub

    ''' <summary>
    ''' Reads the LCID of the default keyboard input language. This value can differ from the UI
    ''' culture used by g_Get_UserSelectedLanguage and Get_Language_Change.
    ''' </summary>
    Public Function g_Get_UserDefLCID() As Integer
        Dim curCultureInfo As Globalization.CultureInfo
        curCultureInfo = InputLanguage.DefaultInputLanguage.Culture
        g_Get_UserDefLCID = curCultureInfo.LCID
    End Function


    ''' <summary>
    ''' Maps the default input language to a four-hex-digit code. For most recognized primary ids
    ''' the code is simply that id in hex, e.g. 13 gives "000D" and 31 gives "001F". Primary ids 4
    ''' and 22 use the full LCID in hex instead.
    ''' </summary>
    Public Function g_Get_SystemLanguage() As String
        Dim curCultureInfo As Globalization.CultureInfo = InputLanguage.DefaultInputLanguage.Culture
        Dim s_language As String = ""
        Dim G_lcid As Long
        Dim lngLanguage As Long
        G_lcid = curCultureInfo.LCID
        ' The classification key is the primary language id computed by modLcidCp.PrimaryLangId
        ' from the full LCID.
        lngLanguage = modLcidCp.PrimaryLangId(G_lcid)
        Select Case lngLanguage
            ' Only ids 1 to 31 are examined. Anything outside that range, and any id in range that
            ' has no case of its own (e.g. 2 or 3), falls back to "0009".
            Case 1 To 31
                Select Case lngLanguage
                    Case 1
                        s_language = "0001"
                    Case 13
                        s_language = "000D"
                    Case 25
                        s_language = "0019"
                    Case 18
                        s_language = "0012"
                    Case 9
                        s_language = "0009"
                    Case 22
                        ' 2070 in hex is 0x816, hence "0816"; every other LCID with this primary
                        ' id maps to "0416".
                        If G_lcid = 2070 Then
                            s_language = "0816"
                        Else
                            s_language = "0416"
                        End If
                    Case 10
                        s_language = "000A"
                    Case 4
                        ' Each listed LCID is written as its own hex value, e.g. 2052 is 0x804
                        ' giving "0804" and 5124 is 0x1404 giving "1404". Unlisted LCIDs share the
                        ' "0804" code.
                        Select Case G_lcid
                            Case 2052
                                s_language = "0804"
                            Case 1028
                                s_language = "0404"
                            Case 3076
                                s_language = "0C04"
                            Case 4100
                                s_language = "1004"
                            Case 5124
                                s_language = "1404"
                            Case Else
                                s_language = "0804"
                        End Select
                    Case 5
                        s_language = "0005"
                    Case 8
                        s_language = "0008"


                    Case 14
                        s_language = "000E"
                    Case 21
                        s_language = "0015"
                    Case 12
                        s_language = "000C"
                    Case 31
                        s_language = "001F"
                    Case 6
                        s_language = "0006"
                    Case 11
                        s_language = "000B"
                    Case 7
                        s_language = "0007"

                    Case 16
                        s_language = "0010"
                    Case 20
                        s_language = "0014"
                    Case 29
                        s_language = "001D"
                    Case Else
                        s_language = "0009"
                End Select

            Case Else
                s_language = "0009"

        End Select

        g_Get_SystemLanguage = s_language
    End Function

    ''' <summary>
    ''' Returns "Korean" only when the UI culture's primary id is 18, and "English" for everything
    ''' else. As a side effect it sets User_Lang_ID from the UI culture and User_Def_Lang_ID from
    ''' the input language. The User_Lang_ID table mirrors the one in g_Get_SystemLanguage, so the
    ''' two must be changed together.
    ''' </summary>
    Public Function g_Get_UserSelectedLanguage() As String
        Dim s_lang As String
        Dim s_language As String = ""
        Dim UC_lcid As Long
        Dim lngLanguage As Long
        ' Uses the application's UI culture rather than the default input language, so
        ' User_Lang_ID and User_Def_Lang_ID can differ on the same machine.
        UC_lcid = My.Application.UICulture.LCID
        lngLanguage = modLcidCp.PrimaryLangId(UC_lcid)
        Select Case lngLanguage
            Case 1 To 31
                Select Case lngLanguage
                    Case 1
                        s_lang = "English"
                        User_Lang_ID = "0001"
                    Case 13
                        s_lang = "English"
                        User_Lang_ID = "000D"
                    Case 25
                        s_lang = "English"
                        User_Lang_ID = "0019"
                    Case 18
                        s_lang = "Korean"
                        User_Lang_ID = "0012"
                    Case 9
                        s_lang = "English"
                        User_Lang_ID = "0009"
                    Case 22
                        s_lang = "English"
                        If UC_lcid = 2070 Then
                            User_Lang_ID = "0816"
                        Else
                            User_Lang_ID = "0416"
                        End If
                    Case 10
                        s_lang = "English"
                        User_Lang_ID = "000A"
                    Case 4
                        s_lang = "English"
                        Select Case UC_lcid
                            Case 2052
                                User_Lang_ID = "0804"
                            Case 1028
                                User_Lang_ID = "0404"
                            Case 3076
                                User_Lang_ID = "0C04"
                            Case 4100
                                User_Lang_ID = "1004"
                            Case 5124
                                User_Lang_ID = "1404"
                            Case Else
                                User_Lang_ID = "0804"
                        End Select

                    Case 5
                        s_lang = "English"
                        User_Lang_ID = "0005"
                    Case 8
                        s_lang = "English"
                        User_Lang_ID = "0008"


                    Case 14
                        s_lang = "English"
                        User_Lang_ID = "000E"
                    Case 21
                        s_lang = "English"
                        User_Lang_ID = "0015"
                    Case 12
                        s_lang = "English"
                        User_Lang_ID = "000C"
                    Case 31
                        s_lang = "English"
                        User_Lang_ID = "001F"
                    Case 6
                        s_lang = "English"
                        User_Lang_ID = "0006"
                    Case 11
                        s_lang = "English"
                        User_Lang_ID = "000B"
                    Case 7
                        s_lang = "English"
                        User_Lang_ID = "0007"

                    Case 16
                        s_lang = "English"
                        User_Lang_ID = "0010"
                    Case 20
                        s_lang = "English"
                        User_Lang_ID = "0014"
                    Case 29
                        s_lang = "English"
                        User_Lang_ID = "001D"
                    Case Else
                        s_lang = "English"
                        User_Lang_ID = "0009"
                End Select

            ' Out-of-range ids fall back to "English" with code "0009", matching
            ' g_Get_SystemLanguage's fallback.
            Case Else
                s_lang = "English"
                User_Lang_ID = "0009"

        End Select

        ' User_Def_Lang_ID is refreshed on every call, so callers that need both codes only have
        ' to call this function.
        User_Def_Lang_ID = g_Get_SystemLanguage()
        g_Get_UserSelectedLanguage = s_lang
    End Function

    ''' <summary>
    ''' Queries WMI for Win32_OperatingSystem and returns its manufacturer property, or "" when the
    ''' query yields no instances.
    ''' </summary>
    Function getManufacturer() As String
        Dim Manuf As ManagementObject
        Dim WindowsSearch As New System.Management. _
            ManagementObjectSearcher("SELECT * FROM Win32_OperatingSystem")
        Dim man As String = ""

        ' The loop overwrites man on each pass, so with several instances the last one's value is
        ' returned.
        For Each Manuf In WindowsSearch.Get
            man = Manuf("manufacturer").ToString

        Next

        getManufacturer = man
    End Function
    Function g_Get_WindowsDir() As String
        Dim winOS As ManagementObject
        Dim WindowsSearch As New System.Management. _
            ManagementObjectSearcher("SELECT * FROM Win32_OperatingSystem")
        Dim winDir As String = ""
        For Each winOS In WindowsSearch.Get
            ' Trim removes surrounding spaces from the WMI windowsdirectory value before it is
            ' returned; as in getManufacturer, the last instance wins.
            winDir = Trim(winOS("windowsdirectory").ToString)
        Next
        g_Get_WindowsDir = winDir
    End Function

    ''' <summary>
    ''' Returns the Program Files path as reported by My.Computer.FileSystem.SpecialDirectories.
    ''' </summary>
    Function g_Get_ProgramDir() As String
        Dim progdir As String
        progdir = My.Computer.FileSystem.SpecialDirectories.ProgramFiles
        g_Get_ProgramDir = progdir
    End Function
    ''' <summary>
    ''' Returns the system directory path given by Environment.SystemDirectory.
    ''' </summary>
    Function g_Get_SystemDir() As String
        Dim sysdir As String
        sysdir = Environment.SystemDirectory
        g_Get_SystemDir = sysdir
    End Function

    ''' <summary>
    ''' Returns lowercase "korean" when the UI culture LCID is 1042, and "english" for any other
    ''' LCID.
    ''' </summary>
    Public Function Get_Language_Change() As String
        Dim s_tmp As String
        If CStr(My.Application.UICulture.LCID) = "1042" Then
            s_tmp = "Korean"
        Else
            s_tmp = "English"
        End If

        Get_Language_Change = LCase(s_tmp)
    End Function
    ''' <summary>
    ''' Asks WMI to reboot the local machine. The function returns True as soon as the Reboot method
    ''' has been invoked on the first operating-system instance, and False when the query returns no
    ''' instances. The value InvokeMethod returns is not examined.
    ''' </summary>
    Public Function g_RebootSystem() As Boolean
        ' A zero-length argument array, because the Reboot method takes no parameters.
        Dim strArgs(-1) As String
        Dim objConnOptions As New ConnectionOptions
        ' Impersonation together with enabled privileges lets the WMI call use the caller's token
        ' privileges, which the Reboot method relies on.
        objConnOptions.Impersonation = ImpersonationLevel.Impersonate
        objConnOptions.EnablePrivileges = True
        Dim objMgmtScope As New ManagementScope("\\localhost\root\cimv2", objConnOptions)
        Dim objMgmtOvrOptions As New ManagementOperationObserver
        Dim objOQuery As New ObjectQuery("SELECT * FROM Win32_OperatingSystem")
        Dim objQSearch As New ManagementObjectSearcher(objMgmtScope, objOQuery)
        Dim objOCollection As ManagementObjectCollection = objQSearch.Get
        Dim objOS As ManagementObject

        For Each objOS In objOCollection
            ' Only the first instance is rebooted; Exit For stops the loop immediately after the
            ' call.
            objOS.InvokeMethod("Reboot", strArgs)
            g_RebootSystem = True
            Exit For
        Next

    End Function
End Module

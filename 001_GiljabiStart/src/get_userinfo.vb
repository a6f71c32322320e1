' Collects user and machine facts into shared globals: the model identifiers from driver.xml, a
' machine type letter, a tablet flag, the OS version string and the user option. Get_User_Type
' drives the chain. It fills Win_Version from g_Get_OSMainVersion before check_systemtype reads it
' to set tablet_system, and then combines that flag with the hwtype entry of lg_up.ini.
' Get_UserOption copies opt into opt_tmp while opt_tmp is still empty.
Imports System.Management
Imports System.Reflection
Module get_userinfo
    ''' <summary>
    ''' Native entry points in the devinst and pnpdetect libraries, bound by name when first called.
    ''' </summary>
    Declare Function Is_Notebook Lib "devinst" () As Integer
    Public User_Pri_Get_Check As Boolean
    ''' <summary>
    ''' Written only by check_systemtype, which resets it to False on each call before probing.
    ''' </summary>
    Public tablet_system As Boolean
    ''' <summary>
    ''' Set by Get_User_Type, and matched by check_systemtype against exact version strings.
    ''' </summary>
    Public Win_Version As String
    Declare Function PnpCardDetect Lib "pnpdetect" (ByVal par As String) As Integer

    '----------------------------------------------------------------------------------------------
    '수정 / 삭제 / 추가 / 2009-03-29 / 윈도우 OS 에 따른 모델 구분 방법 변경
    '----------------------------------------------------------------------------------------------
    Public Function Get_User_Giljabi_Model() As String
        ' Reads MODEL, SUBMODEL and SUBSYSNO from driver.xml into shared globals and returns the
        ' model. The path is joined directly, so Inst_Path_V_User must end with a separator.
        Dim Xml As New clsXML
        Xml.OpenXML(Inst_Path_V_User & "driver.xml", clsXML.OpenXMLDoc.oxFile)
        User_Giljabi_Model = Xml.ReadNode("//MODEL")
        User_Giljabi_SubModel = Xml.ReadNode("//SUBMODEL")
        User_Giljabi_Subsys = Xml.ReadNode("//SUBSYSNO")
        Get_User_Giljabi_Model = User_Giljabi_Model
        Xml = Nothing
    End Function

    '----------------------------------------------------------------------------------------------
    '버전 정보 반환
    '----------------------------------------------------------------------------------------------
    Public Function Get_User_Giljabi_Ver() As String
        ' Fixed value; no file or registry is consulted.
        Get_User_Giljabi_Ver = "1.0"
    End Function

    '----------------------------------------------------------------------------------------------
    '수정 / 삭제 / 추가 / 2009-03-29 / 윈도우 OS 에 따른 모델 구분 방법 변경
    '----------------------------------------------------------------------------------------------
    Public Function Get_User_Type() As String
        Dim MajVer As Short
        Dim MinVer As Short
        Dim sVersion As String
        Dim ConfigPath As String
        Dim User_Hw_Type As String
        sVersion = ""
        ' Any runtime error below jumps to dir_not_make, which returns N instead of the default D.
        On Error GoTo dir_not_make
        Get_User_Type = "D"
        g_Get_OSMainVersion(MajVer, MinVer, sVersion) '2010.04.07
        Win_Version = sVersion '2010.07.07
        check_systemtype()
        ConfigPath = Win_Dir & "\lg_up.ini"
        User_Hw_Type = Trim(g_read_Ini("SysInfo", "hwtype", ConfigPath))
        ' An hwtype of n or T, in any case, means a portable type, and the tablet flag then picks
        ' T over N. Any other value, including a missing entry, gives D. For example, hwtype=t
        ' with tablet_system False returns N.
        If UCase(User_Hw_Type) = UCase("n") Or UCase(User_Hw_Type) = UCase("T") Then
            If tablet_system = True Then
                Return "T"
            Else
                Return "N"
            End If
        Else
            Return "D"
        End If
dir_not_make:
        Get_User_Type = "N"
    End Function

    Public Sub check_systemtype()
        tablet_system = False
        Dim i As Integer
        Dim PathConfig As String
        Dim User_hwid As String
        Dim PathConfig_virtual As String
        Dim u_sect As String
        ' Only the listed exact strings are probed. Any other Win_Version leaves tablet_system
        ' False.
        Select Case Win_Version
            Case "Windows XP", "Windows XP64"
                Dim val As Long
                ' On XP the flag comes from GetSystemMetrics with SM_TABLETPC, where any nonzero
                ' result counts as tablet.
                val = iconstray.GetSystemMetrics(SM_TABLETPC)
                If val = 0 Then
                    tablet_system = False
                Else
                    tablet_system = True
                End If
            ' Later versions search lg_up.ini in Win_Dir, then the copy under virtual_path. In
            ' each file they scan the unknown section and then the HIDCLASS section for keys
            ' hwid0, hwid1 and so on.
            Case "Windows VS", "Windows VS64", "Windows 7", "Windows 764"
                User_hwid = ""
                PathConfig = Win_Dir & "\lg_up.ini"
                If g_Exist_File(PathConfig) = True Then
                    u_sect = "unknown"
                    i = 0
                    ' Stops at the first blank entry or after hwid99. A matching ID jumps straight
                    ' to unknown_out, so no later section or file is read.
                    Do
                        User_hwid = g_read_Ini(u_sect, "hwid" & i, PathConfig)
                        If UCase(Trim(User_hwid)) = UCase("ACPI\LTS0001") Then
                            tablet_system = True
                            GoTo unknown_out
                        ElseIf UCase(Trim(User_hwid)) = "" Then
                            Exit Do
                        End If
                        i = i + 1
                    Loop While i <= 99
                    User_hwid = ""
                    u_sect = "HIDCLASS"
                    i = 0
                    Do
                        User_hwid = g_read_Ini(u_sect, "hwid" & i, PathConfig)
                        If UCase(Trim(User_hwid)) = UCase("ACPI\LTS0001") Then
                            tablet_system = True
                            GoTo unknown_out
                        ElseIf UCase(Trim(User_hwid)) = "" Then
                            Exit Do
                        End If
                        i = i + 1
                    Loop While i <= 99
                End If
                User_hwid = ""
                ' virtual_path is joined directly, so it must end with a separator.
                PathConfig_virtual = virtual_path & "windows\lg_up.ini"
                If g_Exist_File(PathConfig_virtual) = True Then
                    u_sect = "unknown"
                    i = 0
                    Do
                        User_hwid = g_read_Ini(u_sect, "hwid" & i, PathConfig_virtual)
                        If UCase(Trim(User_hwid)) = UCase("ACPI\LTS0001") Then
                            tablet_system = True
                            GoTo unknown_out
                        ElseIf UCase(Trim(User_hwid)) = "" Then
                            Exit Do
                        End If
                        i = i + 1
                    Loop While i <= 99
                    User_hwid = ""
                    u_sect = "HIDCLASS"
                    i = 0
                    Do
                        User_hwid = g_read_Ini(u_sect, "hwid" & i, PathConfig_virtual)
                        ' In this last scan a hit only exits the loop, which already leads to
                        ' unknown_out.
                        If UCase(Trim(User_hwid)) = UCase("ACPI\LTS0001") Then
                            tablet_system = True
                            Exit Do
                        ElseIf UCase(Trim(User_hwid)) = "" Then
                            Exit Do
                        End If
                        i = i + 1
                    Loop While i <= 99
                End If
        End Select
unknown_out:

    End Sub

    '-----------------------------------------------------------------------------------
    '수정/삭제/추가/2009-04-02/사용자 옵션 가져오기
    '-----------------------------------------------------------------------------------
    Public Function Get_UserOption() As String
        Dim user_op As String
        Dim user_tmp_op As String
        ' Pumps pending window messages before the INI reads.
        Application.DoEvents()
        user_op = g_read_Ini_User("userinfo", "opt", "")
        user_tmp_op = g_read_Ini_User("userinfo", "opt_tmp", "")
        ' opt_tmp is written only while it is empty, so it keeps the first non-empty opt seen. For
        ' example, with opt=A and opt_tmp empty, A is written; a later opt=B leaves opt_tmp at A.
        If user_tmp_op = "" Then
            g_Set_Ini_User("userinfo", "opt_tmp", user_op, "")
        End If
        Get_UserOption = user_op
    End Function


    '-----------------------------------------------------------------------------------
    '수정/삭제/추가/2009-11-17/이미지파일 가져오기
    '-----------------------------------------------------------------------------------
    Public Sub Frm_Image1_Pic(ByRef frmName)
        ' frmName is late-bound, so Image1 is resolved at run time. Errors such as a missing logo
        ' file are ignored, leaving the picture unchanged.
        On Error Resume Next

        ' Only the exact value Korean selects the Korean logo; every other language uses the
        ' English one.
        If User_Lang = "Korean" Then
            frmName.Image1.Picture = System.Drawing.Bitmap.FromFile(Inst_Path & "image\kor\logo.jpg")
        Else
            frmName.Image1.Picture = System.Drawing.Bitmap.FromFile(Inst_Path & "image\eng\logo.jpg")
        End If
    End Sub

End Module

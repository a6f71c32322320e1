' Decides whether a given patch identifier appears to be installed on the machine, based on the
' shared OS tag User_Os. Check_Install_Patch first hands MCE tags to Mce_WinCheck. Only if that
' finds nothing does it search the general update tree itself. Both functions map the OS tag to a
' registry base path. They then enumerate subkeys through native handles on tags containing 64,
' and through the managed RegistryKey API otherwise. Check_Install_Patch also prefers a
' hotfix-list INI on 64 tags. A match is a case-insensitive substring hit on a subkey name, its
' Description value or a list item.
Imports Microsoft
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

Module get_regpatch
    '수정 / 삭제 / 추가 / 2009-02-27 / 패치설치유무 판단
    '-------------------------------------------------------------------------
    Public sHotfixListFile As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\temp\HotfixList.ini"

    ''' <summary>
    ''' Returns True when Reg_key occurs, ignoring case, inside any enumerated subkey name,
    ''' Description value or hotfix-list item. Otherwise it returns False, including when no base
    ''' key can be opened. Reg_key is ByRef but only read.
    ''' </summary>
    Public Function Check_Install_Patch(ByRef Reg_key As String) As Boolean
        Dim return_value As Boolean
        Dim RetValue As String
        Dim bRet As Boolean
        Dim strTMP As String
        Dim regbase As String
        Dim phkResult As Integer
        Dim cRet As Integer
        Dim j As Integer

        strTMP = ""
        regbase = ""
        return_value = False
        j = 0
        '1.mce 비교
        If InStr(1, UCase(User_Os), "MCE", CompareMethod.Text) > 0 AndAlso Mce_WinCheck(Reg_key) = True Then
            return_value = True
        Else
            ' Any tag containing VS- or W7- reads the component servicing package list instead of
            ' the per-service-pack update trees.
            If InStr(UCase(User_Os), UCase("VS-"), CompareMethod.Text) > 0 Or InStr(UCase(User_Os), UCase("W7-"), CompareMethod.Text) > 0 Then
                regbase = "SOFTWARE\Microsoft\Windows\CurrentVersion\Component Based Servicing\Packages"
            Else
                ' Each listed XP or MCE tag maps to the update subtree one service pack above its
                ' own level, e.g. XP-PRO-SP2 reads ...\SP3. Tags not listed leave regbase empty.
                Select Case UCase(User_Os)
                    Case "XP-HOME-SP0", "XP-PRO-SP0", "MCE-HOME-SP0", "MCE-PRO-SP0"
                        regbase = "SOFTWARE\Microsoft\Updates\Windows XP\SP1"
                    Case "XP-HOME-SP1", "XP-PRO-SP1", "MCE-HOME-SP1", "MCE-PRO-SP1"
                        regbase = "SOFTWARE\Microsoft\Updates\Windows XP\SP2"
                    Case "XP-HOME-SP2", "XP-PRO-SP2", "MCE-HOME-SP2", "MCE-PRO-SP2"
                        regbase = "SOFTWARE\Microsoft\Updates\Windows XP\SP3"
                    Case "XP-HOME-SP3", "XP-PRO-SP3", "MCE-HOME-SP3", "MCE-PRO-SP3"
                        regbase = "SOFTWARE\Microsoft\Updates\Windows XP\SP4"
                End Select
            End If
            ' The 64 test is case-sensitive and runs on the raw tag. It chooses the INI and
            ' native-handle path over the managed registry path.
            If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then '64bit
                Dim sHotfixListFileProcess As Process
                ' The helper runs only when the list file is missing. WaitForExit blocks until it
                ' ends, so the File.Exists check that follows sees whatever it wrote.
                If Not File.Exists(sHotfixListFile) Then
                    If File.Exists(Application.StartupPath & "\GetHotfixInfo64.exe") = True Then
                        sHotfixListFileProcess = New Process
                        With sHotfixListFileProcess
                            .StartInfo.FileName = "GethotfixInfo64.exe"
                            .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            .Start()
                            .WaitForExit()
                        End With
                    End If
                End If
                If File.Exists(sHotfixListFile) Then
                    ' The INI holds Count under HOTFIXLIST, with entries Item1 to ItemCount. A
                    ' non-numeric or zero Count gives False without touching the registry.
                    Dim strSize As String = g_read_Ini("HOTFIXLIST", "Count", sHotfixListFile)
                    Dim iSize As Integer
                    If Integer.TryParse(strSize, iSize) Then
                        If iSize > 0 Then
                            Dim c As Integer
                            For c = 1 To iSize
                                strTMP = g_read_Ini("HOTFIXLIST", "Item" & c.ToString(), sHotfixListFile)
                                ' Blank items never match. An empty Reg_key makes InStr return 1,
                                ' so the first non-blank item would match.
                                If Len(Trim(strTMP)) > 0 And InStr(1, strTMP, Reg_key, CompareMethod.Text) > 0 Then
                                    return_value = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Else
                    ' Only reached when the list file is absent. Paths containing \enum\ try
                    ' RegOpenKey first; any other path, or a failed RegOpenKey, goes on to the
                    ' RegOpenKeyEx attempts.
                    If InStr(1, UCase(regbase), UCase("\enum\"), CompareMethod.Text) > 0 Then
                        cRet = RegOpenKey(HKEY_LOCAL_MACHINE, regbase, phkResult)
                        If cRet = ERROR_SUCCESS Then
                        Else
                            GoTo vista_64_patch_64
                        End If
                    Else
vista_64_patch_64:
                        ' Tries KEY_READ6432 first, then KEY_READ6464. If both fail, control jumps
                        ' to the final Return with return_value still False, skipping both
                        ' enumeration and RegCloseKey.
                        cRet = RegOpenKeyEx(HKEY_LOCAL_MACHINE, regbase, 0, KEY_READ6432, phkResult)
                        If cRet = ERROR_SUCCESS Then
                        Else
                            cRet = RegOpenKeyEx(HKEY_LOCAL_MACHINE, regbase, 0, KEY_READ6464, phkResult)
                            If cRet = ERROR_SUCCESS Then '64bit
                            Else
                                GoTo vista_64_patch_32
                            End If
                        End If
                    End If

                    ' Enumerates subkeys by index j from 0. Any status other than success,
                    ' including ERROR_NO_MORE_ITEMS, ends the loop. Each subkey matches either by
                    ' name or by its Description value, which is re-read by full path under
                    ' HKEY_LOCAL_MACHINE.
                    Do While True
                        cRet = g_RegEnumKey(phkResult, j, strTMP)
                        Select Case cRet
                            Case ERROR_SUCCESS
                                If Len(Trim(strTMP)) > 0 And InStr(1, strTMP, Reg_key, CompareMethod.Text) > 0 Then
                                    return_value = True
                                    Exit Do
                                Else
                                    RetValue = g_Get_RegValue(HKEY_LOCAL_MACHINE, regbase & "\" & strTMP & "\", "Description", RegistryValueKind.String)
                                    If Len(Trim(RetValue)) > 0 And InStr(1, RetValue, Reg_key, CompareMethod.Text) > 0 Then
                                        return_value = True
                                        Exit Do
                                    End If
                                End If
                            Case ERROR_NO_MORE_ITEMS
                                Exit Do
                            Case Else
                                Exit Do
                        End Select
                        j = j + 1
                    Loop
                    ' Releases the handle opened above. It is reached both on a match and when
                    ' enumeration is exhausted.
                    cRet = RegCloseKey(phkResult)
                End If
            Else 'XP '32bit
                Dim objSubKey As RegistryKey
                objSubKey = Nothing
                Try
                    ' Open failures are swallowed and leave objSubKey as Nothing.
                    ' g_Get_REGKeyByIndex then decides whether the loop finds any entry.
                    objSubKey = Registry.LocalMachine.OpenSubKey(regbase)
                Catch ex As Exception
                End Try
                Do While True
                    ' Uses the same name-then-Description match as the native loop. A False from
                    ' g_Get_REGKeyByIndex ends the enumeration.
                    bRet = g_Get_REGKeyByIndex(objSubKey, j, strTMP)
                    If bRet = True Then
                        If Len(Trim(strTMP)) > 0 And InStr(1, strTMP, Reg_key, CompareMethod.Text) > 0 Then
                            return_value = True
                            Exit Do
                        Else
                            RetValue = g_Get_RegValue(HKEY_LOCAL_MACHINE, regbase & "\" & strTMP & "\", "Description", RegistryValueKind.String)
                            If Len(Trim(RetValue)) > 0 And InStr(1, RetValue, Reg_key, CompareMethod.Text) > 0 Then
                                return_value = True
                                Exit Do
                            End If
                        End If
                    Else
                        Exit Do
                    End If
                    j = j + 1
                Loop
                If objSubKey IsNot Nothing Then
                    objSubKey.Close()
                End If
            End If
        End If
' Common exit for both the normal flow and the jump taken when no registry view opened.
vista_64_patch_32:
        Return return_value
    End Function

    '수정 / 삭제 / 추가 / 2009-02-27 / 패치설치유무 판단
    '-------------------------------------------------------------------------
    Public Function Mce_WinCheck(ByRef Reg_key As String) As Boolean
        ' Runs the same registry search as Check_Install_Patch, without the hotfix-list INI. For
        ' XP and MCE tags it reads the MCE-specific update subtree. VS- and W7- tags still read
        ' the servicing package list.
        Dim return_value As Boolean
        Dim RetValue As String
        Dim bRet As Boolean
        Dim strTMP As String
        Dim regbase As String
        Dim phkResult As Integer
        Dim i As Integer
        Dim cRet As Integer

        i = 0
        strTMP = ""
        regbase = ""
        return_value = False
        If InStr(UCase(User_Os), UCase("VS-"), CompareMethod.Text) > 0 Or InStr(UCase(User_Os), UCase("W7-"), CompareMethod.Text) > 0 Then
            regbase = "SOFTWARE\Microsoft\Windows\CurrentVersion\Component Based Servicing\Packages"
        Else
            ' Uses the same one-level-up mapping, e.g. MCE-HOME-SP1 reads the SP2 subkey of the
            ' MCE update tree. Unlisted tags leave regbase empty.
            Select Case UCase(User_Os)
                Case "XP-HOME-SP0", "XP-PRO-SP0", "MCE-HOME-SP0", "MCE-PRO-SP0"
                    regbase = "SOFTWARE\Microsoft\Updates\Media Center 2005\SP1"
                Case "XP-HOME-SP1", "XP-PRO-SP1", "MCE-HOME-SP1", "MCE-PRO-SP1"
                    regbase = "SOFTWARE\Microsoft\Updates\Media Center 2005\SP2"
                Case "XP-HOME-SP2", "XP-PRO-SP2", "MCE-HOME-SP2", "MCE-PRO-SP2"
                    regbase = "SOFTWARE\Microsoft\Updates\Media Center 2005\SP3"
                Case "XP-HOME-SP3", "XP-PRO-SP3", "MCE-HOME-SP3", "MCE-PRO-SP3"
                    regbase = "SOFTWARE\Microsoft\Updates\Media Center 2005\SP4"
            End Select
        End If
        If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then '64bit
            If InStr(1, UCase(regbase), UCase("\enum\"), CompareMethod.Text) > 0 Then
                cRet = RegOpenKey(HKEY_LOCAL_MACHINE, regbase, phkResult)
                If cRet = ERROR_SUCCESS Then
                Else
                    GoTo vista_64_patch_64
                End If
            Else
vista_64_patch_64:
                ' If both views fail, the jump lands on the final Return with False.
                cRet = RegOpenKeyEx(HKEY_LOCAL_MACHINE, regbase, 0, KEY_READ6432, phkResult)
                If cRet = ERROR_SUCCESS Then
                Else
                    cRet = RegOpenKeyEx(HKEY_LOCAL_MACHINE, regbase, 0, KEY_READ6464, phkResult)
                    If cRet = ERROR_SUCCESS Then '64bit
                    Else
                        GoTo vista_64_patch_32
                    End If
                End If
            End If
            ' Index i plays the role of j in Check_Install_Patch. The loop stops at the first
            ' match or the first non-success status.
            Do While True
                cRet = g_RegEnumKey(phkResult, i, strTMP)
                Select Case cRet
                    Case ERROR_SUCCESS
                        If Len(Trim(strTMP)) > 0 And InStr(1, strTMP, Reg_key, CompareMethod.Text) > 0 Then
                            return_value = True
                            Exit Do
                        Else
                            RetValue = g_Get_RegValue(HKEY_LOCAL_MACHINE, regbase & "\" & strTMP & "\", "Description", RegistryValueKind.String)
                            If Len(Trim(RetValue)) > 0 And InStr(1, RetValue, Reg_key, CompareMethod.Text) > 0 Then
                                return_value = True
                                Exit Do
                            End If
                        End If
                    Case ERROR_NO_MORE_ITEMS
                        Exit Do
                    Case Else
                        Exit Do
                End Select
                i = i + 1
            Loop
            cRet = RegCloseKey(phkResult)
        Else 'XP '32bit
            Dim objSubKey As RegistryKey
            objSubKey = Nothing
            Try
                ' Tags without 64 use the managed registry, and any exception from OpenSubKey is
                ' discarded.
                objSubKey = Registry.LocalMachine.OpenSubKey(regbase)
            Catch ex As Exception
            End Try
            Do While True
                bRet = g_Get_REGKeyByIndex(objSubKey, i, strTMP)
                If bRet = True Then
                    If Len(Trim(strTMP)) > 0 And InStr(1, strTMP, Reg_key, CompareMethod.Text) > 0 Then
                        return_value = True
                        Exit Do
                    Else
                        RetValue = g_Get_RegValue(HKEY_LOCAL_MACHINE, regbase & "\" & strTMP & "\", "Description", RegistryValueKind.String)
                        If Len(Trim(RetValue)) > 0 And InStr(1, RetValue, Reg_key, CompareMethod.Text) > 0 Then
                            return_value = True
                            Exit Do
                        End If
                    End If
                Else
                    Exit Do
                End If
                i = i + 1
            Loop
            If objSubKey IsNot Nothing Then
                objSubKey.Close()
            End If
        End If
' Label target for the failed-open jump, so the result stays False.
vista_64_patch_32:
        Return return_value
    End Function

End Module

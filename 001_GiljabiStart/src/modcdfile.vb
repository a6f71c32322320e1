''' <summary>
''' Decides whether an update item can be installed from a local setup source (a CD-style folder, an
''' HDD folder or the local update cache). When it can, it fills the public User_CD_* fields with
''' the setup file path, setup type, FIND value, silent flag, silent parameters and detect string
''' for callers to read. Updatexml_DetectId_Check matches a comma-separated detect list against the
''' language-specific driver or software pool XML for the current model and OS. It then lets
''' live_Updatexml_DetectId_Check override that result from a live XML file whose version, compared
''' by live_VerString_Check, is not older than the pool's. User_Cd_FileRun_Check works from a list
''' id: it sets Get_SendPar_Silent first, then tries Updatexml_CDInstall_DownLoad_Check against the
''' INI-configured setup folders, and falls back to the detect check fed by the id's record in
''' up_down_tmp.xml. All results pass through shared module fields, so the values seen afterwards
''' are the ones written by whichever check ran last.
''' </summary>
Module modcdfile

   ''' <summary>
   ''' Base folder tried second when looking for a SETUP path; it is skipped when it equals
   ''' User_FullSetup_Dir ignoring case, because that folder has already been probed.
   ''' </summary>
   Public User_Setup_Dir As String
   ''' <summary>
   ''' Base folder tried first when resolving the relative SETUP path from a pool or live XML entry.
   ''' </summary>
   Public User_FullSetup_Dir As String
   '========================================================================
   Public User_CD_SetupFile As String
   Public User_CD_SetupVer As String
   ''' <summary>
   ''' Receives the detect string of a successful match: the caller's whole parDetect list in the
   ''' detect checks, or the matched item's unescaped DETECT text in
   ''' Updatexml_CDInstall_DownLoad_Check.
   ''' </summary>
   Public User_CD_SetupVds As String
   ''' <summary>
   ''' Trimmed SETUP_TYPE text of the matched entry; a match without a SETUP_TYPE node is rejected,
   ''' so a True result always comes with this set.
   ''' </summary>
   Public User_CD_SetupType As String
   ''' <summary>
   ''' Copied from the FIND attribute of the matched SETUP node.
   ''' </summary>
   Public User_CD_SetupExcep As String

   ''' <summary>
   ''' Copied from the SILENT attribute of the matched SETUP node.
   ''' </summary>
   Public User_CD_SetupSilent As String
   ''' <summary>
   ''' Silent parameters: SILENT_UPPAR when Get_SendPar_Silent is "1", otherwise SILENT_PAR, with
   ''' SILENT_PAR used again whenever the chosen value comes out empty.
   ''' </summary>
   Public User_CD_SetupSilent_Par As String

   ''' <summary>
   ''' Version text from the OS-specific VER node, written only in the parBigo "3" mode of the
   ''' detect checks.
   ''' </summary>
   Public User_CD_Get_Ver As String

   ''' <summary>
   ''' CONDITION attribute of INSTALL_SW; the value "reg" is matched ignoring case and changes how
   ''' the install string is split.
   ''' </summary>
   Public User_CD_Install_con As String
   ''' <summary>
   ''' For "reg" the whole INSTALL_SW text; otherwise the part before the first comma.
   ''' </summary>
   Public User_CD_Install_str As String
   ''' <summary>
   ''' "0" for the "reg" condition; otherwise the comma-joined parts after the first one, e.g.
   ''' "x.exe,1,2" gives "1,2".
   ''' </summary>
   Public User_CD_Install_value As String
   ''' <summary>
   ''' Unescaped INSTALL_SW text kept before splitting, so both halves come from the same string.
   ''' </summary>
   Public Tmp_User_CD_Install_str As String

   ''' <summary>
   ''' Base folder read from the INI file by Updatexml_CDInstall_DownLoad_Check, either the autoplay
   ''' setupdir, the autoplay fullsetupdir or the hdd path, and prefixed to SETUP paths there.
   ''' </summary>
   Public CD_File_Path As String
   Public User_CD_SetupUnZip As String

   Public User_NetUse As String

   ''' <summary>
   ''' "1" makes the setup checks pick SILENT_UPPAR over SILENT_PAR. User_Cd_FileRun_Check sets it
   ''' before calling any of them, so direct callers of the checks see whatever value was left from
   ''' before.
   ''' </summary>
   Public Get_SendPar_Silent As String

#Region "CD로딩 자동셋업 preode = 0 (Detect에 있는지 없는지 찾는 루틴)"

   ''' <summary>
   ''' Returns whether the detect list parDetect finds a usable entry for the current model and OS;
   ''' parStr selects the pool (D for drivers, W delegated to Xpup_File_Find, anything else for
   ''' software). parBigo picks the mode: "2" accepts when the caller's version parVer is not behind
   ''' the entry, "3" only records version and install info, and any other value
   ''' (User_Cd_FileRun_Check passes "1") locates the setup file and fills the User_CD_* fields.
   ''' </summary>
   Public Function Updatexml_DetectId_Check(ByRef parDetect As String, ByRef parStr As String, ByRef parVer As String, ByRef parBigo As String) As Boolean
      Dim XmlDocument As New Xml.XmlDocument
      Dim mXmlElement As Xml.XmlElement
      Dim xbloop2 As Integer

      Dim xNodeList As Xml.XmlNodeList
      Dim xmlNod As Xml.XmlNode
      Dim xmlNod_List As Xml.XmlNode
      Dim xmlNod_ListNew As Xml.XmlNode

      Dim xmlNod_detectchk As Xml.XmlNode
      Dim parDetectList As Object
      Dim parDetectListsingle As Object
      Dim parDetectcnt As Integer
      Dim CD_tmp_Detect As String
      Dim parDetectcntSt As Short

      Dim xmlNod_os As Xml.XmlNode
      Dim xmlNod_Softver As Xml.XmlNode
      Dim xmlNod_Inst_Sw As Xml.XmlNode
      Dim xmlNod_SetupType As Xml.XmlNode
      Dim xmlNod_CDSrc As Xml.XmlNode

      Dim go_detect As Boolean
      Dim CompareResult As Boolean
      Dim pool_Folder As String
      Dim tmp_detectList As String

      Dim CD_File_Path_hdd2_div As String
      Dim CDSrc As String
      Dim SoftwareFile As String
      Dim tmp_ver As String
      Dim String_tmp() As String
      Dim preverok As Boolean

      ' With Resume Next, a missing pool file or a missing attribute (GetNamedItem gives Nothing,
      ' so .Value fails) just moves on to the next statement, leaving the target variable
      ' unchanged instead of aborting the check.
      On Error Resume Next
      Updatexml_DetectId_Check = False

      ' Clears the path and type so a False result never leaves the previous call's setup file
      ' visible here; the other User_CD_* fields are not reset.
      User_CD_SetupFile = ""
      User_CD_SetupType = ""
      ' The pool folder follows the user's language choice: Korean selects the kor folder and
      ' every other language selects eng.
      If UCase(modOS.g_Get_UserSelectedLanguage) = UCase("Korean") Then
         pool_Folder = "html\pool\kor"
      Else
         pool_Folder = "html\pool\eng"
      End If

      ' tmp_ver starts at "0" and receives the pool's CD VER attribute when present; it is later
      ' handed to the live check as the version the live file must not fall behind.
      If UCase(parStr) = UCase("D") Then
         XmlDocument.Load(String.Concat(modMain.Inst_Path, pool_Folder, "\", "DRIVERpool.xml"))
         tmp_ver = "0"
         xmlNod_Softver = XmlDocument.SelectSingleNode("/DRIVER_LIST/CD")
         If xmlNod_Softver Is Nothing Then
         Else
            tmp_ver = xmlNod_Softver.Attributes.GetNamedItem("VER").Value
         End If
      ElseIf UCase(parStr) = UCase("W") Then
         ' Type W is answered entirely by Xpup_File_Find and returns at once, so neither the pool
         ' scan nor the live override runs for it.
         If mod_WFind.Xpup_File_Find(parDetect) = True Then
            Updatexml_DetectId_Check = True
         Else
            Updatexml_DetectId_Check = False
         End If
         Exit Function
      Else
         XmlDocument.Load(String.Concat(modMain.Inst_Path, pool_Folder, "\", "softwarepool.xml"))
         tmp_ver = "0"
         xmlNod_Softver = XmlDocument.SelectSingleNode("/SOFTWARE_LIST/CD")
         If xmlNod_Softver Is Nothing Then
         Else
            tmp_ver = xmlNod_Softver.Attributes.GetNamedItem("VER").Value
         End If
      End If

      mXmlElement = XmlDocument.DocumentElement
      ' Every LIST node is visited, but the Exit For after the inner loop means only the first
      ' LIST whose SYSNAME contains the model name is ever examined.
      parDetectList = XmlDocument.SelectNodes("//LIST")
      For Each xmlNod_List In parDetectList
         ' SYSNAME is matched as a case-insensitive substring, so a SYSNAME of "A100,B200" accepts
         ' the model "B200" as well as "A100".
         If InStr(1, UCase(xmlNod_List.Attributes.GetNamedItem("SYSNAME").Value), UCase(User_Giljabi_Model)) > 0 Then
            xNodeList = xmlNod_List.SelectNodes(".//DETECTS/DETECT")
            For Each xmlNod In xNodeList
               ' XML detect text stores doubled backslashes; "C:\\Drv\\x.inf" becomes
               ' "C:\Drv\x.inf" before comparing.
               tmp_detectList = Replace(xmlNod.InnerText, "\\", "\", 1, -1, CompareMethod.Text)

               go_detect = False
               ' The substring test is only a quick filter; the entry counts only if one
               ' comma-separated item of parDetect equals it exactly. With parDetect "ABC,XY" and
               ' a DETECT of "AB", the substring test passes but no item equals "AB", so go_detect
               ' stays False.
               If InStr(1, UCase(parDetect), UCase(tmp_detectList)) > 0 Then
                  parDetectList = Split(parDetect, ",")
                  For parDetectcnt = 0 To UBound(parDetectList)
                     If UCase(parDetectList(parDetectcnt)) = UCase(tmp_detectList) Then
                        go_detect = True
                        Exit For
                     End If
                  Next
               Else
                  go_detect = False
               End If

               If go_detect = True Then
                  ' The DETECT's grandparent is the item element holding DETECTS, so every OS_*
                  ' lookup below is limited to that one item.
                  xmlNod_ListNew = xmlNod.ParentNode.ParentNode

                  ' OS branch order: exactly "2k" (any case), then User_Os containing "W7", then
                  ' "VS", otherwise the XP nodes; "W7", "VS" and "64" are matched
                  ' case-sensitively, and "64" picks the 64-bit variant inside each family.
                  If UCase(User_Os) = UCase("2k") Then
                     xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_2K/SETUP")
                  Else
                     If InStr(1, User_Os, "W7", CompareMethod.Binary) > 0 Then
                        If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                           xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_W764/SETUP")
                        Else
                           xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_W7/SETUP")
                        End If
                     ElseIf InStr(1, User_Os, "VS", CompareMethod.Binary) > 0 Then
                        If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                           xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_VS64/SETUP")
                        Else
                           xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_VS/SETUP")
                        End If
                     Else
                        If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                           xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_XP64/SETUP")
                        Else
                           xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_XP/SETUP")
                        End If
                     End If
                  End If

                  ' No SETUP node for this OS means the item has no installer here; only the
                  ' version-acceptance mode "2" treats that as a pass.
                  If xmlNod_os Is Nothing Then
                     If parBigo = "2" Then '사용자 업데이트 리스트 1일 경우 PASS
                        Updatexml_DetectId_Check = True
                     End If
                  Else
                     If UCase(User_Os) = UCase("2k") Then
                        xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_2K/VER")
                     Else
                        If InStr(1, User_Os, "W7", CompareMethod.Binary) > 0 Then
                           If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                              xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_W764/VER")
                           Else
                              xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_W7/VER")
                           End If
                        ElseIf InStr(1, User_Os, "VS", CompareMethod.Binary) > 0 Then
                           If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                              xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_VS64/VER")
                           Else
                              xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_VS/VER")
                           End If
                        Else
                           If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                              xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_XP64/VER")
                           Else
                              xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_XP/VER")
                           End If
                        End If
                     End If
                     ' An item with a SETUP node but no VER again passes only in mode "2".
                     If xmlNod_Softver Is Nothing Then
                        If parBigo = "2" Then '사용자 업데이트 리스트 1일 경우 PASS
                           Updatexml_DetectId_Check = True
                        End If
                     Else
                        ' Mode "3" gathers information only and never sets the result to True, so
                        ' the return value alone cannot tell a caller that the entry was found.
                        If parBigo = "3" Then

                           User_CD_Get_Ver = Trim(xmlNod_Softver.InnerText)

                           If UCase(User_Os) = UCase("2k") Then
                              xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_2K/INSTALL_SW")
                           Else
                              If InStr(1, User_Os, "W7", CompareMethod.Binary) > 0 Then
                                 If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                    xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_W764/INSTALL_SW")
                                 Else
                                    xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_W7/INSTALL_SW")
                                 End If
                              ElseIf InStr(1, User_Os, "VS", CompareMethod.Binary) > 0 Then
                                 If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                    xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_VS64/INSTALL_SW")
                                 Else
                                    xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_VS/INSTALL_SW")
                                 End If
                              Else
                                 If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                    xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_XP64/INSTALL_SW")
                                 Else
                                    xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_XP/INSTALL_SW")
                                 End If
                              End If
                           End If

                           ' CONDITION decides the split: "reg" keeps the whole text as one
                           ' string, anything else is treated as comma-separated.
                           User_CD_Install_con = xmlNod_Inst_Sw.Attributes.GetNamedItem("CONDITION").Value    'CONDITION REG 레지스트리 file 파일
                           If UCase(User_CD_Install_con) = UCase("reg") Then
                              User_CD_Install_str = Replace(Trim(xmlNod_Inst_Sw.InnerText), "\\", "\", 1, -1, CompareMethod.Text)
                              User_CD_Install_value = "0"
                           Else
                              Tmp_User_CD_Install_str = Replace(Trim(xmlNod_Inst_Sw.InnerText), "\\", "\", 1, -1, CompareMethod.Text)
                              ' Text with no comma leaves User_CD_Install_str and
                              ' User_CD_Install_value as they were. With "C:\App\x.exe,1,2", the
                              ' string becomes "C:\App\x.exe" and the value becomes "1,2".
                              If InStr(1, Tmp_User_CD_Install_str, ",") > 0 Then
                                 String_tmp = Split(Tmp_User_CD_Install_str, ",")
                                 User_CD_Install_str = String_tmp(0)
                                 parDetectListsingle = Split(Tmp_User_CD_Install_str, ",")
                                 User_CD_Install_value = ""
                                 ' Starts at index 1 because index 0 is already the install
                                 ' string; the remaining parts are joined back with commas.
                                 For parDetectcntSt = 1 To UBound(parDetectListsingle)
                                    If User_CD_Install_value = "" Then
                                       User_CD_Install_value = String_tmp(parDetectcntSt)
                                    Else
                                       User_CD_Install_value = User_CD_Install_value & "," & String_tmp(parDetectcntSt)
                                    End If
                                 Next
                              End If
                           End If

                        Else
                           If parBigo = "2" Then '사용자 업데이트 리스트 1일 경우 PASS
                              ' Mode "2" passes when g_Check_VerString on the caller's version and
                              ' the XML VER returns zero or more.
                              If g_Check_VerString(Trim(parVer), Trim(xmlNod_Softver.InnerText)) >= 0 Then
                                 Updatexml_DetectId_Check = True
                              Else
                                 Updatexml_DetectId_Check = False
                              End If
                           Else
                              ' The setup is looked up only when g_Check_VerString on the caller's
                              ' version and the XML VER returns zero or less; any other result
                              ' leaves the function False.
                              If g_Check_VerString(Trim(parVer), Trim(xmlNod_Softver.InnerText)) <= 0 Then
                                 SoftwareFile = Replace(xmlNod_os.InnerText, "\\", "\", 1, -1, CompareMethod.Text)

                                 ' The full setup folder is probed first; a hit there wins even
                                 ' when the same file also exists under User_Setup_Dir.
                                 If g_Exist_File(User_FullSetup_Dir & SoftwareFile) Then
                                    If UCase(User_Os) = UCase("2k") Then
                                       xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_2K/SETUP_TYPE")
                                    Else
                                       If InStr(1, User_Os, "W7", CompareMethod.Binary) > 0 Then
                                          If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                             xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_W764/SETUP_TYPE")
                                          Else
                                             xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_W7/SETUP_TYPE")
                                          End If
                                       ElseIf InStr(1, User_Os, "VS", CompareMethod.Binary) > 0 Then
                                          If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                             xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_VS64/SETUP_TYPE")
                                          Else
                                             xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_VS/SETUP_TYPE")
                                          End If
                                       Else
                                          If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                             xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_XP64/SETUP_TYPE")
                                          Else
                                             xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_XP/SETUP_TYPE")
                                          End If
                                       End If
                                    End If
                                    ' SETUP_TYPE is required; without it the file is found but the
                                    ' check still returns False and no User_CD_* field is written.
                                    If xmlNod_SetupType Is Nothing Then
                                       Updatexml_DetectId_Check = False
                                    Else
                                       ' SetupFile and SetupType are always written when the setup
                                       ' node is found here; the FIND, SILENT and silent-parameter
                                       ' reads that follow keep their previous values when an
                                       ' attribute is missing, because of Resume Next.
                                       User_CD_SetupFile = User_FullSetup_Dir & SoftwareFile
                                       User_CD_SetupType = Trim(xmlNod_SetupType.InnerText)
                                       User_CD_SetupExcep = xmlNod_os.Attributes.GetNamedItem("FIND").Value
                                       User_CD_SetupSilent = xmlNod_os.Attributes.GetNamedItem("SILENT").Value
                                       ' Get_SendPar_Silent "1" selects SILENT_UPPAR, and an empty or
                                       ' missing SILENT_UPPAR falls back to SILENT_PAR.
                                       User_CD_SetupSilent_Par = ""
                                       If Get_SendPar_Silent = "1" Then
                                          User_CD_SetupSilent_Par = xmlNod_os.Attributes.GetNamedItem("SILENT_UPPAR").Value
                                       Else
                                          User_CD_SetupSilent_Par = xmlNod_os.Attributes.GetNamedItem("SILENT_PAR").Value
                                       End If

                                       If User_CD_SetupSilent_Par = "" Then
                                          User_CD_SetupSilent_Par = xmlNod_os.Attributes.GetNamedItem("SILENT_PAR").Value
                                       End If

                                       ' Stores the caller's whole detect list, not just the
                                       ' single item that matched.
                                       User_CD_SetupVds = parDetect
                                       Updatexml_DetectId_Check = True
                                    End If
                                 Else
                                    '임시경로 와 full 경로가 같으면 Return
                                    If UCase(User_Setup_Dir) = UCase(User_FullSetup_Dir) Then
                                       ' Skips the second probe and goes straight to the loop
                                       ' exit, because the same folder has just been tested and
                                       ' failed.
                                       GoTo tmp_exit
                                    End If

                                    ' Second chance under User_Setup_Dir; it fills the same fields
                                    ' as the first probe but with this folder's path.
                                    If g_Exist_File(User_Setup_Dir & SoftwareFile) Then
                                       If UCase(User_Os) = UCase("2k") Then
                                          xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_2K/SETUP_TYPE")
                                       Else
                                          If InStr(1, User_Os, "W7", CompareMethod.Binary) > 0 Then
                                             If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                                xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_W764/SETUP_TYPE")
                                             Else
                                                xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_W7/SETUP_TYPE")
                                             End If
                                          ElseIf InStr(1, User_Os, "VS", CompareMethod.Binary) > 0 Then
                                             If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                                xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_VS64/SETUP_TYPE")
                                             Else
                                                xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_VS/SETUP_TYPE")
                                             End If
                                          Else
                                             If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                                xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_XP64/SETUP_TYPE")
                                             Else
                                                xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_XP/SETUP_TYPE")
                                             End If
                                          End If
                                       End If
                                       If xmlNod_SetupType Is Nothing Then
                                          Updatexml_DetectId_Check = False
                                       Else
                                          User_CD_SetupFile = User_Setup_Dir & SoftwareFile
                                          User_CD_SetupType = Trim(xmlNod_SetupType.InnerText)
                                          User_CD_SetupExcep = xmlNod_os.Attributes.GetNamedItem("FIND").Value
                                          User_CD_SetupSilent = xmlNod_os.Attributes.GetNamedItem("SILENT").Value
                                          If Get_SendPar_Silent = "1" Then
                                             User_CD_SetupSilent_Par = xmlNod_os.Attributes.GetNamedItem("SILENT_UPPAR").Value
                                          Else
                                             User_CD_SetupSilent_Par = xmlNod_os.Attributes.GetNamedItem("SILENT_PAR").Value
                                          End If

                                          If User_CD_SetupSilent_Par = "" Then
                                             User_CD_SetupSilent_Par = xmlNod_os.Attributes.GetNamedItem("SILENT_PAR").Value
                                          End If

                                          User_CD_SetupVds = parDetect
                                          Updatexml_DetectId_Check = True
                                       End If
                                    End If
                                 End If
                              End If
                           End If
                        End If
                     End If
                  End If
tmp_exit:
                  ' The first DETECT that matches ends the item scan, so its outcome decides the
                  ' result even when a later item would also match.
                  Exit For
               Else
                  ' In mode "2", each DETECT that does not match sets True; a later matching
                  ' DETECT can still overwrite that with its own outcome.
                  If parBigo = "2" Then '사용자 업데이트 리스트 1일 경우 PASS
                     Updatexml_DetectId_Check = True
                  End If
               End If
            Next
            ' Leaves the LIST loop after the first model-matching LIST, whatever its outcome.
            Exit For
         Else
            ' In mode "2", a LIST for another model counts as a pass, so an unknown model ends up
            ' True.
            If parBigo = "2" Then '사용자 업데이트 리스트 1일 경우 PASS
               Updatexml_DetectId_Check = True
            End If
         End If
      Next

      ' The live file is consulted after the pool, with the pool's CD version tmp_ver; preverok
      ' reports whether it had a SETUP node for the matched item and OS.
      CompareResult = live_Updatexml_DetectId_Check(parDetect, parStr, parVer, parBigo, tmp_ver, preverok)
      ' The live result replaces the pool result only when the live file contained the entry,
      ' including when that live result is False.
      If preverok = True Then
         Updatexml_DetectId_Check = CompareResult
      End If

      ' Releases the document and node references; Nothing is returned to the caller.
      XmlDocument = Nothing
      mXmlElement = Nothing
      parDetectList = Nothing
      xmlNod_List = Nothing
      xmlNod_detectchk = Nothing
      xmlNod_ListNew = Nothing

      xmlNod_os = Nothing
      xmlNod_Softver = Nothing
      xmlNod_Inst_Sw = Nothing
      xmlNod_SetupType = Nothing
   End Function

   ''' <summary>
   ''' Same matching as Updatexml_DetectId_Check, but against liveDriver/liveSoftware XML files in
   ''' Inst_Path. existNode is set True only when the live file has a SETUP node for the matched
   ''' item and OS, which is the signal for the caller to prefer this result. parPoolVer is the
   ''' pool's CD version; a live file older than it is ignored.
   ''' </summary>
   Function live_Updatexml_DetectId_Check(ByVal parDetect As String, ByVal parStr As String, ByVal parVer As String, ByVal parBigo As String, ByVal parPoolVer As String, ByRef existNode As Boolean) As Boolean
      Dim XmlDocument As New Xml.XmlDocument
      Dim mXmlElement As Xml.XmlElement
      Dim xbloop2 As Integer

      Dim xNodeList As Xml.XmlNodeList
      Dim xmlNod As Xml.XmlNode
      Dim xmlNod_List As Xml.XmlNode
      Dim xmlNod_ListNew As Xml.XmlNode

      Dim xmlNod_detectchk As Xml.XmlNode
      Dim parDetectList As Object
      Dim parDetectListsingle As Object
      Dim parDetectcnt As Integer

      Dim String_tmp() As String

      Dim xmlNod_os As Xml.XmlNode
      Dim xmlNod_Softver As Xml.XmlNode
      Dim xmlNod_Inst_Sw As Xml.XmlNode
      Dim xmlNod_SetupType As Xml.XmlNode
      Dim xmlNod_CDSrc As Xml.XmlNode

      Dim go_detect As Boolean
      Dim tmp_detectList As String

      Dim SoftwareFile As String
      Dim tmp_xmlfile As String
      Dim tmp_xmlmodel As String
      Dim tmp_installmodel As String()
      Dim tmp_model As Boolean

      '-------------------------------------------------------------------------------------------------------------------------------

      tmp_xmlfile = ""
      tmp_xmlmodel = ""
      ' Same Resume Next behaviour as the pool check: missing attributes or nodes leave variables
      ' unchanged and execution continues.
      On Error Resume Next
      live_Updatexml_DetectId_Check = False

      ' existNode starts False so that every early exit below, such as a missing file, wrong model
      ' or older version, leaves the pool result in charge.
      existNode = False
      Select Case UCase(parStr)
         Case "D"
            Dim liveFile As String
            ' The live file is chosen only by whether User_Os contains "64"; the OS family comes
            ' into play later, through the OS_* node names.
            If InStr(1, User_Os, "64") > 0 Then
               liveFile = Inst_Path & "\liveDriver64.xml"
            Else
               liveFile = Inst_Path & "\liveDriver32.xml"
            End If

            ' A missing live file returns False with existNode still False, so the caller keeps
            ' its pool result.
            If IO.File.Exists(liveFile) = True Then
               XmlDocument.Load(liveFile)
               xmlNod_Softver = XmlDocument.SelectSingleNode("/DRIVER_LIST/CD")
               If xmlNod_Softver Is Nothing Then
               Else
                  ' VER is the live file's version and MODEL is an optional comma-separated list
                  ' of models it applies to.
                  tmp_xmlfile = xmlNod_Softver.Attributes.GetNamedItem("VER").Value
                  tmp_xmlmodel = xmlNod_Softver.Attributes.GetNamedItem("MODEL").Value
               End If
            Else
               Exit Function
            End If
         Case "S"
            Dim liveFile As String
            If InStr(1, User_Os, "64") > 0 Then
               liveFile = Inst_Path & "\liveSoftware64.xml"
            Else
               liveFile = Inst_Path & "\liveSoftware32.xml"
            End If

            If IO.File.Exists(liveFile) = True Then
               XmlDocument.Load(liveFile)
               xmlNod_Softver = XmlDocument.SelectSingleNode("/SOFTWARE_LIST/CD")
               If xmlNod_Softver Is Nothing Then
               Else
                  tmp_xmlfile = xmlNod_Softver.Attributes.GetNamedItem("VER").Value
                  tmp_xmlmodel = xmlNod_Softver.Attributes.GetNamedItem("MODEL").Value
               End If
            Else
               Exit Function
            End If
         Case "W'"
            Exit Function
      End Select

      ' An empty MODEL skips both gates below, so the live file then applies to every model
      ' regardless of its version.
      If tmp_xmlmodel <> "" Then
         tmp_installmodel = Split(tmp_xmlmodel, ",")
         tmp_model = False
         For xbloop2 = 0 To UBound(tmp_installmodel)
            ' Unlike the SYSNAME test, MODEL items must equal the model name exactly, ignoring
            ' case.
            If UCase(tmp_installmodel(xbloop2)) = UCase(User_Giljabi_Model) Then
               tmp_model = True
               Exit For
            End If
         Next
         If tmp_model = False Then
            Exit Function
         Else
            ' The live file is used only if its version is not older than the pool's: live "2.1.0"
            ' against pool "2.0.5" gives 1 and the check continues, while "1.9" against "2.0"
            ' gives -1 and it exits.
            If live_VerString_Check(tmp_xmlfile, parPoolVer) >= 0 Then
               '계속실행
            Else
               Exit Function
            End If
         End If
      End If

      '--------------------------------------------------------------------------------------------------------------------------------
      '--------------------------------------------------------------------------------------------------------------------------------

      mXmlElement = XmlDocument.DocumentElement
      parDetectList = XmlDocument.SelectNodes("//LIST")
      For Each xmlNod_List In parDetectList

         ' From here the scan mirrors the pool check: the first LIST whose SYSNAME contains the
         ' model, then the first DETECT that exactly matches an item in parDetect.
         If InStr(1, UCase(xmlNod_List.Attributes.GetNamedItem("SYSNAME").Value), UCase(User_Giljabi_Model)) > 0 Then
            xNodeList = xmlNod_List.SelectNodes(".//DETECTS/DETECT")
            For Each xmlNod In xNodeList
               tmp_detectList = Replace(xmlNod.InnerText, "\\", "\", 1, -1, CompareMethod.Text)

               go_detect = False
               If InStr(1, UCase(parDetect), UCase(tmp_detectList)) > 0 Then
                  parDetectList = Split(parDetect, ",")
                  For parDetectcnt = 0 To UBound(parDetectList)
                     If UCase(parDetectList(parDetectcnt)) = UCase(tmp_detectList) Then
                        go_detect = True
                        Exit For
                     End If
                  Next
               Else
                  go_detect = False
               End If

               If go_detect = True Then
                  xmlNod_ListNew = xmlNod.ParentNode.ParentNode

                  If UCase(User_Os) = UCase("2k") Then
                     xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_2K/SETUP")
                  Else
                     If InStr(1, User_Os, "W7", CompareMethod.Binary) > 0 Then
                        If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                           xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_W764/SETUP")
                        Else
                           xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_W7/SETUP")
                        End If
                     ElseIf InStr(1, User_Os, "VS", CompareMethod.Binary) > 0 Then
                        If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                           xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_VS64/SETUP")
                        Else
                           xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_VS/SETUP")
                        End If
                     Else
                        If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                           xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_XP64/SETUP")
                        Else
                           xmlNod_os = xmlNod_ListNew.SelectSingleNode(".//OS_XP/SETUP")
                        End If
                     End If
                  End If

                  ' Without a SETUP node the live file does not claim the item, so existNode stays
                  ' False and the pool result stands.
                  If xmlNod_os Is Nothing Then
                     If parBigo = "2" Then '사용자 업데이트 리스트 1일 경우 PASS
                        live_Updatexml_DetectId_Check = True
                     End If
                  Else
                     '------------------------------------------
                     User_CD_SetupFile = ""
                     ' The setup fields are cleared once the live file claims the item, so that if
                     ' its version or file checks then fail, the pool's match is not left behind
                     ' in the User_CD_* fields.
                     User_CD_SetupType = ""
                     User_CD_SetupVds = ""
                     User_CD_SetupExcep = ""
                     User_CD_SetupSilent = ""
                     User_CD_SetupSilent_Par = ""

                     ' Set before the version and file checks, so the caller adopts this result
                     ' even when those checks end in False.
                     existNode = True

                     '------------------------------------------

                     If UCase(User_Os) = UCase("2k") Then
                        xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_2K/VER")
                     Else
                        If InStr(1, User_Os, "W7", CompareMethod.Binary) > 0 Then
                           If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                              xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_W764/VER")
                           Else
                              xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_W7/VER")
                           End If
                        ElseIf InStr(1, User_Os, "VS", CompareMethod.Binary) > 0 Then
                           If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                              xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_VS64/VER")
                           Else
                              xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_VS/VER")
                           End If
                        Else
                           If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                              xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_XP64/VER")
                           Else
                              xmlNod_Softver = xmlNod_ListNew.SelectSingleNode(".//OS_XP/VER")
                           End If
                        End If
                     End If
                     If xmlNod_Softver Is Nothing Then
                        If parBigo = "2" Then '사용자 업데이트 리스트 1일 경우 PASS
                           live_Updatexml_DetectId_Check = True
                        End If
                     Else
                        If parBigo = "3" Then

                           ' Mode "3" records the live VER, overriding any version the pool check
                           ' wrote.
                           User_CD_Get_Ver = Trim(xmlNod_Softver.InnerText)

                           If UCase(User_Os) = UCase("2k") Then
                              xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_2K/INSTALL_SW")
                           Else
                              If InStr(1, User_Os, "W7", CompareMethod.Binary) > 0 Then
                                 If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                    xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_W764/INSTALL_SW")
                                 Else
                                    xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_W7/INSTALL_SW")
                                 End If
                              ElseIf InStr(1, User_Os, "VS", CompareMethod.Binary) > 0 Then
                                 If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                    xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_VS64/INSTALL_SW")
                                 Else
                                    xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_VS/INSTALL_SW")
                                 End If
                              Else
                                 If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                    xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_XP64/INSTALL_SW")
                                 Else
                                    xmlNod_Inst_Sw = xmlNod_ListNew.SelectSingleNode(".//OS_XP/INSTALL_SW")
                                 End If
                              End If
                           End If

                           ' Same CONDITION handling as the pool check; "reg" keeps the whole text
                           ' and anything else splits on commas.
                           User_CD_Install_con = xmlNod_Inst_Sw.Attributes.GetNamedItem("CONDITION").Value    'CONDITION REG 레지스트리 file 파일
                           If UCase(User_CD_Install_con) = UCase("reg") Then
                              User_CD_Install_str = Replace(Trim(xmlNod_Inst_Sw.InnerText), "\\", "\", 1, -1, CompareMethod.Text)
                              User_CD_Install_value = "0"
                           Else
                              Tmp_User_CD_Install_str = Replace(Trim(xmlNod_Inst_Sw.InnerText), "\\", "\", 1, -1, CompareMethod.Text)
                              If InStr(1, Tmp_User_CD_Install_str, ",") > 0 Then
                                 String_tmp = Split(Tmp_User_CD_Install_str, ",")
                                 User_CD_Install_str = String_tmp(0)
                                 parDetectListsingle = Split(Tmp_User_CD_Install_str, ",")
                                 ' Rebuilds the value from the parts after the first comma; each
                                 ' part is appended to whatever User_CD_Install_value holds when
                                 ' the loop starts.
                                 For xbloop2 = 1 To UBound(parDetectListsingle)
                                    If User_CD_Install_value = "" Then
                                       User_CD_Install_value = String_tmp(xbloop2)
                                    Else
                                       User_CD_Install_value = User_CD_Install_value & "," & String_tmp(xbloop2)
                                    End If
                                 Next
                              End If
                           End If
                        Else
                           If parBigo = "2" Then '사용자 업데이트 리스트 체크 할경우 true
                              ' Mode "2" passes when g_Check_VerString on the caller's version and
                              ' the live VER returns zero or more.
                              If g_Check_VerString(Trim(parVer), Trim(xmlNod_Softver.InnerText)) >= 0 Then
                                 live_Updatexml_DetectId_Check = True
                              Else
                                 live_Updatexml_DetectId_Check = False
                              End If
                           Else
                              ' Install mode looks for the setup only when g_Check_VerString on
                              ' the caller's version and the live VER returns zero or less, as in
                              ' the pool check.
                              If g_Check_VerString(Trim(parVer), Trim(xmlNod_Softver.InnerText)) <= 0 Then


                                 SoftwareFile = Replace(xmlNod_os.InnerText, "\\", "\", 1, -1, CompareMethod.Text)

                                 ' Full setup folder first, then User_Setup_Dir if it differs,
                                 ' with the same field filling as the pool check.
                                 If g_Exist_File(User_FullSetup_Dir & SoftwareFile) Then
                                    If UCase(User_Os) = UCase("2k") Then
                                       xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_2K/SETUP_TYPE")
                                    Else
                                       If InStr(1, User_Os, "W7", CompareMethod.Binary) > 0 Then
                                          If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                             xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_W764/SETUP_TYPE")
                                          Else
                                             xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_W7/SETUP_TYPE")
                                          End If
                                       ElseIf InStr(1, User_Os, "VS", CompareMethod.Binary) > 0 Then
                                          If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                             xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_VS64/SETUP_TYPE")
                                          Else
                                             xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_VS/SETUP_TYPE")
                                          End If
                                       Else
                                          If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                             xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_XP64/SETUP_TYPE")
                                          Else
                                             xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_XP/SETUP_TYPE")
                                          End If
                                       End If
                                    End If
                                    If xmlNod_SetupType Is Nothing Then
                                       live_Updatexml_DetectId_Check = False
                                    Else
                                       ' Overwrites the path the pool check may have set, so
                                       ' callers see the live file's setup when this returns True.
                                       User_CD_SetupFile = User_FullSetup_Dir & SoftwareFile
                                       User_CD_SetupType = Trim(xmlNod_SetupType.InnerText)
                                       User_CD_SetupExcep = xmlNod_os.Attributes.GetNamedItem("FIND").Value
                                       User_CD_SetupSilent = xmlNod_os.Attributes.GetNamedItem("SILENT").Value
                                       If Get_SendPar_Silent = "1" Then
                                          User_CD_SetupSilent_Par = xmlNod_os.Attributes.GetNamedItem("SILENT_UPPAR").Value
                                       Else
                                          User_CD_SetupSilent_Par = xmlNod_os.Attributes.GetNamedItem("SILENT_PAR").Value
                                       End If

                                       If User_CD_SetupSilent_Par = "" Then
                                          User_CD_SetupSilent_Par = xmlNod_os.Attributes.GetNamedItem("SILENT_PAR").Value
                                       End If

                                       User_CD_SetupVds = parDetect
                                       live_Updatexml_DetectId_Check = True
                                    End If
                                 Else
                                    '임시경로 와 full 경로가 같으면 Return
                                    If UCase(User_Setup_Dir) = UCase(User_FullSetup_Dir) Then
                                       ' Same folder as the one just probed, so the second probe
                                       ' is skipped.
                                       GoTo tmp_exit
                                    End If
                                    If g_Exist_File(User_Setup_Dir & SoftwareFile) Then
                                       If UCase(User_Os) = UCase("2k") Then
                                          xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_2K/SETUP_TYPE")
                                       Else
                                          If InStr(1, User_Os, "W7", CompareMethod.Binary) > 0 Then
                                             If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                                xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_W764/SETUP_TYPE")
                                             Else
                                                xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_W7/SETUP_TYPE")
                                             End If
                                          ElseIf InStr(1, User_Os, "VS", CompareMethod.Binary) > 0 Then
                                             If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                                xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_VS64/SETUP_TYPE")
                                             Else
                                                xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_VS/SETUP_TYPE")
                                             End If
                                          Else
                                             If InStr(1, User_Os, "64", CompareMethod.Binary) > 0 Then
                                                xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_XP64/SETUP_TYPE")
                                             Else
                                                xmlNod_SetupType = xmlNod_ListNew.SelectSingleNode(".//OS_XP/SETUP_TYPE")
                                             End If
                                          End If
                                       End If
                                       If xmlNod_SetupType Is Nothing Then
                                          live_Updatexml_DetectId_Check = False
                                       Else
                                          User_CD_SetupFile = User_Setup_Dir & SoftwareFile
                                          User_CD_SetupType = Trim(xmlNod_SetupType.InnerText)
                                          User_CD_SetupExcep = xmlNod_os.Attributes.GetNamedItem("FIND").Value
                                          User_CD_SetupSilent = xmlNod_os.Attributes.GetNamedItem("SILENT").Value
                                          If Get_SendPar_Silent = "1" Then
                                             User_CD_SetupSilent_Par = xmlNod_os.Attributes.GetNamedItem("SILENT_UPPAR").Value
                                          Else
                                             User_CD_SetupSilent_Par = xmlNod_os.Attributes.GetNamedItem("SILENT_PAR").Value
                                          End If

                                          If User_CD_SetupSilent_Par = "" Then
                                             User_CD_SetupSilent_Par = xmlNod_os.Attributes.GetNamedItem("SILENT_PAR").Value
                                          End If

                                          User_CD_SetupVds = parDetect
                                          live_Updatexml_DetectId_Check = True
                                       End If
                                    End If
                                 End If
                              End If
                           End If
                        End If
                     End If
                  End If
tmp_exit:
                  ' As in the pool check, the first matching DETECT ends the scan, and the Exit
                  ' For below stops after the first model-matching LIST.
                  Exit For
               Else
                  If parBigo = "2" Then '사용자 업데이트 리스트 1일 경우 PASS
                     live_Updatexml_DetectId_Check = True
                  End If
               End If
            Next
            Exit For
         Else
            If parBigo = "2" Then '사용자 업데이트 리스트 1일 경우 PASS
               live_Updatexml_DetectId_Check = True
            End If
         End If
      Next

      ' References are dropped; the result and existNode are already set.
      XmlDocument = Nothing
      mXmlElement = Nothing
      parDetectList = Nothing
      xmlNod_List = Nothing
      xmlNod_detectchk = Nothing
      xmlNod_ListNew = Nothing

      xmlNod_os = Nothing
      xmlNod_Softver = Nothing
      xmlNod_SetupType = Nothing
      xmlNod_Inst_Sw = Nothing
   End Function

   ''' <summary>
   ''' Compares two dotted version strings and returns 1 if ver_Src is greater, -1 if it is smaller
   ''' and 0 if they are equal or the comparison raised an error. Parts that are both numeric are
   ''' compared as numbers, so "1.10" is greater than "1.9"; other parts are compared as strings.
   ''' </summary>
   Public Function live_VerString_Check(ver_Src As String, ver_Tar As String) As Integer
      ' Any runtime error jumps to tmp_exit, which reports the versions as equal.
      On Error GoTo tmp_exit
      Dim ver_Divide_point As Integer
      Dim Src_ver_value As String
      Dim Tar_ver_value As String
      Dim j As Integer
      Dim k As Integer

      Dim tmp_ser_Src_1 As String()
      Dim tmp_ser_Tar_1 As String()

      Dim tmp_Src_1 As Object
      Dim tmp_Tar_1 As Object

      Do
         ' An empty version counts as "0", so "" against "0.0" compares as equal after padding.
         If ver_Src = "" Then
            ver_Src = "0"
         End If

         If ver_Tar = "" Then
            ver_Tar = "0"
         End If

         ' The same split is kept twice, as String() and as Object; the parts are read from the
         ' String arrays and the counts from the Object arrays.
         tmp_ser_Src_1 = Split(ver_Src, ".")
         tmp_ser_Tar_1 = Split(ver_Tar, ".")

         tmp_Src_1 = Split(ver_Src, ".")
         tmp_Tar_1 = Split(ver_Tar, ".")

         ' Used when both versions have at least three parts. This branch compares parts in two
         ' steps: the leading parts position by position, then the last part of each version.
         If UBound(tmp_Src_1) >= 2 And UBound(tmp_Tar_1) >= 2 Then
            For j = 0 To Math.Min(UBound(tmp_Src_1), UBound(tmp_Tar_1)) - 1
               Src_ver_value = tmp_ser_Src_1(j)
               Tar_ver_value = tmp_ser_Tar_1(j)

               If Src_ver_value = "" Then
                  Src_ver_value = "0"
               End If
               If Tar_ver_value = "" Then
                  Tar_ver_value = "0"
               End If

               ' An equal part only records 0 and moves on; the first part that differs returns at
               ' once.
               If IsNumeric(Src_ver_value) And IsNumeric(Tar_ver_value) Then
                  If CDbl(Src_ver_value) = CDbl(Tar_ver_value) Then
                     live_VerString_Check = 0
                  ElseIf CDbl(Src_ver_value) > CDbl(Tar_ver_value) Then
                     Return 1
                  Else
                     Return -1
                  End If
               Else
                  If Src_ver_value = Tar_ver_value Then
                     live_VerString_Check = 0
                  ElseIf Src_ver_value > Tar_ver_value Then
                     Return 1
                  Else
                     Return -1
                  End If
               End If
            Next
            ' The last element of each version is compared even when the lengths differ, so in the
            ' three-or-more-parts branch an extra middle part in the longer version is never
            ' examined.
            Src_ver_value = tmp_ser_Src_1(UBound(tmp_ser_Src_1))
            Tar_ver_value = tmp_ser_Tar_1(UBound(tmp_ser_Tar_1))

            If Src_ver_value = "" Then
               Src_ver_value = "0"
            End If
            If Tar_ver_value = "" Then
               Tar_ver_value = "0"
            End If

            If IsNumeric(Src_ver_value) And IsNumeric(Tar_ver_value) Then
               If CDbl(Src_ver_value) = CDbl(Tar_ver_value) Then
                  Return 0
               ElseIf CDbl(Src_ver_value) > CDbl(Tar_ver_value) Then
                  Return 1
               Else
                  Return -1
               End If
            Else
               If Src_ver_value = Tar_ver_value Then
                  Return 0
               ElseIf Src_ver_value > Tar_ver_value Then
                  Return 1
               Else
                  Return -1
               End If
            End If
         Else
            ' Equal part counts with fewer than three parts leave the loop and are compared
            ' position by position below.
            If UBound(tmp_Src_1) = UBound(tmp_Tar_1) Then
               Exit Do
            ElseIf UBound(tmp_Src_1) > UBound(tmp_Tar_1) Then
               ' The shorter version is padded with ".0" until the counts match, and the loop
               ' repeats: "2" against "1.5" becomes "2.0" against "1.5" and gives 1. Parameters
               ' are ByVal by default, so the caller's strings are not changed.
               ver_Divide_point = UBound(tmp_Src_1) - UBound(tmp_Tar_1)
               For k = 0 To ver_Divide_point - 1
                  ver_Tar += ".0"
               Next

            Else
               ver_Divide_point = UBound(tmp_Tar_1) - UBound(tmp_Src_1)
               For k = 0 To ver_Divide_point - 1
                  ver_Src += ".0"
               Next
            End If
         End If
      Loop

      ' Position-by-position comparison for equal-length versions of one or two parts; the first
      ' part that differs decides.
      For j = 0 To UBound(tmp_Src_1)
         Src_ver_value = tmp_ser_Src_1(j)
         Tar_ver_value = tmp_ser_Tar_1(j)

         If Src_ver_value = "" Then
            Src_ver_value = "0"
         End If
         If Tar_ver_value = "" Then
            Tar_ver_value = "0"
         End If

         If IsNumeric(Src_ver_value) And IsNumeric(Tar_ver_value) Then
            If CDbl(Src_ver_value) = CDbl(Tar_ver_value) Then
               live_VerString_Check = 0
            ElseIf CDbl(Src_ver_value) > CDbl(Tar_ver_value) Then
               Return 1
            Else
               Return -1
            End If
         Else
            If Src_ver_value = Tar_ver_value Then
               live_VerString_Check = 0
            ElseIf Src_ver_value > Tar_ver_value Then
               Return 1
            Else
               Return -1
            End If
         End If
      Next

      ' Reaching here means every part was equal, and the function value already holds 0 from the
      ' loop.
      Exit Function
tmp_exit:
      Return 0
   End Function

#End Region

#Region "CD 형태로 존제 하는지 체크(preode = 1)   CD_File_Check 과 호환"

   ''' <summary>
   ''' Tells whether the update identified by parId has a setup file available locally, and leaves
   ''' the User_CD_* fields describing it. Ids starting with "CD" are looked up by NAME in the setup
   ''' folders; other ids try the mode-"3" folder check and then the detect-based pool check built
   ''' from their up_down_tmp.xml record.
   ''' </summary>
   Function User_Cd_FileRun_Check(ByRef parId As String) As Boolean
      Dim XmlDocument As New Xml.XmlDocument
      Dim mXmlElement As Xml.XmlElement
      Dim xmlNod As Xml.XmlNode
      Dim xmlNod_List As Object

      Dim up_typevds As String
      Dim up_type As String
      Dim up_typever As String

      ' Set first because every check below reads it to choose between SILENT_UPPAR and
      ' SILENT_PAR.
      Get_SendPar_Silent = "0"
      If Get_InsSilent_Par(parId) = True Then
         Get_SendPar_Silent = "1"
      Else
         Get_SendPar_Silent = "0"
      End If

      User_Cd_FileRun_Check = False
      ' A "CD" id (any case) is checked under the autoplay fullsetupdir and, failing that, under
      ' setupdir.
      If UCase(Left(parId, 2)) = UCase("CD") Then
         If Updatexml_CDInstall_DownLoad_Check(parId) = True Then
            User_Cd_FileRun_Check = True
         ElseIf Updatexml_CDInstall_DownLoad_Check(parId, "1") = True Then
            User_Cd_FileRun_Check = True
         End If
      Else
         ' Other ids use mode "3", which matches items by the id's first segment or, when the INI
         ' sets an hdd path, by the detect and version stored in the id's record.
         If Updatexml_CDInstall_DownLoad_Check(parId, "3") = True Then
            User_Cd_FileRun_Check = True
         Else
            ' This step has no error handler, so a missing or malformed up_down_tmp.xml raises to
            ' the caller.
            XmlDocument.Load(String.Concat(modMain.Inst_Path_V_User, "up_down_tmp.xml"))
            mXmlElement = XmlDocument.DocumentElement

            ' Finds the record for this id; without one the result stays False and nothing else
            ' changes.
            xmlNod = XmlDocument.SelectSingleNode("//user_update [@up_listid='" & parId & "']")
            If xmlNod Is Nothing Then
            Else
               '다운로드로 이셋업 설치 할수 있는지 검색하는루틴
               up_typevds = xmlNod.Attributes.GetNamedItem("up_typevds").Value
               up_type = xmlNod.Attributes.GetNamedItem("up_type").Value
               up_typever = xmlNod.Attributes.GetNamedItem("up_typever").Value
               ' Passing "1" selects the locate-setup mode of the detect check, which needs the
               ' record's version to be not newer than the XML VER and the SETUP file to exist.
               If Updatexml_DetectId_Check(up_typevds, up_type, up_typever, "1") = True Then
                  User_Cd_FileRun_Check = True
                  ' A setup found through the detect pools is marked as coming from the CD source.
                  Hdd_Path = "CD"
               Else
                  User_Cd_FileRun_Check = False
               End If
            End If

            XmlDocument = Nothing
            mXmlElement = Nothing
            xmlNod = Nothing
            xmlNod_List = Nothing
         End If
      End If
   End Function

#End Region

#Region "Updatexml_Install_DownLoad_Check 다운HDD , HDD 폴더에 해당 파일이 있는지 체크"

   Function Updatexml_Install_DownLoad_Check(ByRef parId As String) As Boolean
      Dim XmlDocument As New Xml.XmlDocument
      Dim mXmlElement As Xml.XmlElement
      Dim lFileSize As Long
      Dim lFileSize1 As Long
      Dim xmlNod As Xml.XmlNode
      Dim xmlNod_List As Object
      Dim up_filename As String
      Dim up_filesize As String
      Dim lFile As String
      Dim lFile2 As String
      Updatexml_Install_DownLoad_Check = False

      ' No error handler: a missing XML file or missing attribute raises to the caller.
      XmlDocument.Load(String.Concat(Inst_Path_V_User, "up_down_tmp.xml"))
      mXmlElement = XmlDocument.DocumentElement
      xmlNod = XmlDocument.SelectSingleNode("//user_update [@up_listid='" & parId & "']")
      If xmlNod Is Nothing Then
      Else
         up_filename = xmlNod.Attributes.GetNamedItem("up_filename").Value
         up_filesize = xmlNod.Attributes.GetNamedItem("up_filesize").Value
         lFile = String.Concat(Inst_Path, "update\", parId, "\", up_filename)
         If g_Exist_File(lFile) Then
            lFileSize = FileLen(lFile)
            ' Requires an exact byte count, so a partial or different download fails; an
            ' up_filesize of "1048576" needs a 1048576-byte file.
            If CInt(up_filesize) = lFileSize Then
               Updatexml_Install_DownLoad_Check = True
            End If
         End If
         If Updatexml_Install_DownLoad_Check = False Then
            lFile2 = String.Concat(System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory), "jalleza\update\", parId, "\", up_filename)
            If g_Exist_File(lFile2) Then
               lFileSize1 = FileLen(lFile2)
               If CInt(up_filesize) = lFileSize1 Then
                  Updatexml_Install_DownLoad_Check = True
               End If
            End If
         End If
      End If
      XmlDocument = Nothing
      mXmlElement = Nothing
      xmlNod = Nothing
      xmlNod_List = Nothing
   End Function

#End Region

#Region "Updatexml_CDInstall_DownLoad_Check Cd , Cd_AUto , Hdd 폴더에 해당 파일이 있는지 체크"
   ''' <summary>
   ''' Searches the driver, software or Windows-update list named by the second "_" segment of parId
   ''' for an item marked with SETUP_SW whose key matches the id. It resolves that item's SETUP path
   ''' by its LOCATION and, if the file exists, fills the User_CD_* fields and returns True.
   ''' ChkSetDir "1" uses the autoplay setupdir, "3" keys on the first id segment with an hdd
   ''' fallback, and anything else uses the autoplay fullsetupdir. Only the first item whose key
   ''' matches is judged.
   ''' </summary>
   Function Updatexml_CDInstall_DownLoad_Check(ByRef parId As String, Optional ByRef ChkSetDir As String = "") As Boolean
      Dim XmlDocument As New Xml.XmlDocument
      Dim mXmlElement As Xml.XmlElement
      Dim xmlNod_List As Object
      Dim xmlNod As Object
      Dim xmlNod_SetupCheckfile As Xml.XmlNodeList
      Dim xmlNod_SetupCheck As Xml.XmlNode
      Dim xmlNod_Item As Xml.XmlNode

      Dim xmlNod_Setup As Xml.XmlNode
      Dim xmlNod_os As Xml.XmlNode
      Dim xmlNod_SetupType As Xml.XmlNode

      Dim up_filename As String
      Dim SoftwarePath As String
      Dim ver_up_filename As String
      Dim ver_up_filename2 As String
      Dim ver_up_filename_lid As String
      Dim tmp_ver_up_filename_lid As String()

      Dim CDSrc As String
      Dim hdd_all_path As String

      Dim up_idnum As String
      Dim up_filename_tmp01 As String
      Dim up_filename_tmp02 As String

      Dim pre_MasterName As String

      Dim SoftwareFile As String
      Dim SoftwareChk_file As String
      Dim KeyComp As String
      Dim CheckCD_File_Path As String

      Dim tmp_os_ver As String
      Dim CD_HDD2_Detect As String

      xmlNod_List = Nothing
      ' The hdd path is read once here and only used by the mode-"3" fallback at tmp_next.
      hdd_all_path = g_read_Ini("hdd", "path", "")
      ' Picks the base folder that LOCATION values of CD, NETWORK or unknown, and HDD items
      ' without OS attributes, are resolved against.
      If ChkSetDir = "1" Then
         CD_File_Path = g_read_Ini("autoplay", "setupdir", "")
      Else
         CD_File_Path = g_read_Ini("autoplay", "fullsetupdir", "")
      End If

      ' The handler starts after the INI reads, so a failure in them is not suppressed; from here
      ' on, errors continue with the next statement.
      On Error Resume Next
      Updatexml_CDInstall_DownLoad_Check = False
      ver_up_filename_lid = parId
      ' The id is expected to have at least three "_" segments: for "A_S_B", "S" selects
      ' software.xml and the key is "B", or "A" when ChkSetDir is "3".
      tmp_ver_up_filename_lid = Split(ver_up_filename_lid, "_")
      mXmlElement = XmlDocument.DocumentElement

      ' D, S and W select the list file and its root list element; any other type leaves
      ' xmlNod_List as Nothing and nothing matches.
      Select Case tmp_ver_up_filename_lid(1)
         Case "D"
            XmlDocument.Load(String.Concat(Inst_Path_V_User, "driver_g.xml"))
            xmlNod_List = XmlDocument.SelectNodes("//DRIVER_LIST")
         Case "S"
            XmlDocument.Load(String.Concat(Inst_Path_V_User, "software.xml"))
            xmlNod_List = XmlDocument.SelectNodes("//SOFTWARE_LIST")
         Case "W"
            XmlDocument.Load(String.Concat(Inst_Path_V_User, "w_update.xml"))
            xmlNod_List = XmlDocument.SelectNodes("//XPSUPP_LIST")
      End Select

      For Each xmlNod In xmlNod_List
         ' Only items that contain a SETUP_SW node are candidates; the SETUP_SW's parent is the
         ' item whose NAME, DETECTS and OS nodes are read.
         xmlNod_SetupCheckfile = xmlNod.selectNodes(".//SETUP_SW")
         For Each xmlNod_SetupCheck In xmlNod_SetupCheckfile
            xmlNod_Item = xmlNod_SetupCheck.ParentNode
            ' "CD" ids and mode "3" compare against the item's NAME; every other case compares
            ' against its first DETECT.
            If UCase(Left(parId, 2)) = UCase("CD") Then
               xmlNod_SetupCheck = xmlNod_Item.SelectSingleNode(".//NAME")
            ElseIf ChkSetDir = "3" Then
               xmlNod_SetupCheck = xmlNod_Item.SelectSingleNode(".//NAME")
            Else
               xmlNod_SetupCheck = xmlNod_Item.SelectSingleNode(".//DETECTS/DETECT") ' 토네이도 폴더 파일 비교
            End If
            KeyComp = xmlNod_SetupCheck.InnerText

            ' Mode "3" uses the first id segment and all other modes the third, upper-cased to
            ' match the case-insensitive comparison below.
            If ChkSetDir = "3" Then
               pre_MasterName = UCase(tmp_ver_up_filename_lid(0))
            Else
               pre_MasterName = UCase(tmp_ver_up_filename_lid(2))
            End If

            ' A key mismatch goes to tmp_next, which in mode "3" can still accept the item through
            ' the hdd record check.
            If UCase(KeyComp) = UCase(pre_MasterName) Then
            Else
               GoTo tmp_next
            End If

' Reached by falling through on a key match, or by a GoTo from tmp_next when the hdd record check
' accepts the item.
tmp_setup:
            '토네이도 폴더 파일 비교
            xmlNod_SetupCheck = xmlNod_Item.SelectSingleNode(".//DETECTS/DETECT")
            ' The unescaped DETECT text is what User_CD_SetupVds receives on success.
            SoftwareChk_file = Replace(xmlNod_SetupCheck.InnerText, "\\", "\", 1, -1, CompareMethod.Text)
            xmlNod_SetupType = xmlNod_Item.SelectSingleNode(".//OS/VER")
            If xmlNod_SetupType Is Nothing Then
               tmp_os_ver = ""
            Else
               tmp_os_ver = xmlNod_SetupType.InnerText
            End If
            '토네이도 폴더 파일 비교
            xmlNod_Setup = xmlNod_Item.SelectSingleNode(".//OS/SETUP")
            xmlNod_SetupType = xmlNod_Item.SelectSingleNode(".//OS/SETUP_TYPE")
            ' LOCATION decides which folder the SETUP path is resolved against; it is compared
            ' upper-cased, so any case in the XML works.
            CDSrc = UCase(xmlNod_Setup.Attributes.GetNamedItem("LOCATION").Value)

            ' HDD2 only swaps the base folder for the INI hdd path; the If chain below has no HDD2
            ' case, so the path is built in its final Else branch, which sets Hdd_Path to empty.
            If CDSrc = UCase("HDD2") Then
               Hdd_Path = "HDD"
               CD_File_Path = g_read_Ini("hdd", "path", "")
            End If
            If CDSrc = UCase("HDD") Then

               Hdd_Path = "HDD"
               xmlNod_os = xmlNod_Item.SelectSingleNode(".//OS")
               ' Any attribute on OS counts, so ID and FILENAME are expected together; if either
               ' is missing, Resume Next leaves that variable as it was.
               If xmlNod_os.Attributes.Count > 0 Then
                  up_idnum = xmlNod_os.Attributes.GetNamedItem("ID").Value
                  up_filename_tmp01 = xmlNod_os.Attributes.GetNamedItem("FILENAME").Value
                  SoftwarePath = Replace(xmlNod_Setup.InnerText, "\\", "\", 1, -1, CompareMethod.Text)
                  User_CD_SetupUnZip = Inst_Path & "update\" & up_idnum & "\" & up_filename_tmp01
                  User_CD_SetupFile = Inst_Path & "update\" & up_idnum & "\" & SoftwarePath
               Else
                  User_CD_SetupUnZip = ""
                  ver_up_filename = Replace(xmlNod_Setup.InnerText, "\\", "\", 1, -1, CompareMethod.Text)
                  User_CD_SetupFile = CD_File_Path & ver_up_filename
               End If
            ElseIf CDSrc = UCase("CD") Then
               Hdd_Path = "CD"
               ver_up_filename = Replace(xmlNod_Setup.InnerText, "\\", "\", 1, -1, CompareMethod.Text)
               User_CD_SetupUnZip = ""
               User_CD_SetupFile = CD_File_Path & ver_up_filename
            ElseIf CDSrc = UCase("NETWORK") Then
               Hdd_Path = "NETWORK"
               ver_up_filename = Replace(xmlNod_Setup.InnerText, "\\", "\", 1, -1, CompareMethod.Text)
               User_CD_SetupUnZip = ""
               User_CD_SetupFile = CD_File_Path & ver_up_filename
            Else
               Hdd_Path = ""
               ver_up_filename = Replace(xmlNod_Setup.InnerText, "\\", "\", 1, -1, CompareMethod.Text)
               User_CD_SetupUnZip = ""
               User_CD_SetupFile = CD_File_Path & ver_up_filename
            End If

            ' When an archive path exists it must be present; the setup file inside it is not
            ' checked here.
            If User_CD_SetupUnZip = "" Then
               CheckCD_File_Path = User_CD_SetupFile
            Else
               CheckCD_File_Path = User_CD_SetupUnZip
            End If
            ' SETUP_TYPE and the FIND, SILENT and silent-parameter attributes are read only after
            ' the file is confirmed, so a missing file leaves those fields untouched.
            If g_Exist_File(CheckCD_File_Path) Then
               User_CD_SetupType = Trim(xmlNod_SetupType.InnerText)
               User_CD_SetupExcep = xmlNod_Setup.Attributes.GetNamedItem("FIND").Value
               User_CD_SetupSilent = xmlNod_Setup.Attributes.GetNamedItem("SILENT").Value

               User_CD_SetupSilent_Par = xmlNod_Setup.Attributes.GetNamedItem("SILENT_PAR").Value
               If Get_SendPar_Silent = "1" Then
                  User_CD_SetupSilent_Par = xmlNod_Setup.Attributes.GetNamedItem("SILENT_UPPAR").Value
               Else
                  User_CD_SetupSilent_Par = xmlNod_Setup.Attributes.GetNamedItem("SILENT_PAR").Value
               End If

               If User_CD_SetupSilent_Par = "" Then
                  User_CD_SetupSilent_Par = xmlNod_Setup.Attributes.GetNamedItem("SILENT_PAR").Value
               End If

               ' Records the item's own DETECT text rather than the caller's id.
               User_CD_SetupVds = SoftwareChk_file

               Updatexml_CDInstall_DownLoad_Check = True
            Else
               Updatexml_CDInstall_DownLoad_Check = False
            End If
            ' The first item whose key matches decides the result, True or False; no further items
            ' are tried.
            GoTo tmp_exit

tmp_next:
            ' The mode-"3" fallback applies only when the INI hdd path is non-empty; it accepts
            ' the item when its DETECT and OS VER match the id's up_down_tmp.xml record.
            If ChkSetDir = "3" Then '----------------------------------------------------- hdd2
               If Trim(hdd_all_path) = "" Then
               Else
                  xmlNod_SetupCheck = xmlNod_Item.SelectSingleNode(".//DETECTS/DETECT") ' 토네이도 폴더 파일 비교
                  KeyComp = xmlNod_SetupCheck.InnerText
                  xmlNod_SetupType = xmlNod_Item.SelectSingleNode(".//OS/VER")
                  If xmlNod_SetupType Is Nothing Then
                     tmp_os_ver = ""
                  Else
                     tmp_os_ver = xmlNod_SetupType.InnerText
                  End If

                  ' A record match jumps back into tmp_setup, so this item is resolved and judged
                  ' exactly like a key match.
                  If New_CD_HDD2_FileCheck(parId, KeyComp, tmp_os_ver) = True Then
                     GoTo tmp_setup
                  End If
               End If
            End If
         Next
      Next

tmp_exit:
      XmlDocument = Nothing
      mXmlElement = Nothing
      xmlNod_List = Nothing
      xmlNod = Nothing
      xmlNod_SetupCheck = Nothing
      xmlNod_Item = Nothing

      xmlNod_Setup = Nothing
      xmlNod_os = Nothing
      xmlNod_SetupType = Nothing
   End Function
#End Region

#Region "Hdd2 > CD08 검색"
   ''' <summary>
   ''' Returns True when the detect text and version of an item match the up_down_tmp.xml record for
   ''' parId: detect equals up_typevds ignoring case and surrounding spaces, and g_Check_VerString
   ''' on parVer and up_typever returns 0.
   ''' </summary>
   Function New_CD_HDD2_FileCheck(ByRef parId As String, ByRef CD_HDD2_Detect As String, ByRef parVer As String) As Boolean
      Dim XmlDocument As New Xml.XmlDocument
      Dim mXmlElement As Xml.XmlElement
      Dim xmlNod As Xml.XmlNode
      Dim xmlNod_List As Object
      Dim up_typevds As String
      Dim up_typeverval As String

      up_typeverval = ""
      up_typevds = ""
      New_CD_HDD2_FileCheck = False

      ' No error handler: a missing or unreadable up_down_tmp.xml raises to the caller.
      XmlDocument.Load(String.Concat(Inst_Path_V_User, "up_down_tmp.xml"))
      mXmlElement = XmlDocument.DocumentElement
      xmlNod = XmlDocument.SelectSingleNode("//user_update [@up_listid='" & parId & "']")
      ' Without a record both values stay empty, so only an empty detect string can get past the
      ' comparison below.
      If xmlNod Is Nothing Then
      Else

         up_typevds = Trim(xmlNod.Attributes.GetNamedItem("up_typevds").Value)
         up_typeverval = Trim(xmlNod.Attributes.GetNamedItem("up_typever").Value)
      End If
      ' Both sides are trimmed and upper-cased, so " abc " matches "ABC"; the version test then
      ' has to return exactly 0.
      If UCase(Trim(CD_HDD2_Detect)) = UCase(Trim(up_typevds)) Then
         If g_Check_VerString(Trim(parVer), Trim(up_typeverval)) = 0 Then
            New_CD_HDD2_FileCheck = True
         End If
      End If

      ' Releases the document; the result is already set.
      XmlDocument = Nothing
      mXmlElement = Nothing
      xmlNod_List = Nothing
      xmlNod = Nothing
   End Function

#End Region

End Module

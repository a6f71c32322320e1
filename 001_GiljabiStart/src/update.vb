Imports Microsoft.VisualBasic.Compatibility

Module update
    ''' <summary>
    ''' Within this module this flag is set to False by Get_Update_Info and set to True by
    ''' Append_UpList_Xmlfile each time it writes a new item into up_list_1.xml. After
    ''' Get_Update_Info returns, it therefore tells whether at least one list item was added during
    ''' that pass.
    ''' </summary>
    Public Get_UserUpdate_Check As Boolean '사용자 업데이트 있으면 true
    Public User_Install_OK_Check As Boolean
    ''' <summary>
    ''' Set_Update_OK_Detail copies the matched history entry's up_typevds here, and
    ''' Get_User_Install_Status reads it to look up the installed driver version. That method only
    ''' refers to the right device after Set_Update_OK_Detail has run for the same list id.
    ''' </summary>
    Public User_Install_OK_Vds As String
    ''' <summary>
    ''' The up_typever of the same history entry, written alongside User_Install_OK_Vds.
    ''' Get_User_Install_Status uses it as the expected version when its argument is not "1".
    ''' Set_Update_OK_Detail also copies it into User_CD_Get_Ver on most of its branches.
    ''' </summary>
    Public User_Install_OK_Ver As String
    ''' <summary>
    ''' Holds the uppercase text through which an installed hardware key matched an entry's
    ''' up_typevds during the D-type check in Xml_Temp_To_DownFile. It is the whole key, the key's
    ''' first 37 or 21 characters, or the comma element of up_typevds that the key contains. The
    ''' same method then searches stored entries for this text to find ones for the same device, so
    ''' it must be set before that comparison runs.
    ''' </summary>
    Public Current_VDSKey_Value As String
    ''' <summary>
    ''' Before_Status_Check sets this to True when the prerequisite condition it evaluates fails on
    ''' its compound, hwkey, verfield or plain status branches. Within this module it is only ever
    ''' assigned True, so its value accumulates across calls until other code clears it.
    ''' </summary>
    Public BE_List_Detect As Boolean
    Public Exist_Attr_Class As Boolean
    ''' <summary>
    ''' Binds to the ExtractFiles export of advpack.dll, which unpacks files from a cabinet archive
    ''' into a target folder. The calls below pass "*.*" as the file list and zero for flags and
    ''' reserved values. The code does not look at the returned status; a failed extraction shows up
    ''' through the rename that follows, which then has no file to rename.
    ''' </summary>
    Private Declare Function ExtractFiles Lib "advpack.dll" (ByVal pszCabName As String, ByVal pszExpandDir As String, _
            ByVal dwFlags As Integer, ByVal pszFileList As String, _
            ByVal lpReserved As IntPtr, ByVal dwReserved As Integer) As Integer

    ''' <summary>
    ''' Top-level update pass: Get_Server_Update_All downloads and merges the server catalogue into
    ''' up_temp.xml and builds up_down_tmp.xml from it, then Downxml_Update_Check turns
    ''' up_down_tmp.xml into the item list up_list_1.xml. Nothing here catches errors, so an
    ''' exception from Downxml_Update_Check reaches the caller.
    ''' </summary>
    Public Sub Get_Update_Info()

        Get_Server_Update_All()

        ' Cleared after the server step and before Downxml_Update_Check, because
        ' Append_UpList_Xmlfile, reached only through that check, is the code here that sets it to
        ' True. Clearing it afterwards would wipe the result of this pass.
        Get_UserUpdate_Check = False

        Dim dxml_Result As Boolean = Downxml_Update_Check()

    End Sub

    ''' <summary>
    ''' Fetches the per-model catalogue cabinet for the user's language, unpacks it and, if it
    ''' parses as XML, installs it as up_temp.xml. When the default language differs, it also
    ''' fetches that language's cabinet and merges in the entries the default language owns. It then
    ''' opens the local scan page, waits until RunCheck_Pool turns True, and calls
    ''' Xml_Temp_To_DownFile to build up_down_tmp.xml. On Error Resume Next lets execution continue
    ''' past failing statements, so Err.Description is checked at two points to decide whether to go
    ''' on.
    ''' </summary>
    Public Sub Get_Server_Update_All()
        Dim XmlDoc As New System.Xml.XmlDocument
        Dim Down_err As Boolean
        Dim this_strSrcFullPath As String
        Dim this_strTmpFullPath, Temp_up_CabName, strTmpFullPath_1, Temp_up_CabName_1, this_sFile As String
        Dim Xml_Err As System.Xml.XmlException

        ' In this mode an exception skips only the statement that raised it, and Err keeps the
        ' last error. That is why Err.Description is tested below instead of return values. It is
        ' also why a failed delete or download earlier in the method stops the extraction step as
        ' well.
        On Error Resume Next

        Temp_up_CabName = ""
        this_strTmpFullPath = ""
        strTmpFullPath_1 = ""
        Temp_up_CabName_1 = ""

        ' The remote path is site_TmpName, then /drvdata/xml/, then the language id, then the
        ' model name with .cab. For language L and model M the request is
        ' <site_TmpName>/drvdata/xml/L/M.cab, and the file is saved as M.cab in Inst_Path_V_User.
        this_strSrcFullPath = site_TmpName & "/drvdata/xml/" & User_Lang_ID & "/" & User_Giljabi_Model & ".cab"

        ' The extracted catalogue is staged under this name rather than up_temp.xml. The previous
        ' up_temp.xml therefore stays in place until the new file has been loaded without error.
        this_strTmpFullPath = Inst_Path_V_User & "up_temp_tmp.xml"

        ' Stale copies from an earlier run are removed first, so the existence checks below cannot
        ' mistake a leftover for a fresh download. The attribute reset comes first because
        ' File.Delete refuses a read-only file.
        If g_Exist_File(this_strTmpFullPath) Then
            IO.File.SetAttributes(this_strTmpFullPath, IO.FileAttributes.Normal)
            IO.File.Delete(this_strTmpFullPath)
        End If

        Temp_up_CabName = Inst_Path_V_User & User_Giljabi_Model & ".cab"

        If g_Exist_File(Temp_up_CabName) Then
            IO.File.SetAttributes(Temp_up_CabName, IO.FileAttributes.Normal)
            IO.File.Delete(Temp_up_CabName)
        End If

        ' Success is judged by Err.Description staying empty and by the cabinet file existing
        ' afterwards.
        Down_err = DownLoad_HTTP(this_strSrcFullPath, Inst_Path_V_User & User_Giljabi_Model & ".cab")

        ' Err.Description is empty only if no statement so far in this method raised an error. Any
        ' failure in the deletes or the download therefore skips extraction entirely.
        If Err.Description = "" Then
            If g_Exist_File(Temp_up_CabName) Then
                If g_Exist_File(this_strTmpFullPath) Then
                    IO.File.SetAttributes(this_strTmpFullPath, IO.FileAttributes.Normal)
                    IO.File.Delete(this_strTmpFullPath)
                End If

                this_sFile = "*.*"
                ' Unpacks everything in the cabinet into Inst_Path_V_User. The code relies on the
                ' cabinet holding a file named after the model with .xml. If that file is absent,
                ' the rename below raises, Err is set, and the later check abandons the update.
                ExtractFiles(Temp_up_CabName, Inst_Path_V_User, 0&, this_sFile, 0, 0&)

                System.Windows.Forms.Application.DoEvents()
                ' Renaming frees the model-name .xml, so the default-language cabinet, which
                ' unpacks to the same name, cannot collide with this one.
                Rename(Inst_Path_V_User & User_Giljabi_Model & ".xml", this_strTmpFullPath)

                If g_Exist_File(Temp_up_CabName) Then
                    IO.File.SetAttributes(Temp_up_CabName, IO.FileAttributes.Normal)
                    IO.File.Delete(Temp_up_CabName)
                End If

            End If

        End If

        ' The load acts as a parse test. A malformed file raises an XmlException that sets Err,
        ' and the next check then abandons the update while keeping the old up_temp.xml.
        If g_Exist_File(this_strTmpFullPath) Then
            XmlDoc.Load(this_strTmpFullPath)
        End If

        ' Any error recorded since the start lands here: download, extraction, rename or parse.
        ' The error is cleared and nothing is replaced or rebuilt, so up_temp.xml and
        ' up_down_tmp.xml from the previous run stay as they were.
        If Not Err.Description = "" Then
            Err.Clear()

        Else
            If g_Exist_File(Inst_Path_V_User & "up_temp.xml") Then
                IO.File.SetAttributes(Inst_Path_V_User & "up_temp.xml", IO.FileAttributes.Normal)
                IO.File.Delete(Inst_Path_V_User & "up_temp.xml")
            End If
            ' Only now does the fresh catalogue take the up_temp.xml name. Xml_Temp_To_DownFile
            ' and Before_Status_Check (called with "1") read that name later.
            Rename(this_strTmpFullPath, Inst_Path_V_User & "up_temp.xml")
            System.Windows.Forms.Application.DoEvents()

            ' When both language ids are equal, the empty Then branch skips the merge, and
            ' up_temp.xml keeps every entry of the single catalogue.
            If User_Def_Lang_ID = User_Lang_ID Then
            Else
                '2번째 언어 가지고 있는지 체크
                this_strSrcFullPath = site_TmpName & "/drvdata/xml/" & User_Def_Lang_ID & "/" & User_Giljabi_Model & ".cab"
                ' The second catalogue has its own staging, cabinet and final names ending in _1,
                ' so both catalogues can exist side by side while they are merged.
                strTmpFullPath_1 = Inst_Path_V_User & "up_temp_tmp_1.xml"

                If g_Exist_File(strTmpFullPath_1) Then
                    IO.File.SetAttributes(strTmpFullPath_1, IO.FileAttributes.Normal)
                    IO.File.Delete(strTmpFullPath_1)
                End If

                Temp_up_CabName_1 = Inst_Path_V_User & User_Giljabi_Model & "_1.cab"

                If g_Exist_File(Temp_up_CabName_1) Then
                    IO.File.SetAttributes(Temp_up_CabName_1, IO.FileAttributes.Normal)
                    IO.File.Delete(Temp_up_CabName_1)
                End If

                ' Downloads the default-language cabinet. No Err check follows here, so whether
                ' the merge below runs depends only on whether the cabinet file exists.
                Down_err = DownLoad_HTTP(this_strSrcFullPath, Inst_Path_V_User & User_Giljabi_Model & "_1.cab")

                ' Moves the process's current drive and folder to Inst_Path.
                ' Updatexml_DetectDown_Check builds its fallback path from the root of the current
                ' directory, so after this branch that root is Inst_Path's drive. Within this
                ' module only this branch changes the current directory.
                ChDrive(Left(Inst_Path, 2))
                System.Windows.Forms.Application.DoEvents()
                ChDir(Inst_Path)

                If g_Exist_File(Temp_up_CabName_1) Then
                    this_sFile = "*.*"
                    ExtractFiles(Temp_up_CabName_1, Inst_Path_V_User, 0&, this_sFile, 0, 0&)
                    System.Windows.Forms.Application.DoEvents()
                    ' Same rename step as for the first catalogue. The default-language catalogue
                    ' ends up as up_temp_1.xml, which the cleanup at the end deletes again.
                    Rename(Inst_Path_V_User & User_Giljabi_Model & ".xml", strTmpFullPath_1)

                    If g_Exist_File(Temp_up_CabName_1) Then
                        IO.File.SetAttributes(Temp_up_CabName_1, IO.FileAttributes.Normal)
                        IO.File.Delete(Temp_up_CabName_1)
                    End If
                    If g_Exist_File(Inst_Path_V_User & "up_temp_1.xml") Then
                        IO.File.SetAttributes(Inst_Path_V_User & "up_temp_1.xml", IO.FileAttributes.Normal)
                        IO.File.Delete(Inst_Path_V_User & "up_temp_1.xml")
                    End If
                    Rename(strTmpFullPath_1, Inst_Path_V_User & "up_temp_1.xml") '언어에 해당하는 드라이버 정보 업데이트파일 
                    System.Windows.Forms.Application.DoEvents()
                    ' Order matters. Server_Get_Xml_Clear first removes from up_temp.xml the
                    ' entries the default language supplies, then Server_Get_Xml_Reset copies the
                    ' same kind of entries in from up_temp_1.xml. Run the other way round, the
                    ' copied entries would be deleted again. The short sleep sits between the
                    ' first call's save and the second call's load of the same file.
                    Server_Get_Xml_Clear(Inst_Path_V_User & "up_temp.xml")
                    System.Threading.Thread.Sleep(100)
                    Server_Get_Xml_Reset(Inst_Path_V_User & "up_temp.xml", Inst_Path_V_User & "up_temp_1.xml")
                    System.Windows.Forms.Application.DoEvents()
                End If

            End If

            ' RunCheck_Pool is cleared before the page opens, because the wait loop below treats
            ' True as the signal that the page's work is done. The user ini value dll_ocx under
            ' userinfo is set to "1" before the page runs.
            RunCheck_Pool = False
            g_Set_Ini_User("userinfo", "dll_ocx", "1", "")
            System.Windows.Forms.Application.DoEvents()
            frmPool.WB.Navigate(New Uri(Inst_Path & "html\update\update_find_tot.htm"))

            ' Busy-waits, pumping window messages every 10 ms so the page can run, until other
            ' code sets RunCheck_Pool to True. Nothing in this module sets it, and there is no
            ' time limit, so this call does not return while the flag stays False.
            Do Until RunCheck_Pool = True
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(10)
            Loop
            ' Errors raised during the wait are discarded so they cannot affect the next steps.
            ' CD_Setup_Info_PutTemp and Xml_Temp_To_DownFile then run on the merged up_temp.xml.
            Err.Clear()
            Call CD_Setup_Info_PutTemp()

            Xml_Temp_To_DownFile()
            System.Windows.Forms.Application.DoEvents()

        End If

        ' This cleanup runs whether or not the update went through. It removes the staging files
        ' and cabinets of both languages and up_temp_1.xml, but keeps up_temp.xml, which later
        ' steps read.
        If g_Exist_File(this_strTmpFullPath) Then
            IO.File.SetAttributes(this_strTmpFullPath, IO.FileAttributes.Normal)
            IO.File.Delete(this_strTmpFullPath)
        End If

        If g_Exist_File(Temp_up_CabName) Then
            IO.File.SetAttributes(Temp_up_CabName, IO.FileAttributes.Normal)
            IO.File.Delete(Temp_up_CabName)
        End If
        If g_Exist_File(strTmpFullPath_1) Then
            IO.File.SetAttributes(strTmpFullPath_1, IO.FileAttributes.Normal)
            IO.File.Delete(strTmpFullPath_1)
        End If

        If g_Exist_File(Temp_up_CabName_1) Then
            IO.File.SetAttributes(Temp_up_CabName_1, IO.FileAttributes.Normal)
            IO.File.Delete(Temp_up_CabName_1)
        End If
        If g_Exist_File(Inst_Path_V_User & "up_temp_1.xml") Then
            IO.File.SetAttributes(Inst_Path_V_User & "up_temp_1.xml", IO.FileAttributes.Normal)
            IO.File.Delete(Inst_Path_V_User & "up_temp_1.xml")
        End If
        XmlDoc = Nothing
        Xml_Err = Nothing

    End Sub

    ''' <summary>
    ''' Removes, in place, the user_update entries that the default-language catalogue supplies,
    ''' then saves the file. An entry is removed when up_type is W (trimmed, any case) and it either
    ''' has no up_devlang or up_devlang is "1"; for any other type, only when up_devlang is "1". For
    ''' example, a W entry without up_devlang is removed, a D entry without it is kept, and a D
    ''' entry with up_devlang "1" is removed. This rule matches Server_Get_Xml_Reset and the
    ''' language choice in Xml_Temp_To_DownFile.
    ''' </summary>
    Public Sub Server_Get_Xml_Clear(ByRef Srcfile As String)

        Dim XmlDoc As New System.Xml.XmlDocument
        Dim XmlRoot As System.Xml.XmlElement
        Dim xmlNodeList As Object
        Dim xmlNode, del_xmlnode As System.Xml.XmlNode
        Dim this_UpType As String

        ' In this mode a failing load or lookup does not stop the method. The failing statement is
        ' skipped, the loop moves on to the next entry, and the save at the end is still
        ' attempted.
        On Error Resume Next

        XmlDoc.Load(Srcfile)

        XmlRoot = XmlDoc.DocumentElement

        ' A copy of the list, so removing an entry does not end the walk.
        xmlNodeList = XmlDoc.SelectNodes("//user_update").Cast(Of System.Xml.XmlNode)().ToList()

        For Each xmlNode In xmlNodeList

            this_UpType = xmlNode.Attributes.GetNamedItem("up_type").Value

            If Trim(UCase(this_UpType)) = UCase("W") Then
                ' Presence of up_devlang is detected by searching the element's uppercased markup
                ' for UP_DEVLANG=. An entry without that attribute therefore never reaches the
                ' GetNamedItem lookup, which would return Nothing for it.
                If InStr(1, UCase(xmlNode.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                    If Trim(UCase(xmlNode.Attributes.GetNamedItem("up_devlang").Value)) = Trim(UCase("1")) Then
                        del_xmlnode = xmlNode.ParentNode
                        del_xmlnode.RemoveChild(xmlNode)
                    End If
                Else
                    del_xmlnode = xmlNode.ParentNode
                    del_xmlnode.RemoveChild(xmlNode)
                End If
            ElseIf InStr(1, UCase(xmlNode.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                If Trim(UCase(xmlNode.Attributes.GetNamedItem("up_devlang").Value)) = Trim(UCase("1")) Then
                    del_xmlnode = xmlNode.ParentNode
                    del_xmlnode.RemoveChild(xmlNode)
                End If
            End If

        Next
        ' Writing back to the same path replaces the primary catalogue with its trimmed version
        ' before Server_Get_Xml_Reset loads it.
        XmlDoc.Save(Srcfile)

        XmlDoc = Nothing
        XmlRoot = Nothing
        xmlNodeList = Nothing
        xmlNode = Nothing

    End Sub

    ''' <summary>
    ''' Copies into Srcfile every user_update entry of DesFile that passes the same
    ''' up_type/up_devlang test as Server_Get_Xml_Clear, then saves Srcfile; DesFile is only read.
    ''' The caller passes up_temp.xml as Srcfile and up_temp_1.xml as DesFile, so entries flow from
    ''' the default-language file into up_temp.xml.
    ''' </summary>
    Public Sub Server_Get_Xml_Reset(ByRef Srcfile As String, ByRef DesFile As String)

        Dim XmlDoc_old As New System.Xml.XmlDocument
        Dim XmlDoc_up As New System.Xml.XmlDocument

        Dim XmlDoc_os As New System.Xml.XmlDocument
        Dim XmlRoot, XmlRoot_up As System.Xml.XmlElement
        Dim xmlNodeList, xmlNodeList_1 As Object
        Dim xmlNode, user_del_xml, down_xml_Nodes, del_xmlnodeatt As System.Xml.XmlNode
        Dim xmlNodeAttr As System.Xml.XmlNamedNodeMap
        Dim trees As System.Xml.XmlAttribute
        Dim this_UpType As String

        Dim i As Integer

        On Error Resume Next

        ' If DesFile cannot be loaded, the statement is skipped and the document stays empty.
        ' SelectNodes then finds nothing, and Srcfile is saved back unchanged.
        XmlDoc_old.Load(DesFile)
        XmlDoc_up.Load(Srcfile)

        XmlRoot = XmlDoc_old.DocumentElement

        xmlNodeList = XmlDoc_old.SelectNodes("//user_update")
        ' Each copy is appended under Srcfile's element named root. If no such element exists,
        ' down_xml_Nodes is Nothing, AppendChild fails, and under Resume Next that entry is
        ' silently dropped.
        For Each xmlNode In xmlNodeList
            this_UpType = xmlNode.Attributes.GetNamedItem("up_type").Value

            If Trim(UCase(this_UpType)) = UCase("W") Then
                If InStr(1, UCase(xmlNode.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                    If Trim(UCase(xmlNode.Attributes.GetNamedItem("up_devlang").Value)) = Trim(UCase("1")) Then
                        user_del_xml = xmlNode
                        down_xml_Nodes = XmlDoc_up.SelectSingleNode("root")
                        ' A new element is built in XmlDoc_up and each attribute is recreated
                        ' there by name and value, because a node belonging to one XmlDocument
                        ' cannot be appended to another directly. Only attributes are carried
                        ' over; any child nodes or text of the source entry are not.
                        del_xmlnodeatt = XmlDoc_up.CreateNode(Xml.XmlNodeType.Element, "user_update", "")
                        xmlNodeAttr = del_xmlnodeatt.Attributes

                        For i = 0 To user_del_xml.Attributes.Count - 1
                            trees = XmlDoc_up.CreateAttribute((user_del_xml.Attributes(i).Name))
                            trees.Value = user_del_xml.Attributes(i).Value
                            xmlNodeAttr.SetNamedItem(trees)
                        Next
                        down_xml_Nodes.AppendChild(del_xmlnodeatt)
                    End If

                Else

                    user_del_xml = xmlNode
                    down_xml_Nodes = XmlDoc_up.SelectSingleNode("root")
                    del_xmlnodeatt = XmlDoc_up.CreateNode(Xml.XmlNodeType.Element, "user_update", "")
                    xmlNodeAttr = del_xmlnodeatt.Attributes

                    For i = 0 To user_del_xml.Attributes.Count - 1
                        trees = XmlDoc_up.CreateAttribute((user_del_xml.Attributes(i).Name))
                        trees.Value = user_del_xml.Attributes(i).Value
                        xmlNodeAttr.SetNamedItem(trees)
                    Next
                    down_xml_Nodes.AppendChild(del_xmlnodeatt)
                End If
            ElseIf InStr(1, UCase(xmlNode.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                If Trim(UCase(xmlNode.Attributes.GetNamedItem("up_devlang").Value)) = Trim(UCase("1")) Then

                    user_del_xml = xmlNode
                    down_xml_Nodes = XmlDoc_up.SelectSingleNode("root")
                    del_xmlnodeatt = XmlDoc_up.CreateNode(Xml.XmlNodeType.Element, "user_update", "")
                    xmlNodeAttr = del_xmlnodeatt.Attributes

                    For i = 0 To user_del_xml.Attributes.Count - 1
                        trees = XmlDoc_up.CreateAttribute((user_del_xml.Attributes(i).Name))
                        trees.Value = user_del_xml.Attributes(i).Value
                        xmlNodeAttr.SetNamedItem(trees)
                    Next
                    down_xml_Nodes.AppendChild(del_xmlnodeatt)
                End If
            End If
            System.Threading.Thread.Sleep(1)
        Next

        ' Merged entries were appended after the existing ones, so they come last in document
        ' order, and Xml_Temp_To_DownFile processes them in that order.
        XmlDoc_up.Save(Srcfile)
        System.Windows.Forms.Application.DoEvents()

        XmlDoc_old = Nothing
        XmlDoc_up = Nothing
        XmlDoc_os = Nothing
        XmlRoot = Nothing
        XmlRoot_up = Nothing
        xmlNodeList = Nothing
        xmlNodeList_1 = Nothing
        xmlNode = Nothing
        down_xml_Nodes = Nothing

    End Sub

    ''' <summary>
    ''' Builds up_down_tmp.xml, the updates that apply to this machine, from the merged up_temp.xml.
    ''' Each entry is filtered by OS, language, model, computer type and subsystem. It is then
    ''' tested by type against installed hardware keys (D), registry values or files (S), or patches
    ''' (W). A qualifying entry is compared with related entries already in up_down_tmp.xml and is
    ''' added, replaces one, or is dropped; additions also need Before_Status_Check to pass. Any
    ''' exception ends the method without saving.
    ''' </summary>
    Public Sub Xml_Temp_To_DownFile()

        Dim XmlDoc As New System.Xml.XmlDocument
        Dim down_xml_Doc As New System.Xml.XmlDocument
        Dim XmlDoc_downnew As New System.Xml.XmlDocument
        Dim XmlRoot, down_xml_root As System.Xml.XmlElement
        Dim xmlNodeList, down_xml_NodeList As Object
        Dim xmlNode, this_xml_Node, down_xml_Nodes As System.Xml.XmlNode
        Dim user_del_xml, down_del_xml, down_parent_xml As System.Xml.XmlNode
        Dim down_xml_rootNode, del_xmlnodeatt As System.Xml.XmlNode
        Dim xml_NodeAttr As System.Xml.XmlNamedNodeMap
        Dim down_xml_NodeAttr As System.Xml.XmlAttribute
        Dim this_down_Listid, this_down_type, this_Lang_ID As String
        Dim this_Up_Vds, After_Ver, CheckGoforward, Down_Ver_Field, Goforward_patch As String
        Dim this_now_Listid, this_now_Type, this_now_Vds, this_DownPath, this_DownFile As String
        Dim Attr_New_Bigo, t_NewStr, t_NewValue As String
        Dim RegVal As String
        Dim Bigo_SP() As String
        Dim User_Vds() As String
        Dim Up_Vds_Arr As Object
        Dim Prod_cnt, i_hwcnt, i_Idx As Short
        Dim this_FileDate As Date
        Dim goforward_Find As Boolean
        Dim Goforward_Patch_Check As Boolean

        this_DownFile = ""
        Goforward_Patch_Check = False
        ' From here on, any exception jumps to Err_Exit_ReDown and the method ends without saving
        ' up_down_tmp.xml. This includes reading .Value from an attribute that GetNamedItem did
        ' not find. One entry lacking any attribute read below therefore discards the whole pass.
        On Error GoTo Err_Exit_ReDown

        down_xml_Nodes = Nothing
        ' NewCreate_XmlFile runs on up_down_tmp.xml before it is loaded. The code afterwards
        ' expects that document to have an element named root, because new entries are appended
        ' under it.
        NewCreate_XmlFile(Inst_Path_V_User & "up_down_tmp.xml")
        System.Windows.Forms.Application.DoEvents()
        XmlDoc.Load(Inst_Path_V_User & "up_temp.xml")
        down_xml_Doc.Load(Inst_Path_V_User & "up_down_tmp.xml")
        XmlRoot = XmlDoc.DocumentElement
        xmlNodeList = XmlDoc.SelectNodes("//user_update")

        ' Entries are processed in up_temp.xml document order. Each accepted entry is written into
        ' down_xml_Doc at once, so later entries are compared against earlier ones from this pass
        ' as well as against what the loaded file already held.
        For Each xmlNode In xmlNodeList

            this_down_Listid = xmlNode.Attributes.GetNamedItem("up_listid").Value

            ' These per-entry results are reset so one entry's outcome cannot carry over to the
            ' next.
            Goforward_Patch_Check = False
            this_Up_Vds = ""
            After_Ver = ""
            this_now_Vds = ""
            this_now_Type = ""
            goforward_Find = False

            ' An entry with an empty up_listid is skipped entirely.
            If Not this_down_Listid = "" Then

                ' Language selection mirrors Server_Get_Xml_Clear. Entries that came from the
                ' default-language catalogue (type W without up_devlang, or any type with
                ' up_devlang "1") must name User_Def_Lang_ID in up_lang; all others must name
                ' User_Lang_ID. For example, a D entry with up_devlang "0" is checked against
                ' User_Lang_ID, and a W entry without up_devlang against User_Def_Lang_ID.
                If Trim(UCase(xmlNode.Attributes.GetNamedItem("up_type").Value)) = Trim(UCase("W")) Then
                    If InStr(1, UCase(xmlNode.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                        If Trim(UCase(xmlNode.Attributes.GetNamedItem("up_devlang").Value)) = Trim(UCase("1")) Then
                            this_Lang_ID = User_Def_Lang_ID
                        Else
                            this_Lang_ID = User_Lang_ID
                        End If
                    Else
                        this_Lang_ID = User_Def_Lang_ID
                    End If
                Else
                    If InStr(1, UCase(xmlNode.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                        If Trim(UCase(xmlNode.Attributes.GetNamedItem("up_devlang").Value)) = Trim(UCase("1")) Then
                            this_Lang_ID = User_Def_Lang_ID
                        Else
                            this_Lang_ID = User_Lang_ID
                        End If
                    Else
                        this_Lang_ID = User_Lang_ID
                    End If

                End If

                ' All four tests are case-insensitive substring checks, so up_os may list several
                ' systems, and up_model passes when it contains the model name or equals ALL.
                ' Because And rather than AndAlso is used, all four attributes are read even after
                ' one test fails. An empty User_Os, language id or User_Type matches every entry,
                ' since InStr with an empty search string returns its start position.
                If InStr(1, UCase(xmlNode.Attributes.GetNamedItem("up_os").Value), UCase(User_Os)) > 0 And _
                                InStr(1, UCase(xmlNode.Attributes.GetNamedItem("up_lang").Value), UCase(this_Lang_ID)) > 0 And _
                                (InStr(1, UCase(xmlNode.Attributes.GetNamedItem("up_model").Value), UCase(User_Giljabi_Model)) > 0 Or UCase(xmlNode.Attributes.GetNamedItem("up_model").Value) = "ALL") And _
                                InStr(1, UCase(xmlNode.Attributes.GetNamedItem("up_comtype").Value), UCase(User_Type)) > 0 Then

                    ' An up_model_sysid of "0" accepts any subsystem. Otherwise it must contain
                    ' User_Giljabi_Subsys, or the entry is skipped without further checks.
                    If UCase(xmlNode.Attributes.GetNamedItem("up_model_sysid").Value) = "0" Then
                    ElseIf InStr(1, UCase(xmlNode.Attributes.GetNamedItem("up_model_sysid").Value), UCase(User_Giljabi_Subsys)) > 0 Then

                    Else
                        GoTo try_next
                    End If

                    ' this_xml_Node keeps the current entry for the i_Idx = 0 branch below, which
                    ' copies its attributes into the down document.
                    this_xml_Node = xmlNode

                    this_down_type = xmlNode.Attributes.GetNamedItem("up_type").Value
                    this_Up_Vds = xmlNode.Attributes.GetNamedItem("up_typevds").Value
                    After_Ver = xmlNode.Attributes.GetNamedItem("up_typever").Value
                    CheckGoforward = xmlNode.Attributes.GetNamedItem("up_typemodel").Value
                    Down_Ver_Field = xmlNode.Attributes.GetNamedItem("up_typever_field").Value
                    Goforward_patch = xmlNode.Attributes.GetNamedItem("up_patch").Value

                    ' When up_typemodel is empty, no applicability test runs, goforward_Find stays
                    ' False, and the entry is not added.
                    If Not CheckGoforward = "" Then

                        Select Case UCase(this_down_type)
                            Case "D"
                                ' The loop runs up to HWKey_Count inclusive, so HwKey_id_Array and
                                ' HwKey_Ver_Array need HWKey_Count + 1 items. For each key it
                                ' first tries a direct match, up_typevds containing the whole key.
                                ' The labels stand in for nested Ifs: try_win applies the version
                                ' rule to a matched key, try_win_pci tries weaker matches, and
                                ' try_next_xml moves to the next key. The first key that passes
                                ' the version rule ends the loop with goforward_Find True.
                                For Prod_cnt = 0 To HWKey_Count
                                    If InStr(1, UCase(this_Up_Vds), UCase(HwKey_id_Array(Prod_cnt))) > 0 Then
                                        Current_VDSKey_Value = UCase(HwKey_id_Array(Prod_cnt))
                                        GoTo try_win
                                    End If
                                    GoTo try_win_pci
try_win:
                                    ' Compares up_typever with the matched key's installed
                                    ' version. A result of 1 qualifies outright; a result of 0
                                    ' qualifies only when up_patch is 0, 1 or 2. Either way, one
                                    ' further test must hold: up_typever_field is "0", the
                                    ' installed version is "0", or up_typever_field contains the
                                    ' installed version as a substring. Example: field "1.0,1.1"
                                    ' with installed "1.1" passes, while field "1.2" does not;
                                    ' being a substring test, installed "1.1" also passes field
                                    ' "1.10".
                                    If g_Check_VerString(After_Ver, HwKey_Ver_Array(Prod_cnt)) = 1 Then
                                        If Down_Ver_Field = "0" Then
                                            goforward_Find = True
                                            Exit For
                                        ElseIf HwKey_Ver_Array(Prod_cnt) = "0" Then
                                            goforward_Find = True
                                            Exit For
                                        ElseIf InStr(1, Down_Ver_Field, HwKey_Ver_Array(Prod_cnt)) > 0 Then
                                            goforward_Find = True
                                            Exit For
                                        End If
                                    ElseIf g_Check_VerString(After_Ver, HwKey_Ver_Array(Prod_cnt)) = 0 Then
                                        If Goforward_patch = "0" Or Goforward_patch = "1" Or Goforward_patch = "2" Then
                                            If Goforward_patch = "0" Then
                                                Goforward_Patch_Check = True
                                            End If
                                            If Down_Ver_Field = "0" Then
                                                goforward_Find = True
                                                Exit For
                                            ElseIf HwKey_Ver_Array(Prod_cnt) = "0" Then
                                                goforward_Find = True
                                                Exit For
                                            ElseIf InStr(1, Down_Ver_Field, HwKey_Ver_Array(Prod_cnt)) > 0 Then
                                                goforward_Find = True
                                                Exit For
                                            End If
                                        End If
                                    End If
                                    GoTo try_next_xml
try_win_pci:
                                    ' Weaker PCI matching, tried only when up_typevds contains
                                    ' PCI\ and the key begins with PCI. If up_typevds mentions
                                    ' subsys, the whole key must appear in it, and
                                    ' Current_VDSKey_Value takes the key's first 37 characters.
                                    ' Otherwise only the key's first 21 characters need to appear,
                                    ' and they become Current_VDSKey_Value. For example, a
                                    ' 60-character key is then matched by its first 21 characters
                                    ' alone. When neither holds, the key is skipped without trying
                                    ' the comma list below.
                                    If InStr(1, this_Up_Vds, "PCI\", vbTextCompare) > 0 And Left(UCase(HwKey_id_Array(Prod_cnt)), 3) = UCase("PCI") Then
                                        If InStr(1, UCase(this_Up_Vds), UCase("subsys")) > 0 Then
                                            If InStr(1, UCase(this_Up_Vds), UCase(HwKey_id_Array(Prod_cnt))) > 0 Then
                                                Current_VDSKey_Value = Left(UCase(HwKey_id_Array(Prod_cnt)), 37)
                                                GoTo try_win
                                            End If
                                        Else
                                            If InStr(1, UCase(this_Up_Vds), UCase(Left(HwKey_id_Array(Prod_cnt), 21))) > 0 Then
                                                Current_VDSKey_Value = Left(UCase(HwKey_id_Array(Prod_cnt)), 21)
                                                GoTo try_win
                                            End If
                                        End If
                                        GoTo try_next_xml
                                    End If
                                    ' For keys and lists outside the PCI case, up_typevds is
                                    ' treated as a comma-separated list. The first non-blank
                                    ' element that the key contains is a match, and that element,
                                    ' uppercased but not trimmed, becomes Current_VDSKey_Value.
                                    ' Example: "USB\A,USB\B" against the key "USB\B&REV" matches
                                    ' on the second element and stores "USB\B".
                                    User_Vds = Split(this_Up_Vds, ",")
                                    Up_Vds_Arr = Split(this_Up_Vds, ",")

                                    For i_hwcnt = 0 To UBound(Up_Vds_Arr)
                                        If Not User_Vds(i_hwcnt).Trim = "" Then
                                            If InStr(1, UCase(HwKey_id_Array(Prod_cnt)), UCase(User_Vds(i_hwcnt))) > 0 Then
                                                Current_VDSKey_Value = UCase(User_Vds(i_hwcnt))
                                                GoTo try_win
                                            End If
                                        End If
                                    Next
try_next_xml:
                                Next

                            Case "S"
                                ' S entries describe their install test with up_install_con (reg
                                ' or file), up_install_str and up_install_value. W entries load
                                ' their own three values and jump to try_sw_check, so both types
                                ' share the evaluation below.
                                Attr_New_Bigo = xmlNode.Attributes.GetNamedItem("up_install_con").Value
                                t_NewStr = xmlNode.Attributes.GetNamedItem("up_install_str").Value
                                t_NewValue = xmlNode.Attributes.GetNamedItem("up_install_value").Value
try_sw_check:
                                Select Case UCase(Attr_New_Bigo)
                                    Case UCase("reg")
                                        ' A reg test containing a comma is "registry
                                        ' path,version". sw_Install_Detect reads the value at the
                                        ' path, and the text after the comma is compared with it.
                                        ' Unlike the D branch, any positive result qualifies,
                                        ' while a result of 0 qualifies only for up_patch 0, 1 or
                                        ' 2. Then one of the three up_typever_field tests must
                                        ' hold, using the registry value in place of the driver
                                        ' version.
                                        If InStr(1, t_NewStr, ",", vbTextCompare) > 0 Then
                                            Bigo_SP = Split(t_NewStr, ",")

                                            RegVal = sw_Install_Detect(Bigo_SP(0))

                                            If g_Check_VerString(Trim(Bigo_SP(1)), RegVal) > 0 Then
                                                If Down_Ver_Field = "0" Then
                                                    goforward_Find = True
                                                End If
                                                If RegVal = "0" Then
                                                    goforward_Find = True
                                                End If
                                                If InStr(1, Down_Ver_Field, RegVal) > 0 Then
                                                    goforward_Find = True
                                                End If
                                            End If

                                            If g_Check_VerString(Trim(Bigo_SP(1)), RegVal) = 0 Then
                                                If Goforward_patch = "0" Or Goforward_patch = "1" Or Goforward_patch = "2" Then
                                                    If Goforward_patch = "0" Then
                                                        Goforward_Patch_Check = True
                                                    End If
                                                    If Down_Ver_Field = "0" Then
                                                        goforward_Find = True
                                                    End If
                                                    If RegVal = "0" Then
                                                        goforward_Find = True
                                                    End If
                                                    If InStr(1, Down_Ver_Field, RegVal) > 0 Then
                                                        goforward_Find = True
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' Without a comma the reg test is a presence check. A
                                            ' DeviceType string is answered by Get_Devicetype("1",
                                            ' value), and any other string by
                                            ' sw_Install_regKeyFind. The entry qualifies when that
                                            ' call returns False; up_patch and up_typever_field
                                            ' play no part.
                                            If InStr(1, UCase(t_NewStr), UCase("DeviceType")) > 0 Then
                                                If Get_Devicetype("1", Trim(t_NewValue)) = False Then
                                                    goforward_Find = True
                                                End If
                                            Else
                                                If sw_Install_regKeyFind(Trim(t_NewStr)) = False Then
                                                    goforward_Find = True
                                                End If
                                            End If

                                        End If

                                    Case UCase("file")
                                        Select Case Trim(UCase(t_NewStr))
                                            Case UCase("find")
                                                Bigo_SP = Split(t_NewValue, ",")

                                                Select Case Trim(UCase(Bigo_SP(0)))
                                                    Case UCase("%reg%")
                                                        this_DownFile = sw_Install_Detect(Bigo_SP(2)) & Bigo_SP(1)

                                                    Case UCase("%systemroot%"), UCase("%windir%")
                                                        this_DownFile = Trim(g_Get_WindowsDir) & Bigo_SP(1)
                                                    Case UCase("%system32root%")
                                                        this_DownFile = Win_Sysdir & Bigo_SP(1)
                                                    Case UCase("%programfiles%")
                                                        this_DownFile = Environ("programfiles") & Bigo_SP(1)
                                                    Case UCase("%root%")
                                                        this_DownFile = Left(Trim(g_Get_WindowsDir), 3) & Bigo_SP(1)

                                                    Case UCase("%downpath%")
                                                        this_DownFile = Inst_Path & "update\" & this_down_Listid & Bigo_SP(1)

                                                    Case UCase("%system64root%")
                                                        this_DownFile = Win_Sys64dir & Bigo_SP(1)

                                                End Select

                                                ' A single-part value such as "%windir%\x.dll"
                                                ' matches no Case, because the token must be the
                                                ' whole first part. This line handles it by
                                                ' uppercasing the string and putting the Windows
                                                ' folder in place of %WINDIR%, which gives the
                                                ' Windows folder followed by \X.DLL.
                                                If InStr(UCase(Trim(Bigo_SP(0))), UCase("%windir%"), vbTextCompare) > 0 And UBound(Bigo_SP) = 0 Then
                                                    this_DownFile = Replace(UCase(Bigo_SP(0)), UCase("%windir%"), Trim(g_Get_WindowsDir), 1, -1, CompareMethod.Binary)
                                                End If

                                                ' A missing file qualifies the entry whatever its
                                                ' up_patch; an existing file qualifies it only for
                                                ' up_patch 0, 1 or 2. An unknown token leaves
                                                ' this_DownFile unchanged, and an empty path skips
                                                ' the test.
                                                If Not this_DownFile = "" Then
                                                    If g_Exist_File(this_DownFile) Then
                                                        If Goforward_patch = "0" Or Goforward_patch = "1" Or Goforward_patch = "2" Then
                                                            If Goforward_patch = "0" Then
                                                                Goforward_Patch_Check = True
                                                            End If

                                                            goforward_Find = True
                                                        End If
                                                    Else
                                                        goforward_Find = True
                                                    End If
                                                End If
                                            Case UCase("ver"), UCase("date")

                                                ' ver and date use "token,relative path,expected
                                                ' value[,registry path]". For %reg% the registry
                                                ' path therefore moves to the fourth part, because
                                                ' the third now holds the value to compare.
                                                Bigo_SP = Split(t_NewValue, ",")

                                                Select Case Trim(UCase(Bigo_SP(0)))
                                                    Case UCase("%reg%")
                                                        this_DownFile = sw_Install_Detect(Bigo_SP(3)) & Bigo_SP(1)

                                                    Case UCase("%systemroot%"), UCase("%windir%")
                                                        this_DownFile = Trim(g_Get_WindowsDir) & Bigo_SP(1)
                                                    Case UCase("%system32root%")
                                                        this_DownFile = Win_Sysdir & Bigo_SP(1)
                                                    Case UCase("%programfiles%")
                                                        this_DownFile = Environ("programfiles") & Bigo_SP(1)

                                                    Case UCase("%root%")
                                                        this_DownFile = Left(Trim(g_Get_WindowsDir), 3) & Bigo_SP(1)
                                                    Case UCase("%downpath%")
                                                        this_DownFile = Inst_Path & "update\" & this_down_Listid & Bigo_SP(1)
                                                    Case UCase("%system64root%")
                                                        this_DownFile = Win_Sys64dir & Bigo_SP(1)

                                                End Select

                                                If InStr(UCase(Trim(Bigo_SP(0))), UCase("%windir%"), vbTextCompare) > 0 And UBound(Bigo_SP) = 0 Then
                                                    this_DownFile = Replace(UCase(Bigo_SP(0)), UCase("%windir%"), Trim(g_Get_WindowsDir), 1, -1, CompareMethod.Binary)
                                                End If

                                                If Not this_DownFile = "" Then
                                                    ' For date, the file's modification time is
                                                    ' formatted as yyyymmddhhmm, a 12-digit string in
                                                    ' which mm after hh means minutes; a missing file
                                                    ' gives "0". For ver, g_Get_FileVersion supplies the
                                                    ' value. The rest follows the reg branch, except
                                                    ' that only a result of exactly 1 qualifies
                                                    ' outright.
                                                    If Trim(UCase(t_NewStr)) = UCase("date") Then
                                                        If g_Exist_File(this_DownFile) Then
                                                            this_FileDate = FileDateTime(this_DownFile)
                                                            RegVal = VB6.Format((this_FileDate), "yyyymmddhhmm")
                                                        Else
                                                            RegVal = "0"
                                                        End If
                                                    Else
                                                        RegVal = g_Get_FileVersion(this_DownFile)
                                                    End If
                                                    If g_Check_VerString(Bigo_SP(2), RegVal) = 1 Then
                                                        If Down_Ver_Field = "0" Then
                                                            goforward_Find = True
                                                        End If
                                                        If RegVal = "0" Then
                                                            goforward_Find = True
                                                        End If
                                                        If InStr(1, Down_Ver_Field, RegVal) > 0 Then
                                                            goforward_Find = True
                                                        End If
                                                    End If

                                                    If g_Check_VerString(Bigo_SP(2), RegVal) = 0 Then
                                                        If Goforward_patch = "0" Or Goforward_patch = "1" Or Goforward_patch = "2" Then
                                                            If Goforward_patch = "0" Then
                                                                Goforward_Patch_Check = True
                                                            End If
                                                            If Down_Ver_Field = "0" Then
                                                                goforward_Find = True
                                                            End If
                                                            If RegVal = "0" Then
                                                                goforward_Find = True
                                                            End If
                                                            If InStr(1, Down_Ver_Field, RegVal) > 0 Then
                                                                goforward_Find = True
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                        End Select

                                End Select
                            ' A W entry with an empty up_install_str is tested by
                            ' Check_Install_Patch on up_typevds and qualifies when that returns
                            ' False. Otherwise the GoTo reuses the S evaluation at try_sw_check
                            ' with this entry's values.
                            Case "W"
                                Attr_New_Bigo = xmlNode.Attributes.GetNamedItem("up_install_con").Value
                                t_NewStr = xmlNode.Attributes.GetNamedItem("up_install_str").Value
                                t_NewValue = xmlNode.Attributes.GetNamedItem("up_install_value").Value

                                If t_NewStr = "" Then

                                    If Check_Install_Patch(Trim(this_Up_Vds)) = False Then
                                        goforward_Find = True
                                    End If

                                Else
                                    GoTo try_sw_check
                                End If

                        End Select
                    End If

                    ' i_Idx records how the qualifying entry relates to entries already in
                    ' down_xml_Doc: 0 means nothing related exists and the entry is added, 1 means
                    ' a related entry is replaced, and 2 means a related entry is kept. The node
                    ' list is fetched afresh for each entry so that entries added earlier in this
                    ' pass are included.
                    If goforward_Find = True Then
                        i_Idx = 0

                        this_down_type = xmlNode.Attributes.GetNamedItem("up_type").Value

                        down_xml_root = down_xml_Doc.DocumentElement
                        down_xml_NodeList = down_xml_Doc.SelectNodes("//user_update")

                        Select Case UCase(this_down_type)
                            Case "D"
                                For Each down_xml_Nodes In down_xml_NodeList
                                    this_now_Vds = down_xml_Nodes.Attributes.GetNamedItem("up_typevds").Value
                                    this_now_Type = down_xml_Nodes.Attributes.GetNamedItem("up_typever").Value
                                    this_now_Listid = down_xml_Nodes.Attributes.GetNamedItem("up_listid").Value
                                    this_DownPath = down_xml_Nodes.Attributes.GetNamedItem("up_patch").Value

                                    ' D entries are related when both the stored and the new
                                    ' up_typevds contain Current_VDSKey_Value. The stored value is
                                    ' uppercased before the search; Current_VDSKey_Value is
                                    ' uppercased wherever this method sets it, so the comparison
                                    ' ignores case.
                                    If InStr(1, UCase(this_now_Vds), Current_VDSKey_Value) > 0 And InStr(1, UCase(this_Up_Vds), Current_VDSKey_Value) > 0 Then
                                        i_Idx = 2
                                        ' Replacement depends on the new and stored up_patch
                                        ' values. Comparing the new up_typever with the stored one
                                        ' must give above 0 for the pairs new 0/stored 0, new
                                        ' 2/stored 0 and new 2/stored 2; every other pair of 0, 1
                                        ' and 2 also accepts 0. Example: new patch 1, stored patch
                                        ' 2, equal versions gives a replacement. The first related
                                        ' entry decides. With any other new up_patch there is no
                                        ' Exit For, so any related entry just leaves i_Idx at 2.
                                        Select Case Goforward_patch
                                            Case "0"
                                                Select Case this_DownPath
                                                    Case "0"
                                                        If g_Check_VerString(After_Ver, this_now_Type) > 0 Then
                                                            i_Idx = 1
                                                        End If
                                                    Case "1"
                                                        If g_Check_VerString(After_Ver, this_now_Type) >= 0 Then
                                                            i_Idx = 1
                                                        End If
                                                    Case "2"
                                                        If g_Check_VerString(After_Ver, this_now_Type) >= 0 Then
                                                            i_Idx = 1
                                                        End If
                                                End Select
                                                Exit For
                                            Case "1"
                                                Select Case this_DownPath
                                                    Case "0"
                                                        If g_Check_VerString(After_Ver, this_now_Type) >= 0 Then
                                                            i_Idx = 1
                                                        End If
                                                    Case "1"
                                                        If g_Check_VerString(After_Ver, this_now_Type) >= 0 Then
                                                            i_Idx = 1
                                                        End If
                                                    Case "2"
                                                        If g_Check_VerString(After_Ver, this_now_Type) >= 0 Then
                                                            i_Idx = 1
                                                        End If
                                                End Select
                                                Exit For
                                            Case "2"
                                                Select Case this_DownPath
                                                    Case "0"
                                                        If g_Check_VerString(After_Ver, this_now_Type) > 0 Then
                                                            i_Idx = 1
                                                        End If
                                                    Case "1"
                                                        If g_Check_VerString(After_Ver, this_now_Type) >= 0 Then
                                                            i_Idx = 1
                                                        End If
                                                    Case "2"
                                                        If g_Check_VerString(After_Ver, this_now_Type) > 0 Then
                                                            i_Idx = 1
                                                        End If
                                                End Select
                                                Exit For
                                        End Select
                                    End If
                                Next

                            Case "S"
                                For Each down_xml_Nodes In down_xml_NodeList
                                    this_now_Vds = down_xml_Nodes.Attributes.GetNamedItem("up_typevds").Value
                                    this_now_Type = down_xml_Nodes.Attributes.GetNamedItem("up_typever").Value
                                    this_now_Listid = down_xml_Nodes.Attributes.GetNamedItem("up_listid").Value
                                    this_DownPath = down_xml_Nodes.Attributes.GetNamedItem("up_patch").Value
                                    ' S entries are related when their up_typevds strings are
                                    ' equal ignoring case; the same patch table as for D then
                                    ' decides.
                                    If UCase(this_Up_Vds) = UCase(this_now_Vds) Then
                                        i_Idx = 2
                                        Select Case Goforward_patch
                                            Case "0"
                                                Select Case this_DownPath
                                                    Case "0"
                                                        If g_Check_VerString(After_Ver, this_now_Type) > 0 Then
                                                            i_Idx = 1
                                                        End If
                                                    Case "1"
                                                        If g_Check_VerString(After_Ver, this_now_Type) >= 0 Then
                                                            i_Idx = 1
                                                        End If
                                                    Case "2"
                                                        If g_Check_VerString(After_Ver, this_now_Type) >= 0 Then
                                                            i_Idx = 1
                                                        End If
                                                End Select
                                                Exit For
                                            Case "1"
                                                Select Case this_DownPath
                                                    Case "0"
                                                        If g_Check_VerString(After_Ver, this_now_Type) >= 0 Then
                                                            i_Idx = 1
                                                        End If
                                                    Case "1"
                                                        If g_Check_VerString(After_Ver, this_now_Type) >= 0 Then
                                                            i_Idx = 1
                                                        End If
                                                    Case "2"
                                                        If g_Check_VerString(After_Ver, this_now_Type) >= 0 Then
                                                            i_Idx = 1
                                                        End If
                                                End Select
                                                Exit For
                                            Case "2"
                                                Select Case this_DownPath
                                                    Case "0"
                                                        If g_Check_VerString(After_Ver, this_now_Type) > 0 Then
                                                            i_Idx = 1
                                                        End If
                                                    Case "1"
                                                        If g_Check_VerString(After_Ver, this_now_Type) >= 0 Then
                                                            i_Idx = 1
                                                        End If
                                                    Case "2"
                                                        If g_Check_VerString(After_Ver, this_now_Type) > 0 Then
                                                            i_Idx = 1
                                                        End If
                                                End Select
                                                Exit For
                                        End Select
                                    End If
                                Next
                            ' W entries are never replaced. A stored entry with the same
                            ' up_typevds and the same up_listid, both compared ignoring case, sets
                            ' i_Idx to 2 and the new entry is dropped; otherwise i_Idx stays 0 and
                            ' the entry is added.
                            Case "W"     'CPU,광디스크 정보
                                For Each down_xml_Nodes In down_xml_NodeList
                                    this_now_Vds = down_xml_Nodes.Attributes.GetNamedItem("up_typevds").Value
                                    this_now_Type = down_xml_Nodes.Attributes.GetNamedItem("up_typever").Value
                                    this_now_Listid = down_xml_Nodes.Attributes.GetNamedItem("up_listid").Value
                                    If UCase(this_Up_Vds) = UCase(this_now_Vds) AndAlso UCase(this_down_Listid) = UCase(this_now_Listid) Then
                                        i_Idx = 2

                                        Exit For
                                    End If
                                Next

                        End Select
                        Select Case i_Idx
                            Case 1
                                ' Replacement also needs Before_Status_Check to pass for this list
                                ' id, reading up_temp.xml because of the "1" argument.
                                ' down_xml_Nodes still refers to the related entry where the loop
                                ' above exited, so that entry is removed and a copy of the new one
                                ' is appended at the end under root.
                                If Before_Status_Check(this_down_Listid, "1") = True Then
                                    user_del_xml = xmlNode
                                    down_del_xml = down_xml_Nodes
                                    down_parent_xml = down_del_xml.ParentNode
                                    down_parent_xml.RemoveChild(down_del_xml)

                                    down_xml_rootNode = down_xml_Doc.SelectSingleNode("root")
                                    del_xmlnodeatt = down_xml_Doc.CreateNode(Xml.XmlNodeType.Element, "user_update", "")
                                    xml_NodeAttr = del_xmlnodeatt.Attributes
                                    ' Attributes are recreated one by one in down_xml_Doc, because
                                    ' nodes from another XmlDocument cannot be appended directly;
                                    ' only attributes are carried over. Prod_cnt serves as the
                                    ' index here after the D loop has finished with it.
                                    For Prod_cnt = 0 To user_del_xml.Attributes.Count - 1
                                        down_xml_NodeAttr = down_xml_Doc.CreateAttribute((user_del_xml.Attributes(Prod_cnt).Name))
                                        down_xml_NodeAttr.Value = user_del_xml.Attributes(Prod_cnt).Value
                                        xml_NodeAttr.SetNamedItem(down_xml_NodeAttr)
                                    Next
                                    down_xml_rootNode.AppendChild(del_xmlnodeatt)
                                End If

                            Case 2

                            ' When nothing related exists, the new entry is appended only if its
                            ' prerequisites in up_temp.xml pass. Otherwise it is left out, and for
                            ' most failing conditions Before_Status_Check records this through
                            ' BE_List_Detect.
                            Case 0
                                If Before_Status_Check(this_down_Listid, "1") = True Then
                                    down_xml_rootNode = down_xml_Doc.SelectSingleNode("root")
                                    del_xmlnodeatt = down_xml_Doc.CreateNode(Xml.XmlNodeType.Element, "user_update", "")
                                    xml_NodeAttr = del_xmlnodeatt.Attributes
                                    For Prod_cnt = 0 To this_xml_Node.Attributes.Count - 1
                                        down_xml_NodeAttr = down_xml_Doc.CreateAttribute((this_xml_Node.Attributes(Prod_cnt).Name))
                                        down_xml_NodeAttr.Value = this_xml_Node.Attributes(Prod_cnt).Value
                                        xml_NodeAttr.SetNamedItem(down_xml_NodeAttr)
                                    Next
                                    down_xml_rootNode.AppendChild(del_xmlnodeatt)
                                End If

                        End Select

                    End If
                End If
            End If

' try_next is also where a subsystem mismatch jumps to, so skipped entries get the same 1 ms pause
' as processed ones.
try_next:
            System.Threading.Thread.Sleep(1)
        Next

        ' Reached only when the loop completes; the error path below bypasses this save.
        down_xml_Doc.Save(Inst_Path_V_User & "up_down_tmp.xml")

        System.Windows.Forms.Application.DoEvents()

        XmlDoc_downnew = Nothing
        XmlDoc = Nothing
        XmlRoot = Nothing
        xmlNode = Nothing
        xmlNodeList = Nothing
        down_xml_Doc = Nothing
        down_xml_root = Nothing
        down_xml_Nodes = Nothing
        down_xml_NodeList = Nothing
        Exit Sub
' Any exception ends the method here. The file on disk keeps whatever it held after
' NewCreate_XmlFile ran, and the entries built in memory are lost.
Err_Exit_ReDown:
    End Sub

    ''' <summary>
    ''' Rebuilds up_list_1.xml from up_down_tmp.xml. Each entry not yet listed with the same id and
    ''' patch is re-tested for need on this machine, checked against the user's excluded classes,
    ''' and passed to Append_UpList_Xmlfile. The tests repeat those of Xml_Temp_To_DownFile but are
    ''' stricter on equal versions: a 0 result counts only for up_patch 1 or 2, and up_typever_field
    ''' is not consulted. Returns True when at least one entry was passed on. Errors are not
    ''' handled, so a missing attribute raises to the caller.
    ''' </summary>
    Public Function Downxml_Update_Check() As Boolean
        Dim Goforward_ListId, Goforward_Date, Goforward_vds, Goforward_patch, Goforward_Type, Goforward_TypeVer, Goforward_TypeModel As String
        Dim Get_DownFile As String
        Dim xmlRoot As Xml.XmlElement
        Dim xmlFileList As Object
        Dim xmlNode As Xml.XmlNode
        Dim User_Vds() As String
        Dim Up_Vds_Arr As Object
        Dim Prod_cnt, i_hwcnt As Short
        Dim exclude_cnt As Integer
        Dim exclude_Check As Integer
        Dim this_updowncheck As Boolean
        Dim key_search As String
        Dim Installed_Vds() As String
        Dim RegVal As String
        Dim Down_FileDate As Date
        Dim after_strForBigo, reg_install_Store, reg_install_StrValue As String

        Dim up_down_XMLDoc As New System.Xml.XmlDocument
        Get_DownFile = ""
        Dim up_hide_Exclude As New System.Xml.XmlDocument

        ' The list is deleted and recreated on every call, so Updatexml_Listid_Check below only
        ' sees items added earlier in this same pass. An entry repeated in up_down_tmp.xml with
        ' the same id and patch is therefore listed once.
        If g_Exist_File(Inst_Path_V_User & "up_list_1.xml") Then
            SetAttr(Inst_Path_V_User & "up_list_1.xml", FileAttribute.Normal)
            Kill(Inst_Path_V_User & "up_list_1.xml")
        End If
        NewCreate_XmlFile(Inst_Path_V_User & "up_list_1.xml")
        up_down_XMLDoc.Load(Inst_Path_V_User & "up_down_tmp.xml")

        Downxml_Update_Check = False

        xmlRoot = up_down_XMLDoc.DocumentElement
        xmlFileList = up_down_XMLDoc.SelectNodes("//user_update")

        For Each xmlNode In xmlFileList
            this_updowncheck = False
            Goforward_ListId = xmlNode.Attributes.GetNamedItem("up_listid").Value
            Goforward_patch = xmlNode.Attributes.GetNamedItem("up_patch").Value

            If Not Goforward_ListId = "" Then

                If Updatexml_Listid_Check(Goforward_ListId, Goforward_patch) = False Then

                    Goforward_TypeModel = xmlNode.Attributes.GetNamedItem("up_typemodel").Value
                    Goforward_TypeVer = xmlNode.Attributes.GetNamedItem("up_typever").Value
                    Goforward_vds = xmlNode.Attributes.GetNamedItem("up_typevds").Value
                    Goforward_Type = xmlNode.Attributes.GetNamedItem("up_type").Value
                    key_search = xmlNode.Attributes.GetNamedItem("up_class").Value

                    ' Entries with an empty up_typemodel skip the tests and also never reach
                    ' Append_UpList_Xmlfile, because the exclusion lookup and the append sit
                    ' inside this If.
                    If Not Goforward_TypeModel = "" Then

                        Select Case UCase(Goforward_Type)
                            Case "D"
                                ' Uses the same key matching as Xml_Temp_To_DownFile (direct, PCI
                                ' prefix, comma list) but does not record which key matched. A
                                ' comparison result of 1 marks the entry needed; 0 does so only
                                ' for up_patch 1 or 2.
                                For Prod_cnt = 0 To HWKey_Count
                                    If InStr(1, UCase(Goforward_vds), UCase(HwKey_id_Array(Prod_cnt))) > 0 Then
                                        GoTo try_win
                                    End If
                                    GoTo try_win_pci
try_win:
                                    If g_Check_VerString(Goforward_TypeVer, HwKey_Ver_Array(Prod_cnt)) = 1 Then
                                        this_updowncheck = True
                                        Exit For
                                    ElseIf g_Check_VerString(Goforward_TypeVer, HwKey_Ver_Array(Prod_cnt)) = 0 Then
                                        If Goforward_patch = "1" Or Goforward_patch = "2" Then
                                            this_updowncheck = True
                                            Exit For
                                        End If

                                    End If
                                    GoTo try_next_xml
try_win_pci:
                                    If InStr(1, Goforward_vds, "PCI\", vbTextCompare) > 0 And Left(UCase(HwKey_id_Array(Prod_cnt)), 3) = UCase("PCI") Then
                                        If InStr(1, UCase(Goforward_vds), UCase("subsys")) > 0 Then
                                            If InStr(1, UCase(Goforward_vds), UCase(HwKey_id_Array(Prod_cnt))) > 0 Then
                                                GoTo try_win

                                            End If
                                        Else
                                            If InStr(1, UCase(Goforward_vds), UCase(Left(HwKey_id_Array(Prod_cnt), 21))) > 0 Then
                                                GoTo try_win
                                            End If
                                        End If

                                        GoTo try_next_xml
                                    End If

                                    User_Vds = Split(Goforward_vds, ",")
                                    Up_Vds_Arr = Split(Goforward_vds, ",")

                                    For i_hwcnt = 0 To UBound(Up_Vds_Arr)
                                        If Not User_Vds(i_hwcnt).Trim = "" Then
                                            If InStr(1, UCase(HwKey_id_Array(Prod_cnt)), UCase(User_Vds(i_hwcnt))) > 0 Then
                                                GoTo try_win

                                            End If
                                        End If
                                    Next
try_next_xml:
                                Next

                            Case "S"
                                after_strForBigo = xmlNode.Attributes.GetNamedItem("up_install_con").Value
                                reg_install_Store = xmlNode.Attributes.GetNamedItem("up_install_str").Value
                                reg_install_StrValue = xmlNode.Attributes.GetNamedItem("up_install_value").Value
try_sw_check:
                                Select Case UCase(after_strForBigo)
                                    Case UCase("reg")
                                        ' In the path,version form, any positive result marks the
                                        ' entry needed, and a result of 0 only for up_patch 1 or
                                        ' 2.
                                        If InStr(1, reg_install_Store, ",", vbTextCompare) > 0 Then
                                            Installed_Vds = Split(reg_install_Store, ",")
                                            RegVal = sw_Install_Detect(Installed_Vds(0))

                                            If g_Check_VerString(Trim(Installed_Vds(1)), RegVal) > 0 Then

                                                this_updowncheck = True

                                            End If

                                            If g_Check_VerString(Trim(Installed_Vds(1)), RegVal) = 0 Then
                                                If Goforward_patch = "1" Or Goforward_patch = "2" Then
                                                    this_updowncheck = True
                                                End If

                                            End If

                                        Else
                                            ' Without a comma, the entry is needed when
                                            ' Get_Devicetype("1", value) or sw_Install_regKeyFind
                                            ' returns False.
                                            If InStr(1, UCase(reg_install_Store), UCase("DeviceType")) > 0 Then
                                                If Get_Devicetype("1", Trim(reg_install_StrValue)) = False Then
                                                    this_updowncheck = True

                                                End If

                                            Else
                                                If sw_Install_regKeyFind(Trim(reg_install_Store)) = False Then
                                                    this_updowncheck = True

                                                End If
                                            End If
                                        End If

                                    Case UCase("file")

                                        Select Case Trim(UCase(reg_install_Store))
                                            Case UCase("find")
                                                ' The path is resolved with the same token table as
                                                ' in Xml_Temp_To_DownFile. A missing file marks the
                                                ' entry needed; an existing one only for up_patch 1
                                                ' or 2.
                                                Installed_Vds = Split(reg_install_StrValue, ",")

                                                Select Case Trim(UCase(Installed_Vds(0)))
                                                    Case UCase("%reg%")
                                                        Get_DownFile = sw_Install_Detect(Installed_Vds(2)) & Installed_Vds(1)

                                                    Case UCase("%systemroot%"), UCase("%windir%")
                                                        Get_DownFile = Trim(g_Get_WindowsDir) & Installed_Vds(1)
                                                    Case UCase("%system32root%")
                                                        Get_DownFile = Win_Sysdir & Installed_Vds(1)
                                                    Case UCase("%programfiles%")
                                                        Get_DownFile = Environ("programfiles") & Installed_Vds(1)
                                                    Case UCase("%root%")
                                                        Get_DownFile = Left(Trim(g_Get_WindowsDir), 3) & Installed_Vds(1)

                                                    Case UCase("%downpath%")
                                                        Get_DownFile = Inst_Path & "update\" & Goforward_ListId & Installed_Vds(1)
                                                    Case UCase("%system64root%")
                                                        Get_DownFile = Win_Sys64dir & Installed_Vds(1)
                                                End Select

                                                If InStr(UCase(Trim(Installed_Vds(0))), UCase("%windir%"), vbTextCompare) > 0 And UBound(Installed_Vds) = 0 Then
                                                    Get_DownFile = Replace(UCase(Installed_Vds(0)), UCase("%windir%"), Trim(g_Get_WindowsDir), 1, -1, CompareMethod.Binary)
                                                End If

                                                If Not Get_DownFile = "" Then
                                                    If g_Exist_File(Get_DownFile) Then
                                                        If Goforward_patch = "1" Or Goforward_patch = "2" Then
                                                            this_updowncheck = True
                                                        End If
                                                    Else
                                                        this_updowncheck = True
                                                    End If
                                                End If

                                            Case UCase("ver"), UCase("date")

                                                Installed_Vds = Split(reg_install_StrValue, ",")
                                                Select Case Trim(UCase(Installed_Vds(0)))
                                                    Case UCase("%reg%")
                                                        Get_DownFile = sw_Install_Detect(Installed_Vds(3)) & Installed_Vds(1)
                                                    Case UCase("%systemroot%"), UCase("%windir%")
                                                        Get_DownFile = Trim(g_Get_WindowsDir) & Installed_Vds(1)
                                                    Case UCase("%system32root%")
                                                        Get_DownFile = Win_Sysdir & Installed_Vds(1)
                                                    Case UCase("%programfiles%")
                                                        Get_DownFile = Environ("programfiles") & Installed_Vds(1)
                                                    Case UCase("%root%")
                                                        Get_DownFile = Left(Trim(g_Get_WindowsDir), 3) & Installed_Vds(1)
                                                    Case UCase("%downpath%")
                                                        Get_DownFile = Inst_Path & "update\" & Goforward_ListId & Installed_Vds(1)
                                                    Case UCase("%system64root%")
                                                        Get_DownFile = Win_Sys64dir & Installed_Vds(1)
                                                End Select

                                                If InStr(UCase(Trim(Installed_Vds(0))), UCase("%windir%"), vbTextCompare) > 0 And UBound(Installed_Vds) = 0 Then
                                                    Get_DownFile = Replace(UCase(Installed_Vds(0)), UCase("%windir%"), Trim(g_Get_WindowsDir), 1, -1, CompareMethod.Binary)
                                                End If

                                                If Not Get_DownFile = "" Then
                                                    ' date uses the file's modification time as
                                                    ' yyyymmddhhmm, or "0" when the file is absent; ver
                                                    ' uses g_Get_FileVersion. A result of 1 against the
                                                    ' third part marks the entry needed, and 0 only for
                                                    ' up_patch 1 or 2.
                                                    If Trim(UCase(reg_install_Store)) = UCase("date") Then
                                                        If g_Exist_File(Get_DownFile) Then
                                                            Down_FileDate = FileDateTime(Get_DownFile)
                                                            RegVal = VB6.Format((Down_FileDate), "yyyymmddhhmm")
                                                        Else
                                                            RegVal = "0"
                                                        End If
                                                    Else
                                                        RegVal = g_Get_FileVersion(Get_DownFile)
                                                    End If
                                                    If g_Check_VerString(Installed_Vds(2), RegVal) = 1 Then
                                                        this_updowncheck = True
                                                    End If
                                                    If g_Check_VerString(Installed_Vds(2), RegVal) = 0 Then
                                                        If Goforward_patch = "1" Or Goforward_patch = "2" Then
                                                            this_updowncheck = True
                                                        End If
                                                    End If
                                                End If
                                        End Select

                                End Select

                            Case "W"

                                after_strForBigo = xmlNode.Attributes.GetNamedItem("up_install_con").Value
                                reg_install_Store = xmlNode.Attributes.GetNamedItem("up_install_str").Value
                                reg_install_StrValue = xmlNode.Attributes.GetNamedItem("up_install_value").Value
                                ' Same W rule as in Xml_Temp_To_DownFile: an empty up_install_str
                                ' lets Check_Install_Patch decide; otherwise the S evaluation is
                                ' reused via try_sw_check.
                                If reg_install_Store = "" Then

                                    If Check_Install_Patch(Trim(Goforward_vds)) = False Then

                                        this_updowncheck = True
                                    End If

                                Else
                                    GoTo try_sw_check

                                End If

                        End Select
                        ' exclude_cnt becomes 1 when up_alarmexcl.xml, under the application
                        ' folder's user\<sUserName> directory, has an item whose up_class equals
                        ' this entry's up_class ignoring case. The file is reloaded for every
                        ' entry. When it does not exist, every entry gets 0.
                        exclude_cnt = 0
                        If g_Exist_File(My.Application.Info.DirectoryPath & "\user\" & sUserName & "\up_alarmexcl.xml") Then
                            up_hide_Exclude.Load((My.Application.Info.DirectoryPath & "\user\" & sUserName & "\up_alarmexcl.xml"))
                            Dim root_xml_exclude As Xml.XmlElement
                            Dim exclude_class_xml As Object
                            Dim exclude_xml_Node As Xml.XmlNode
                            Dim up_Exclude_class As String
                            root_xml_exclude = up_down_XMLDoc.DocumentElement
                            exclude_class_xml = up_hide_Exclude.SelectNodes("//item")
                            For Each exclude_xml_Node In exclude_class_xml
                                up_Exclude_class = exclude_xml_Node.Attributes.GetNamedItem("up_class").Value
                                If UCase(key_search) = UCase(up_Exclude_class) Then
                                    exclude_cnt = 1
                                    Exit For

                                End If
                            Next
                        End If

                        ' The result is inverted: 0 when the tests found the update needed, 1 when
                        ' not. It becomes the item's setup attribute, and Append_UpList_Xmlfile
                        ' can only change it to 1.
                        exclude_Check = 1
                        If this_updowncheck = True Then exclude_Check = 0
                        Goforward_Date = xmlNode.Attributes.GetNamedItem("up_date").Value

                        ' Updatexml_Listid_Check has already excluded ids listed with the same
                        ' patch, so Append_UpList_Xmlfile's own duplicate check does not stop this
                        ' call, and each entry reaching it is written as a new item.
                        Append_UpList_Xmlfile(Goforward_ListId, Goforward_Date, Goforward_vds, Goforward_patch, Goforward_Type, Goforward_TypeVer, exclude_Check, exclude_cnt)
                        System.Windows.Forms.Application.DoEvents()

                        Downxml_Update_Check = True

                    End If
                End If
            End If
            System.Threading.Thread.Sleep(1)
        Next

        up_down_XMLDoc = Nothing
        xmlRoot = Nothing
        xmlNode = Nothing
        xmlFileList = Nothing

    End Function

    ''' <summary>
    ''' Appends one item to up_list_1.xml unless the first item with the same id (ignoring case) has
    ''' the same patch. The incoming setup value is forced to 1 in three cases: for non-W entries
    ''' with patch "0" or "1" when Updatexml_DetectId_Check in mode "2" returns False, or when
    ''' HW_PriInstall_Check returns "1"; and for any entry whose Before_Status_Check fails. A new
    ''' item starts with webselect, downselect, curselect and setupselect at 1, and download,
    ''' runsetup and setupsrc at 0. Get_UserUpdate_Check is then set True.
    ''' </summary>
    Public Sub Append_UpList_Xmlfile(ByRef parId As String, ByRef parDate As String, ByRef parDetectId As String, ByRef parPatch As String, _
                                     ByRef parType As String, ByRef parVer As String, ByVal parSetup As Integer, ByVal parExclude As Integer)
        Dim xmlRoot As Xml.XmlElement
        Dim xmlFileList As Object
        Dim xml_Attr As Xml.XmlAttribute
        Dim up_list_XMLDoc As New System.Xml.XmlDocument
        Dim down_list_XMLDoc As New System.Xml.XmlDocument
        Dim user_list_XMLDoc As New System.Xml.XmlDocument

        Dim xml_nodes, xml_root_node, xmlItem As Xml.XmlNode
        Dim NodeAttr As Xml.XmlNamedNodeMap
        Dim this_xml_Id, this_xml_Patch As String
        Dim this_exist_d As Boolean

        xml_nodes = Nothing
        up_list_XMLDoc.Load(Inst_Path_V_User & "up_list_1.xml")

        this_exist_d = False

        xmlRoot = up_list_XMLDoc.DocumentElement
        xmlFileList = up_list_XMLDoc.SelectNodes("//item")

        ' Only the first item with a matching id is examined. If its patch differs, a further item
        ' with the same id is appended, even if a later item carries the same patch.
        For Each xml_nodes In xmlFileList
            this_xml_Id = xml_nodes.Attributes.GetNamedItem("id").Value
            If UCase(this_xml_Id) = UCase(parId) Then
                this_exist_d = True
                Exit For
            End If
        Next
        If this_exist_d = True Then
            this_xml_Patch = xml_nodes.Attributes.GetNamedItem("patch").Value
            If parPatch = this_xml_Patch Then

            Else
                this_exist_d = False
            End If
        End If
        If this_exist_d = True Then

        Else
            ' W items skip the detect-id and priority checks; the type is compared trimmed and
            ' ignoring case.
            If UCase(Trim(parType)) = UCase(Trim("w")) Then
            Else
                If parPatch = "0" Or parPatch = "1" Then
                    If Updatexml_DetectId_Check(parDetectId, parType, parVer, "2") = False Then
                        parSetup = 1
                    End If

                    If HW_PriInstall_Check(parId) = "1" Then
                        parSetup = 1
                    End If

                End If
            End If
            ' Called without a second argument, so prerequisites are read from up_down_tmp.xml
            ' rather than up_temp.xml; most failures also set BE_List_Detect.
            If Before_Status_Check(parId) = True Then
            Else
                parSetup = 1
            End If

            ' The file is loaded again into a second document, and that copy receives the new item
            ' and is saved back over up_list_1.xml.
            down_list_XMLDoc.Load(Inst_Path_V_User & "up_list_1.xml")

            xml_root_node = down_list_XMLDoc.SelectSingleNode("root")

            xmlItem = down_list_XMLDoc.CreateNode(Xml.XmlNodeType.Element, "item", "")
            NodeAttr = xmlItem.Attributes

            xml_Attr = down_list_XMLDoc.CreateAttribute("id")
            xml_Attr.Value = parId
            NodeAttr.SetNamedItem(xml_Attr)

            xml_Attr = down_list_XMLDoc.CreateAttribute("detect")
            xml_Attr.Value = parDetectId
            NodeAttr.SetNamedItem(xml_Attr)

            xml_Attr = down_list_XMLDoc.CreateAttribute("webselect")
            xml_Attr.Value = "1"
            NodeAttr.SetNamedItem(xml_Attr)

            xml_Attr = down_list_XMLDoc.CreateAttribute("downselect")
            xml_Attr.Value = "1"
            NodeAttr.SetNamedItem(xml_Attr)

            xml_Attr = down_list_XMLDoc.CreateAttribute("curselect")
            xml_Attr.Value = "1"
            NodeAttr.SetNamedItem(xml_Attr)

            xml_Attr = down_list_XMLDoc.CreateAttribute("setupselect")
            xml_Attr.Value = "1"
            NodeAttr.SetNamedItem(xml_Attr)

            xml_Attr = down_list_XMLDoc.CreateAttribute("download")
            xml_Attr.Value = "0"
            NodeAttr.SetNamedItem(xml_Attr)

            xml_Attr = down_list_XMLDoc.CreateAttribute("runsetup")
            xml_Attr.Value = "0"
            NodeAttr.SetNamedItem(xml_Attr)

            xml_Attr = down_list_XMLDoc.CreateAttribute("setup")
            ' parSetup and parExclude are Integers assigned to string attribute values, so they
            ' are written as their decimal text, "0" or "1".
            xml_Attr.Value = parSetup
            NodeAttr.SetNamedItem(xml_Attr)

            xml_Attr = down_list_XMLDoc.CreateAttribute("setupsrc")
            xml_Attr.Value = "0"
            NodeAttr.SetNamedItem(xml_Attr)

            xml_Attr = down_list_XMLDoc.CreateAttribute("srvdate")
            xml_Attr.Value = parDate
            NodeAttr.SetNamedItem(xml_Attr)

            xml_Attr = down_list_XMLDoc.CreateAttribute("patch")
            xml_Attr.Value = parPatch
            NodeAttr.SetNamedItem(xml_Attr)

            xml_Attr = down_list_XMLDoc.CreateAttribute("exclude")
            xml_Attr.Value = parExclude
            NodeAttr.SetNamedItem(xml_Attr)

            xml_root_node.AppendChild(xmlItem)
            down_list_XMLDoc.Save(Inst_Path_V_User & "up_list_1.xml")

            down_list_XMLDoc = Nothing
            user_list_XMLDoc = Nothing
            Get_UserUpdate_Check = True
        End If
        up_list_XMLDoc = Nothing
        xmlRoot = Nothing
        xml_nodes = Nothing
        xmlFileList = Nothing

    End Sub

    ''' <summary>
    ''' Rewrites the download flag of items in up_list_1.xml; nothing is removed. For each item
    ''' whose UpPriority is not "0" and whose detect attribute is non-empty: download becomes "1"
    ''' when Updatexml_DetectDown_Check finds the installer complete, or "0" when it does not and
    ''' setup is "0". Items with any other setup keep their flag in that case.
    ''' </summary>
    Public Sub Down_ListFile_Item_Delete()
        Dim up_down_XMLDoc As New System.Xml.XmlDocument
        Dim xmlRoot As Xml.XmlElement
        Dim xmlFileList As Object
        Dim up_exist_ben As Boolean
        Dim this_listId, this_detectid, up_listId, this_downCheck As String
        Dim up_detect() As String

        Dim xml_nodes, down_xmlnode As Xml.XmlNode

        ' Under Resume Next, a failing lookup on one item skips only that statement instead of
        ' ending the pass, and the file is still saved at the end.
        On Error Resume Next
        up_down_XMLDoc.Load(Inst_Path_V_User & "up_list_1.xml")

        xmlRoot = up_down_XMLDoc.DocumentElement
        xmlFileList = up_down_XMLDoc.SelectNodes("//item")

        For Each xml_nodes In xmlFileList

            up_exist_ben = False
            this_detectid = xml_nodes.Attributes.GetNamedItem("detect").Value
            this_listId = xml_nodes.Attributes.GetNamedItem("id").Value
            up_listId = this_listId
            this_downCheck = xml_nodes.Attributes.GetNamedItem("download").Value
            If Not UpPriority(up_listId) = "0" Then

                If Not this_detectid = "" Then

                    up_detect = Split(this_listId, "_")
                    this_listId = up_detect(1)

                    If Updatexml_DetectDown_Check(up_listId, this_downCheck) = True Then
                        xml_nodes.Attributes.GetNamedItem("download").Value = "1"
                    Else
                        If xml_nodes.Attributes.GetNamedItem("setup").Value = "0" Then
                            xml_nodes.Attributes.GetNamedItem("download").Value = "0"
                        End If
                    End If
                End If
            End If
        Next
        up_down_XMLDoc.Save(Inst_Path_V_User & "up_list_1.xml")

        System.Windows.Forms.Application.DoEvents()

        up_down_XMLDoc = Nothing
        xmlRoot = Nothing
        xml_nodes = Nothing
        xmlFileList = Nothing
        down_xmlnode = Nothing

    End Sub

    ''' <summary>
    ''' Returns True when up_list_1.xml already has an item with a non-empty id equal to par
    ''' (ignoring case) and a patch exactly equal to parPatch. There is no error handling, so a
    ''' missing file or an item without id or patch raises to the caller.
    ''' </summary>
    Public Function Updatexml_Listid_Check(ByRef par As String, ByRef parPatch As String) As Boolean
        Dim File_Updown_XMLDoc As New System.Xml.XmlDocument
        Dim xmlRoot As System.Xml.XmlElement
        Dim xmlNodeList As Object
        Dim xmlNode As System.Xml.XmlNode
        Dim this_item As String
        Dim this_patch As String

        Updatexml_Listid_Check = False
        File_Updown_XMLDoc.Load(Inst_Path_V_User & "up_list_1.xml")

        xmlRoot = File_Updown_XMLDoc.DocumentElement
        xmlNodeList = File_Updown_XMLDoc.SelectNodes("//item")
        For Each xmlNode In xmlNodeList
            this_item = xmlNode.Attributes.GetNamedItem("id").Value
            this_patch = xmlNode.Attributes.GetNamedItem("patch").Value
            If Not this_item = "" Then
                If UCase(this_item) = UCase(par) Then
                    If parPatch = this_patch Then
                        Updatexml_Listid_Check = True

                        Exit For
                    End If
                End If
            End If
        Next
        File_Updown_XMLDoc = Nothing
        xmlRoot = Nothing
        xmlNode = Nothing
        xmlNodeList = Nothing

    End Function

    Public Function Updatexml_DetectDown_Check(ByRef parId As String, ByRef parDown As String) As Boolean
        On Error GoTo Err_tmp_down_exit
        Dim File_Updown_XMLDoc As New System.Xml.XmlDocument
        Dim xmlRoot As System.Xml.XmlElement
        Dim xmlNodeList As Object
        Dim this_filename As String
        Dim this_filesize, getFileDir As String
        Dim fileLength As Integer
        Dim down_NodeList As System.Xml.XmlNode

        Updatexml_DetectDown_Check = False

        File_Updown_XMLDoc.Load(Inst_Path_V_User & "up_down_tmp.xml")
        xmlRoot = File_Updown_XMLDoc.DocumentElement
        down_NodeList = File_Updown_XMLDoc.SelectSingleNode("//user_update [@up_listid='" & parId & "']")
        If down_NodeList Is Nothing Then
        Else
            this_filename = down_NodeList.Attributes.GetNamedItem("up_filename").Value
            this_filesize = down_NodeList.Attributes.GetNamedItem("up_filesize").Value
            getFileDir = Inst_Path & "update\" & parId & "\" & this_filename

            If g_Exist_File(getFileDir) Then
                fileLength = FileLen(getFileDir)
                ' Example: up_filesize "1048576" passes only for a file of exactly 1,048,576
                ' bytes. A file of any other length fails here, and the fallback location is tried
                ' next.
                If CInt(this_filesize) = fileLength Then
                    Updatexml_DetectDown_Check = True
                End If
            End If
            If Updatexml_DetectDown_Check = False Then
                getFileDir = System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory) & "jalleza\update\" & parId & "\" & this_filename
                If g_Exist_File(getFileDir) Then
                    fileLength = FileLen(getFileDir)

                    If CInt(this_filesize) = fileLength Then
                        Updatexml_DetectDown_Check = True
                    End If
                End If
            End If
        End If

        File_Updown_XMLDoc = Nothing
        xmlRoot = Nothing
        down_NodeList = Nothing
        xmlNodeList = Nothing
        Exit Function
Err_tmp_down_exit:

        Err.Clear()
        Updatexml_DetectDown_Check = False

    End Function

    ''' <summary>
    ''' Records an installation outcome in up_his.xml on the first user_update whose up_listid
    ''' equals parId, ignoring case. It adds up_install_date, an up_install_result of "1" or "0"
    ''' from re-running the entry's install test, and setupsrc as "CD tag,version".
    ''' User_Install_OK_Vds and User_Install_OK_Ver are left set from the entry. SetNamedItem
    ''' replaces a same-named attribute, so repeated calls overwrite earlier results. The file is
    ''' saved even when nothing matches.
    ''' </summary>
    Public Sub Set_Update_OK_Detail(ByRef parId As String, ByRef parDate As String, ByRef parCDTag As String)

        Dim xmlDoc As New System.Xml.XmlDocument
        Dim xmlRoot As System.Xml.XmlElement
        Dim xmlFileList As Object
        Dim xmlNode As System.Xml.XmlNode
        Dim this_user_listid As String
        Dim Selectlang_flag As Boolean
        Dim this_up_Type, this_cd_Type, this_up_Vds, this_up_ver As String
        Dim this_new_down, this_str, this_value As String
        Dim xmlAttr As System.Xml.XmlAttribute

        Call User_Install_Result_Check(parId)
        System.Windows.Forms.Application.DoEvents()
        xmlDoc.Load(Inst_Path_V_User & "up_his.xml")

        Selectlang_flag = False

        xmlRoot = xmlDoc.DocumentElement
        xmlFileList = xmlDoc.SelectNodes("//user_update")
        For Each xmlNode In xmlFileList

            this_user_listid = xmlNode.Attributes.GetNamedItem("up_listid").Value
            If UCase(this_user_listid) = UCase(parId) Then
                User_Install_OK_Vds = xmlNode.Attributes.GetNamedItem("up_typevds").Value
                User_Install_OK_Ver = xmlNode.Attributes.GetNamedItem("up_typever").Value
                this_up_Type = xmlNode.Attributes.GetNamedItem("up_type").Value
                xmlAttr = xmlDoc.CreateAttribute("up_install_date")
                xmlAttr.InnerText = parDate
                xmlNode.Attributes.SetNamedItem(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute("up_install_result")
                ' With CD tag "1", the three User_CD_Install_* values are cleared,
                ' Updatexml_DetectId_Check runs in mode "3" with its result ignored, and whatever
                ' those values then hold is what the status call tests (with CdTag "1" for
                ' drivers). Under any other tag, the entry's own up_install_con, up_install_str
                ' and up_install_value are tested.
                If parCDTag = "1" Then

                    this_up_Vds = xmlNode.Attributes.GetNamedItem("up_typevds").Value
                    this_cd_Type = xmlNode.Attributes.GetNamedItem("up_type").Value
                    this_up_ver = xmlNode.Attributes.GetNamedItem("up_typever").Value
                    Select Case UCase(this_up_Type)
                        Case "D"
                            User_CD_Install_con = ""
                            User_CD_Install_str = ""
                            User_CD_Install_value = ""
                            If Updatexml_DetectId_Check(this_up_Vds, this_cd_Type, this_up_ver, "3") = True Then
                            End If
                            If Get_User_DRVInstall_Status(this_user_listid, User_Install_OK_Vds, User_CD_Install_con, User_CD_Install_str, User_CD_Install_value, "1", "", "") = "1" Then
                                xmlAttr.InnerText = "1"
                            Else
                                xmlAttr.InnerText = "0"
                            End If

                        Case "S"

                            User_CD_Install_con = ""
                            User_CD_Install_str = ""
                            User_CD_Install_value = ""
                            If Updatexml_DetectId_Check(this_up_Vds, this_cd_Type, this_up_ver, "3") = True Then
                            End If
                            If Get_User_SWInstall_Status(this_user_listid, User_CD_Install_con, User_CD_Install_str, User_CD_Install_value, "", "") = "1" Then
                                xmlAttr.InnerText = "1"
                            Else
                                xmlAttr.InnerText = "0"
                            End If
                        Case "W"

                            ' For W, the patch check on up_typevds comes first; only when it fails
                            ' is the install test from the entry's attributes used.
                            User_CD_Get_Ver = User_Install_OK_Ver

                            If Check_Install_Patch(Trim(User_Install_OK_Vds)) = True Then
                                xmlAttr.InnerText = "1"
                            Else
                                this_new_down = xmlNode.Attributes.GetNamedItem("up_install_con").Value
                                this_str = xmlNode.Attributes.GetNamedItem("up_install_str").Value
                                this_value = xmlNode.Attributes.GetNamedItem("up_install_value").Value

                                If Get_User_SWInstall_Status(this_user_listid, this_new_down, this_str, this_value, "", "") = "1" Then
                                    xmlAttr.InnerText = "1"
                                Else
                                    xmlAttr.InnerText = "0"
                                End If
                            End If

                    End Select

                Else
                    ' Outside the CD path, the version recorded in setupsrc is the entry's own
                    ' up_typever.
                    User_CD_Get_Ver = User_Install_OK_Ver

                    Select Case UCase(this_up_Type)
                        Case "D"
                            this_new_down = xmlNode.Attributes.GetNamedItem("up_install_con").Value
                            this_str = xmlNode.Attributes.GetNamedItem("up_install_str").Value
                            this_value = xmlNode.Attributes.GetNamedItem("up_install_value").Value

                            If Get_User_DRVInstall_Status(this_user_listid, User_Install_OK_Vds, this_new_down, this_str, this_value, "0", "", "") = "1" Then
                                xmlAttr.InnerText = "1"
                            Else
                                xmlAttr.InnerText = "0"
                            End If

                        Case "S"
                            this_new_down = xmlNode.Attributes.GetNamedItem("up_install_con").Value
                            this_str = xmlNode.Attributes.GetNamedItem("up_install_str").Value
                            this_value = xmlNode.Attributes.GetNamedItem("up_install_value").Value

                            If Get_User_SWInstall_Status(this_user_listid, this_new_down, this_str, this_value, "", "") = "1" Then
                                xmlAttr.InnerText = "1"
                            Else
                                xmlAttr.InnerText = "0"
                            End If
                        Case "W"

                            If Check_Install_Patch(Trim(User_Install_OK_Vds)) = True Then
                                xmlAttr.InnerText = "1"
                            Else
                                this_new_down = xmlNode.Attributes.GetNamedItem("up_install_con").Value
                                this_str = xmlNode.Attributes.GetNamedItem("up_install_str").Value
                                this_value = xmlNode.Attributes.GetNamedItem("up_install_value").Value

                                If Get_User_SWInstall_Status(this_user_listid, this_new_down, this_str, this_value, "", "") = "1" Then
                                    xmlAttr.InnerText = "1"
                                Else
                                    xmlAttr.InnerText = "0"
                                End If
                            End If
                    End Select
                End If
                xmlNode.Attributes.SetNamedItem(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute("setupsrc")
                ' Example: CD tag "0" with up_typever "2.1" gives setupsrc "0,2.1". In the
                ' CD-tag-1 branch for D and S entries, User_CD_Get_Ver is not assigned in this
                ' method, so the version recorded is whatever value it already held.
                xmlAttr.InnerText = parCDTag & "," & User_CD_Get_Ver
                xmlNode.Attributes.SetNamedItem(xmlAttr)

                Exit For
            End If
        Next
        xmlDoc.Save(Inst_Path_V_User & "up_his.xml")

        System.Windows.Forms.Application.DoEvents()

        xmlDoc = Nothing
        xmlRoot = Nothing
        xmlNode = Nothing
        xmlFileList = Nothing
        xmlAttr = Nothing
    End Sub

    ''' <summary>
    ''' Returns "1" when the driver version read by Get_User_Driver_Ver for User_Install_OK_Vds
    ''' compares as 0 against the expected version, otherwise "0". The expected version is
    ''' User_CD_Get_Ver when parStr is "1" and User_Install_OK_Ver otherwise, so
    ''' Set_Update_OK_Detail must have run for the intended entry first.
    ''' </summary>
    Public Function Get_User_Install_Status(ByRef parStr As String) As String
        Dim nowRegDriverVer As New VB6.FixedLengthString(128) '레지스트리에 설치된 드라이버 버전
        Dim Setup_Done As String
        Dim after_strForBigo As New VB6.FixedLengthString(128)
        Dim this_Get_Ver As String

        Setup_Done = "0"

        this_Get_Ver = Get_User_Driver_Ver(User_Install_OK_Vds)

        If parStr = "1" Then
            If g_Check_VerString(User_CD_Get_Ver, this_Get_Ver) = 0 Then
                Setup_Done = "1"
            Else
                Setup_Done = "0"
            End If
        Else
            If g_Check_VerString(User_Install_OK_Ver, this_Get_Ver) = 0 Then
                Setup_Done = "1"
            Else
                Setup_Done = "0"
            End If
        End If

        Get_User_Install_Status = Setup_Done

    End Function

    ''' <summary>
    ''' Evaluates an S or W install condition and returns "1" or "0". vds_Install_con selects reg or
    ''' file; any other value gives "0". par_NewBigo of "not", "gre" or "les" (any case) replaces
    ''' the default test with a negated, lower-bound or upper-bound comparison. parBigo "0" is
    ''' passed through to Get_Devicetype as its first argument, and any other parBigo as "1".
    ''' </summary>
    Public Function Get_User_SWInstall_Status(ByRef parId As String, ByRef vds_Install_con As String, ByRef vds_Install_str As String, _
                                              ByRef vds_Install_value As String, Optional ByRef parBigo As String = "", Optional ByRef par_NewBigo As String = "") As String
        Dim Setup_Done As String
        Dim str_Down_File As String = ""
        Dim this_Before_Ver As String
        Dim this_FileDate As Date
        Dim Fileversion_Get() As String

        Setup_Done = "0"

        Select Case UCase(vds_Install_con)
            Case UCase("reg")
                ' reg with a comma compares the value at the registry path before the comma with
                ' the version after it. The default test passes on a result of 0 for (expected,
                ' found). The operators compare (found, expected): not passes on any non-zero
                ' result, gre on 0 or above, les on 0 or below.
                If InStr(1, vds_Install_str, ",", vbTextCompare) > 0 Then

                    Fileversion_Get = Split(vds_Install_str, ",")
                    this_Before_Ver = sw_Install_Detect(Fileversion_Get(0))

                    If UCase(par_NewBigo) = UCase("not") Or UCase(par_NewBigo) = UCase("gre") Or UCase(par_NewBigo) = UCase("les") Then

                        Select Case UCase(par_NewBigo)
                            Case UCase("not")
                                If g_Check_VerString(Trim(this_Before_Ver), Trim(Fileversion_Get(1))) <> 0 Then
                                    Setup_Done = "1"
                                End If
                            Case UCase("gre")

                                If g_Check_VerString(Trim(this_Before_Ver), Trim(Fileversion_Get(1))) >= 0 Then
                                    Setup_Done = "1"
                                End If
                            Case UCase("les")
                                If g_Check_VerString(Trim(this_Before_Ver), Trim(Fileversion_Get(1))) <= 0 Then
                                    Setup_Done = "1"
                                End If
                        End Select
                    Else

                        If g_Check_VerString(Trim(Fileversion_Get(1)), Trim(this_Before_Ver)) = 0 Then
                            Setup_Done = "1"
                        End If
                    End If
                Else
                    ' reg without a comma is a presence test through Get_Devicetype or
                    ' sw_Install_regKeyFind. not passes when the call returns False; every other
                    ' operator, including gre and les, passes when it returns True.
                    If UCase(par_NewBigo) = UCase("not") Then
                        If InStr(1, UCase(vds_Install_str), UCase("DeviceType")) > 0 Then
                            If parBigo = "0" Then
                                If Get_Devicetype("0", Trim(vds_Install_value)) = False Then
                                    Setup_Done = "1"
                                End If
                            Else
                                If Get_Devicetype("1", Trim(vds_Install_value)) = False Then
                                    Setup_Done = "1"
                                End If
                            End If
                        Else
                            If sw_Install_regKeyFind(Trim(vds_Install_str)) = False Then
                                Setup_Done = "1"
                            End If
                        End If
                    Else

                        If InStr(1, UCase(vds_Install_str), UCase("DeviceType")) > 0 Then
                            If parBigo = "0" Then
                                If Get_Devicetype("0", Trim(vds_Install_value)) = True Then
                                    Setup_Done = "1"
                                End If
                            Else
                                If Get_Devicetype("1", Trim(vds_Install_value)) = True Then
                                    Setup_Done = "1"
                                End If
                            End If
                        Else
                            If sw_Install_regKeyFind(Trim(vds_Install_str)) = True Then
                                Setup_Done = "1"
                            End If
                        End If
                    End If

                End If
            Case UCase("file")

                Select Case Trim(UCase(vds_Install_str))
                    ' find resolves the path with the same token table as Xml_Temp_To_DownFile,
                    ' using parId for %downpath%. not passes when the file is missing; anything
                    ' else passes when it exists.
                    Case UCase("find")
                        Fileversion_Get = Split(vds_Install_value, ",")
                        Select Case Trim(UCase(Fileversion_Get(0)))
                            Case UCase("%reg%")
                                str_Down_File = sw_Install_Detect(Fileversion_Get(2)) & Fileversion_Get(1)
                            Case UCase("%systemroot%"), UCase("%windir%")
                                str_Down_File = Trim(g_Get_WindowsDir) & Fileversion_Get(1)
                            Case UCase("%system32root%")
                                str_Down_File = Win_Sysdir & Fileversion_Get(1)
                            Case UCase("%programfiles%")
                                str_Down_File = Environ("programfiles") & Fileversion_Get(1)

                            Case UCase("%root%")
                                str_Down_File = Left(Trim(g_Get_WindowsDir), 3) & Fileversion_Get(1)

                            Case UCase("%downpath%")
                                str_Down_File = Inst_Path & "update\" & parId & Fileversion_Get(1)
                            Case UCase("%system64root%")
                                str_Down_File = Win_Sys64dir & Fileversion_Get(1)
                        End Select
                        If InStr(UCase(Trim(Fileversion_Get(0))), UCase("%windir%"), vbTextCompare) > 0 And UBound(Fileversion_Get) = 0 Then
                            str_Down_File = Replace(UCase(Fileversion_Get(0)), UCase("%windir%"), Trim(g_Get_WindowsDir), 1, -1, CompareMethod.Binary)
                        End If
                        If Not str_Down_File = "" Then

                            If UCase(par_NewBigo) = UCase("not") Then
                                If g_Exist_File(str_Down_File) Then

                                Else
                                    Setup_Done = "1"
                                End If

                            Else
                                If g_Exist_File(str_Down_File) Then
                                    Setup_Done = "1"
                                End If
                            End If
                        End If
                    ' ver and date compare the file's version, or its modification time as
                    ' yyyymmddhhmm ("0" when missing), with the third part of vds_Install_value.
                    ' The operator rules are those of the reg branch, including the swapped
                    ' argument order.
                    Case UCase("ver"), UCase("date")
                        Fileversion_Get = Split(vds_Install_value, ",")
                        Select Case Trim(UCase(Fileversion_Get(0)))
                            Case UCase("%reg%")
                                str_Down_File = sw_Install_Detect(Fileversion_Get(3)) & Fileversion_Get(1)
                            Case UCase("%systemroot%"), UCase("%windir%")
                                str_Down_File = Trim(g_Get_WindowsDir) & Fileversion_Get(1)
                            Case UCase("%system32root%")
                                str_Down_File = Win_Sysdir & Fileversion_Get(1)
                            Case UCase("%programfiles%")
                                str_Down_File = Environ("programfiles") & Fileversion_Get(1)
                            Case UCase("%root%")
                                str_Down_File = Left(Trim(g_Get_WindowsDir), 3) & Fileversion_Get(1)
                            Case UCase("%downpath%")
                                str_Down_File = Inst_Path & "update\" & parId & Fileversion_Get(1)
                            Case UCase("%system64root%")
                                str_Down_File = Win_Sys64dir & Fileversion_Get(1)
                        End Select

                        If InStr(UCase(Trim(Fileversion_Get(0))), UCase("%windir%"), vbTextCompare) > 0 And UBound(Fileversion_Get) = 0 Then
                            str_Down_File = Replace(UCase(Fileversion_Get(0)), UCase("%windir%"), Trim(g_Get_WindowsDir), 1, -1, CompareMethod.Binary)
                        End If
                        If Not str_Down_File = "" Then
                            If Trim(UCase(vds_Install_str)) = UCase("date") Then
                                If g_Exist_File(str_Down_File) Then
                                    this_FileDate = FileDateTime(str_Down_File)
                                    this_Before_Ver = VB6.Format((this_FileDate), "yyyymmddhhmm")
                                Else
                                    this_Before_Ver = "0"
                                End If
                            Else
                                this_Before_Ver = g_Get_FileVersion(str_Down_File)
                            End If

                            If UCase(par_NewBigo) = UCase("not") Or UCase(par_NewBigo) = UCase("gre") Or UCase(par_NewBigo) = UCase("les") Then

                                Select Case UCase(par_NewBigo)
                                    Case UCase("not")
                                        If g_Check_VerString(Trim(this_Before_Ver), Trim(Fileversion_Get(2))) <> 0 Then
                                            Setup_Done = "1"
                                        End If
                                    Case UCase("gre")

                                        If g_Check_VerString(Trim(this_Before_Ver), Trim(Fileversion_Get(2))) >= 0 Then
                                            Setup_Done = "1"
                                        End If
                                    Case UCase("les")
                                        If g_Check_VerString(Trim(this_Before_Ver), Trim(Fileversion_Get(2))) <= 0 Then
                                            Setup_Done = "1"
                                        End If

                                End Select

                            Else
                                If g_Check_VerString(Fileversion_Get(2), this_Before_Ver) = 0 Then
                                    Setup_Done = "1"
                                End If
                            End If
                        End If
                End Select

        End Select

        Get_User_SWInstall_Status = Setup_Done

    End Function

    ''' <summary>
    ''' Decides whether an update's prerequisites hold. The entry with up_listid parId is read from
    ''' up_temp.xml when parBigo is "1", otherwise from up_down_tmp.xml. Its up_before_con,
    ''' up_before_str and up_before_value give the condition: a compound &amp;&amp; or || list,
    ''' hwkey, verfield, a not/gre/les test, or a plain reg/file test. A missing entry yields False;
    ''' a condition of "0" or empty yields True. Most failing branches set BE_List_Detect. An
    ''' exception lands at Err_Exit and returns the value reached so far.
    ''' </summary>
    Public Function Before_Status_Check(ByRef parId As String, Optional ByRef parBigo As String = "") As Boolean
        On Error GoTo Err_Exit
        Dim down_allBigo_check, isallBigo As Boolean
        Dim i, i_array, i_hwcnt, Prod_cnt As Short
        Dim before_Checkstr_SP As Object
        Dim before_NewCheck_SP(), beforeBigo_Check(), before_Sub_SP() As String
        Dim before_Field_SP(), before_Range_SP(), User_Vds() As String
        Dim User_down_Nodes As System.Xml.XmlNode
        Dim xmlRoot As System.Xml.XmlElement
        Dim this_User_value, this_User_ver As String
        Dim Attr_Bigo_str, SW_Bigo_phase As String
        Dim before_Bigo() As String
        Dim up_listid, this_Type, this_VdsId As String
        Dim this_before_con, this_before_str, this_before_value As String
        Dim reg_Bigo_Program As String
        Dim userxmlDoc As New System.Xml.XmlDocument

        Before_Status_Check = False

        If parBigo = "1" Then
            userxmlDoc.Load(Inst_Path_V_User & "up_temp.xml")
        Else
            userxmlDoc.Load(Inst_Path_V_User & "up_down_tmp.xml")
        End If

        xmlRoot = userxmlDoc.DocumentElement

        User_down_Nodes = userxmlDoc.SelectSingleNode("//user_update [@up_listid='" & parId & "']")

        If User_down_Nodes Is Nothing Then
        Else
            up_listid = parId
            this_Type = User_down_Nodes.Attributes.GetNamedItem("up_type").Value
            this_VdsId = User_down_Nodes.Attributes.GetNamedItem("up_typevds").Value
            this_before_con = User_down_Nodes.Attributes.GetNamedItem("up_before_con").Value
            this_before_str = User_down_Nodes.Attributes.GetNamedItem("up_before_str").Value
            this_before_value = User_down_Nodes.Attributes.GetNamedItem("up_before_value").Value
            down_allBigo_check = False
            isallBigo = True
            If Trim(this_before_con) = "0" Or this_before_con = "" Then
                Before_Status_Check = True
                GoTo Return_True
            End If

            reg_Bigo_Program = ""
            ' With &&, condition and string are split in parallel, so part i of up_before_con
            ' pairs with part i of up_before_str. A string with fewer parts raises an index error,
            ' which returns False. A not/gre/les part goes to New_AddBeforeCheck only if its
            ' string contains ^!^, which separates an inner condition from its inner string;
            ' without ^!^ that part counts as passed. Other parts go to Be_All_Check. Example:
            ' "hwkey&&reg" with "<ids>&&<path>,<version>" tests the ids first, then the registry
            ' value.
            If InStr(1, UCase(this_before_con), UCase("&&")) > 0 Then '&&구문
                beforeBigo_Check = Split(this_before_con, "&&")
                before_NewCheck_SP = Split(this_before_str, "&&")
                before_Checkstr_SP = Split(this_before_con, "&&")

                For i = 0 To UBound(before_Checkstr_SP)
                    If UCase(Trim(beforeBigo_Check(i))) = UCase("not") Or UCase(Trim(beforeBigo_Check(i))) = UCase("gre") Or UCase(Trim(beforeBigo_Check(i))) = UCase("les") Then

                        If InStr(1, UCase(before_NewCheck_SP(i)), UCase("^!^")) > 0 Then '현재 체크 대상물이 파일인지 확인
                            ' reg_Bigo_Program carries the entry's up_install_str into
                            ' New_AddBeforeCheck, which reads its first comma part as the registry
                            ' path for S/W verfield tests.
                            reg_Bigo_Program = User_down_Nodes.Attributes.GetNamedItem("up_install_str").Value
                        Else
                            down_allBigo_check = True
                            GoTo new_try_next
                        End If
                        before_Sub_SP = Split(before_NewCheck_SP(i), "^!^")
                        If New_AddBeforeCheck(Trim(beforeBigo_Check(i)), up_listid, this_Type, this_VdsId, before_Sub_SP(0), before_Sub_SP(1), this_before_value, reg_Bigo_Program) = True Then
                            down_allBigo_check = True
                        Else
                            down_allBigo_check = False
                        End If
new_try_next:
                    Else
                        If Be_All_Check(up_listid, this_Type, this_VdsId, beforeBigo_Check(i), before_NewCheck_SP(i), this_before_value, "") = True Then
                            down_allBigo_check = True
                        Else
                            down_allBigo_check = False
                        End If
                    End If
                    isallBigo = down_allBigo_check

                    If down_allBigo_check = False Then
                        Exit For
                    End If

                Next
                ' The loop stopped at the first failing part, so isallBigo is True only when every
                ' part passed.
                If isallBigo = True Then
                    Before_Status_Check = True
                Else
                    Before_Status_Check = False
                    BE_List_Detect = True
                End If
            ElseIf InStr(1, UCase(this_before_con), UCase("||")) > 0 Then '||구문
                ' With ||, each part is evaluated the same way, but the loop stops at the first
                ' part that passes. The result is that part's pass, or the last part's failure
                ' when none passes.
                beforeBigo_Check = Split(this_before_con, "||")
                before_NewCheck_SP = Split(this_before_str, "||")
                before_Checkstr_SP = Split(this_before_con, "||")

                For i = 0 To UBound(before_Checkstr_SP)
                    If UCase(Trim(beforeBigo_Check(i))) = UCase("not") Or UCase(Trim(beforeBigo_Check(i))) = UCase("gre") Or UCase(Trim(beforeBigo_Check(i))) = UCase("les") Then
                        If InStr(1, UCase(before_NewCheck_SP(i)), UCase("^!^")) > 0 Then '현재 체크 대상물이 파일인지 확인
                            reg_Bigo_Program = User_down_Nodes.Attributes.GetNamedItem("up_install_str").Value
                        Else
                            down_allBigo_check = True
                            GoTo new_try_or_next
                        End If
                        before_Sub_SP = Split(before_NewCheck_SP(i), "^!^")
                        If New_AddBeforeCheck(Trim(beforeBigo_Check(i)), up_listid, this_Type, this_VdsId, before_Sub_SP(0), before_Sub_SP(1), this_before_value, reg_Bigo_Program) = True Then
                            down_allBigo_check = True
                        Else
                            down_allBigo_check = False
                        End If
new_try_or_next:
                    Else
                        If Be_All_Check(up_listid, this_Type, this_VdsId, beforeBigo_Check(i), before_NewCheck_SP(i), this_before_value, "") = True Then
                            down_allBigo_check = True
                        Else
                            down_allBigo_check = False
                        End If
                    End If

                    isallBigo = down_allBigo_check

                    If down_allBigo_check = True Then
                        Exit For
                    End If
                Next
                If isallBigo = True Then
                    Before_Status_Check = True
                Else
                    Before_Status_Check = False
                    BE_List_Detect = True
                End If
            ElseIf UCase(Trim(this_before_con)) = UCase("hwkey") Then
                ' hwkey: up_before_str is a comma list of id fragments, and the test passes when
                ' any installed key contains any fragment. Exit For leaves only the inner loop,
                ' but the result is already True. A trailing comma yields an empty fragment, which
                ' matches every key because InStr finds an empty string at its start position.
                If Trim(this_before_str) = "0" Or this_before_str = "" Then
                    Before_Status_Check = True
                Else
                    For Prod_cnt = 0 To HWKey_Count 'VDS KEY 반복 확인
                        beforeBigo_Check = Split(this_before_str, ",")
                        before_Checkstr_SP = Split(this_before_str, ",")
                        For i_array = 0 To UBound(before_Checkstr_SP)
                            If InStr(1, UCase(HwKey_id_Array(Prod_cnt)), UCase(beforeBigo_Check(i_array))) > 0 Then
                                Before_Status_Check = True
                                Exit For
                            End If
                        Next
                    Next
                    If Before_Status_Check = False Then BE_List_Detect = True
                End If

            ElseIf UCase(Trim(this_before_con)) = UCase("verfield") Then
                ' verfield: up_before_str is "operator,value". For D entries, each installed key
                ' is matched to up_typevds as in Xml_Temp_To_DownFile, and its version is tested.
                ' * passes when the version starts with the value. = passes when the version
                ' equals one of the ||-separated values. - passes when, for any &&-separated
                ' "low||high" pair, the version prefix of low's length compares 0 or above against
                ' low, and the prefix of high's length 0 or below against high. Example:
                ' "-,1.2||1.5" with version "1.3.0" compares "1.3" with both bounds.
                If Trim(this_before_str) = "0" Or this_before_str = "" Then
                    Before_Status_Check = True

                Else
                    Select Case UCase(this_Type)
                        Case "D"
                            For Prod_cnt = 0 To HWKey_Count 'VDS KEY 반복 확인
                                If InStr(1, UCase(this_VdsId), UCase(HwKey_id_Array(Prod_cnt))) > 0 Then
                                    GoTo new_try_win
                                End If
                                GoTo new_try_pci
new_try_win:
                                before_Field_SP = Split(this_before_str, ",")
                                this_User_value = UCase(Trim(before_Field_SP(0)))
                                this_User_ver = UCase(Trim(before_Field_SP(1)))

                                Select Case Trim(this_User_value)
                                    Case "*"
                                        If this_User_ver = UCase(Left((HwKey_Ver_Array(Prod_cnt)), Len(this_User_ver))) Then
                                            Before_Status_Check = True
                                            Exit For
                                        End If
                                    Case "="
                                        beforeBigo_Check = Split(this_User_ver, "||")
                                        before_Checkstr_SP = Split(this_User_ver, "||")
                                        For i_array = 0 To UBound(before_Checkstr_SP)
                                            If UCase(Trim(beforeBigo_Check(i_array))) = UCase(Trim(HwKey_Ver_Array(Prod_cnt))) Then
                                                Before_Status_Check = True
                                                Exit For
                                            End If
                                        Next

                                        If Before_Status_Check = True Then Exit For
                                    Case "-"
                                        before_Range_SP = Split(this_User_ver, "&&")
                                        before_Checkstr_SP = Split(this_User_ver, "&&")
                                        For i_array = 0 To UBound(before_Checkstr_SP)
                                            beforeBigo_Check = Split(before_Range_SP(i_array), "||")

                                            If g_Check_VerString(Left(HwKey_Ver_Array(Prod_cnt), Len(Trim(beforeBigo_Check(0)))), Trim(beforeBigo_Check(0))) >= 0 AndAlso g_Check_VerString(Left(HwKey_Ver_Array(Prod_cnt), Len(Trim(beforeBigo_Check(1)))), Trim(beforeBigo_Check(1))) <= 0 Then
                                                Before_Status_Check = True
                                                Exit For
                                            End If
                                        Next
                                        If Before_Status_Check = True Then Exit For

                                End Select
                                GoTo new_try_next_xml
new_try_pci:
                                If InStr(1, this_VdsId, "PCI\", vbTextCompare) > 0 And Left(UCase(HwKey_id_Array(Prod_cnt)), 3) = UCase("PCI") Then
                                    If InStr(1, UCase(this_VdsId), UCase("subsys")) > 0 Then
                                        If InStr(1, UCase(this_VdsId), UCase(HwKey_id_Array(Prod_cnt))) > 0 Then
                                            GoTo new_try_win
                                        End If
                                    ElseIf InStr(1, UCase(this_VdsId), UCase(Left(HwKey_id_Array(Prod_cnt), 21))) > 0 Then
                                        GoTo new_try_win
                                    End If
                                Else
                                    User_Vds = Split(this_VdsId, ",")
                                    before_Checkstr_SP = Split(this_VdsId, ",")
                                    For i_hwcnt = 0 To UBound(before_Checkstr_SP)
                                        If Not User_Vds(i_hwcnt).Trim = "" Then
                                            If InStr(1, UCase(HwKey_id_Array(Prod_cnt)), UCase(User_Vds(i_hwcnt))) > 0 Then
                                                GoTo new_try_win
                                            End If
                                        End If
                                    Next
                                End If
new_try_next_xml:
                            Next

                        ' For S and W, the value tested is read from the registry path in the
                        ' first comma part of the entry's up_install_str. The same *, = and -
                        ' rules apply, evaluated once rather than per key.
                        Case "S", "W"
                            '지라비 스타트 레지스트리 검색 체크
                            before_Field_SP = Split(this_before_str, ",")
                            this_User_value = UCase(Trim(before_Field_SP(0)))
                            this_User_ver = UCase(Trim(before_Field_SP(1)))

                            Attr_Bigo_str = User_down_Nodes.Attributes.GetNamedItem("up_install_str").Value

                            before_Bigo = Split(Attr_Bigo_str, ",")
                            SW_Bigo_phase = sw_Install_Detect(before_Bigo(0))

                            If (Not SW_Bigo_phase = "0") Or SW_Bigo_phase = "0" Then

                                Select Case Trim(this_User_value)
                                    Case "*"
                                        If this_User_ver = UCase(Left(SW_Bigo_phase, Len(this_User_ver))) Then
                                            Before_Status_Check = True
                                        End If
                                    Case "="
                                        beforeBigo_Check = Split(this_User_ver, "||")
                                        before_Checkstr_SP = Split(this_User_ver, "||")
                                        For i_array = 0 To UBound(before_Checkstr_SP)
                                            If UCase(Trim(beforeBigo_Check(i_array))) = UCase(Trim(SW_Bigo_phase)) Then
                                                Before_Status_Check = True
                                                Exit For
                                            End If
                                        Next
                                    Case "-"
                                        before_Range_SP = Split(this_User_ver, "&&")
                                        before_Checkstr_SP = Split(this_User_ver, "&&")
                                        For i_array = 0 To UBound(before_Checkstr_SP)
                                            beforeBigo_Check = Split(before_Range_SP(i_array), "||")
                                            If g_Check_VerString(Left(SW_Bigo_phase, Len(Trim(beforeBigo_Check(0)))), Trim(beforeBigo_Check(0))) >= 0 AndAlso g_Check_VerString(Left(SW_Bigo_phase, Len(Trim(beforeBigo_Check(1)))), Trim(beforeBigo_Check(1))) <= 0 Then
                                                Before_Status_Check = True
                                                Exit For
                                            End If
                                        Next

                                End Select

                            End If

                    End Select
                    ' A verfield failure on either type records the miss in BE_List_Detect.
                    If Before_Status_Check = False Then BE_List_Detect = True
                End If

            ElseIf UCase(Trim(this_before_con)) = UCase("not") Or UCase(Trim(this_before_con)) = UCase("gre") Or UCase(Trim(this_before_con)) = UCase("les") Then
                ' A single not/gre/les condition passes when its string is empty or "0", and also
                ' when it lacks ^!^, which jumps straight to Return_True. Otherwise
                ' New_AddBeforeCheck decides. A failure on this branch leaves BE_List_Detect
                ' unchanged.
                If Trim(this_before_str) = "0" Or this_before_str = "" Then
                    Before_Status_Check = True
                Else
                    If InStr(1, UCase(this_before_str), UCase("^!^")) > 0 Then '현재 체크 대상물이 파일인지 확인
                        reg_Bigo_Program = User_down_Nodes.Attributes.GetNamedItem("up_install_str").Value
                    Else
                        Before_Status_Check = True
                        GoTo Return_True
                    End If
                    before_NewCheck_SP = Split(this_before_str, "^!^")
                    If New_AddBeforeCheck(Trim(this_before_con), up_listid, this_Type, this_VdsId, before_NewCheck_SP(0), before_NewCheck_SP(1), this_before_value, reg_Bigo_Program) = True Then
                        Before_Status_Check = True
                    Else
                        Before_Status_Check = False
                    End If
                End If

            Else

                ' Any other condition name goes to the type's status function with parBigo "0",
                ' and CdTag "0" for drivers. A type other than D, S or W leaves the result False,
                ' and the line after the Select sets BE_List_Detect.
                Select Case UCase(this_Type)
                    Case "D"
                        If Get_User_DRVInstall_Status(up_listid, this_VdsId, this_before_con, this_before_str, this_before_value, "0", "0", "") = "1" Then
                            Before_Status_Check = True
                        Else
                            Before_Status_Check = False
                        End If

                    Case "S", "W"

                        If Get_User_SWInstall_Status(up_listid, this_before_con, this_before_str, this_before_value, "0", "") = "1" Then
                            Before_Status_Check = True
                        Else
                            Before_Status_Check = False
                        End If
                End Select
                If Before_Status_Check = False Then BE_List_Detect = True

            End If
        End If
' Both the early True exits and the normal end of every branch arrive here, so the result at this
' label can be either value.
Return_True:

        userxmlDoc = Nothing
        xmlRoot = Nothing
        User_down_Nodes = Nothing
        before_Checkstr_SP = Nothing
        Exit Function
' Reached on any exception. The result keeps whatever was assigned before the error, and
' BE_List_Detect is not touched.
Err_Exit:
        Err.Clear()

    End Function

    ''' <summary>
    ''' Evaluates one simple prerequisite part: hwkey is tested directly, and anything else goes to
    ''' the status function for the entry's type. A type other than D, S or W gives False.
    ''' par_NewBigo is forwarded only when it is not, gre or les in any case; any other value is
    ''' replaced by "", so the default test runs. parBigo is fixed to "0", and CdTag to "0" for
    ''' drivers.
    ''' </summary>
    Public Function Be_All_Check(ByRef Be_ListId As String, ByRef Be_ListType As String, ByRef Be_ListVds As String, ByRef Be_con As String, _
                                 ByRef Be_str As String, ByRef Be_value As String, Optional ByRef par_NewBigo As String = "") As Boolean

        Be_All_Check = False

        ' Same hwkey rule as in Before_Status_Check: comma fragments are matched as substrings of
        ' any installed key, and a string of "0" or empty passes without looking.
        If UCase(Trim(Be_con)) = UCase("hwkey") Then
            If Trim(Be_str) = "0" Or Be_str = "" Then
                Be_All_Check = True
            Else
                Dim Hp_hdd_cnt, i_be_array As Short
                Dim be_Bigo() As String
                Dim Be_split As Object
                For Hp_hdd_cnt = 0 To HWKey_Count 'VDS KEY 반복 확인
                    be_Bigo = Split(Be_str, ",")
                    Be_split = Split(Be_str, ",")

                    For i_be_array = 0 To UBound(Be_split)

                        If InStr(1, UCase(HwKey_id_Array(Hp_hdd_cnt)), UCase(be_Bigo(i_be_array))) > 0 Then
                            Be_All_Check = True

                            Exit For
                        End If
                    Next
                Next
            End If

        Else
            Select Case UCase(Be_ListType) 'D:드라이버관련 W:CPU,광디스크 S:SW

                Case "D"
                    If UCase(par_NewBigo) = UCase("not") Or UCase(par_NewBigo) = UCase("gre") Or UCase(par_NewBigo) = UCase("les") Then

                        If Get_User_DRVInstall_Status(Be_ListId, Be_ListVds, Be_con, Be_str, Be_value, "0", "0", par_NewBigo) = "1" Then
                            Be_All_Check = True
                        Else
                            Be_All_Check = False
                        End If

                    Else
                        If Get_User_DRVInstall_Status(Be_ListId, Be_ListVds, Be_con, Be_str, Be_value, "0", "0", "") = "1" Then
                            Be_All_Check = True
                        Else
                            Be_All_Check = False
                        End If
                    End If

                Case "S", "W"

                    If UCase(par_NewBigo) = UCase("not") Or UCase(par_NewBigo) = UCase("gre") Or UCase(par_NewBigo) = UCase("les") Then
                        If Get_User_SWInstall_Status(Be_ListId, Be_con, Be_str, Be_value, "0", par_NewBigo) = "1" Then
                            Be_All_Check = True
                        Else
                            Be_All_Check = False
                        End If

                    Else
                        If Get_User_SWInstall_Status(Be_ListId, Be_con, Be_str, Be_value, "0", "") = "1" Then
                            Be_All_Check = True
                        Else
                            Be_All_Check = False
                        End If
                    End If
            End Select
        End If

    End Function

    ''' <summary>
    ''' Evaluates a driver install condition and returns "1" or "0". For reg, the string decides the
    ''' mode. A string starting with HKEY is a registry test. Otherwise a string containing
    ''' DriverVersion, Driverdate or DeviceType tests the data of the installed key that
    ''' Get_User_VerDate finds for parVDS. file works as in Get_User_SWInstall_Status. Nothing is
    ''' caught here, so index or conversion errors raise to the caller.
    ''' </summary>
    Public Function Get_User_DRVInstall_Status(ByRef parId As String, ByRef parVDS As String, ByRef vds_Install_con As String, ByRef vds_Install_str As String, _
                                               ByRef vds_Install_value As String, ByRef CdTag As String, Optional ByRef parBigo As String = "", Optional ByRef par_NewBigo As String = "") As String
        Dim this_Get_Ver As String
        Dim Setup_Done As String
        Dim str_Down_File As String = ""
        Dim this_Before_Ver As String
        Dim this_FileDate As Date
        Dim Fileversion_Get() As String

        Setup_Done = "0"

        Select Case UCase(vds_Install_con)
            Case UCase("reg")

                ' Registry form as in Get_User_SWInstall_Status, except the default comma test:
                ' the SW version needs a result of exactly 0 for (expected, found), while this one
                ' also accepts any result below 0.
                If UCase(Left(Trim(vds_Install_str), 4)) = UCase("HKEY") Then

                    If InStr(1, vds_Install_str, ",", vbTextCompare) > 0 Then

                        Fileversion_Get = Split(vds_Install_str, ",")
                        this_Before_Ver = sw_Install_Detect(Fileversion_Get(0))

                        If UCase(par_NewBigo) = UCase("not") Or UCase(par_NewBigo) = UCase("gre") Or UCase(par_NewBigo) = UCase("les") Then

                            Select Case UCase(par_NewBigo)
                                Case UCase("not")
                                    If g_Check_VerString(Trim(this_Before_Ver), Trim(Fileversion_Get(1))) <> 0 Then
                                        Setup_Done = "1"
                                    End If
                                Case UCase("gre")

                                    If g_Check_VerString(Trim(this_Before_Ver), Trim(Fileversion_Get(1))) >= 0 Then
                                        Setup_Done = "1"
                                    End If
                                Case UCase("les")
                                    If g_Check_VerString(Trim(this_Before_Ver), Trim(Fileversion_Get(1))) <= 0 Then
                                        Setup_Done = "1"
                                    End If

                            End Select
                        Else

                            If g_Check_VerString(Trim(Fileversion_Get(1)), Trim(this_Before_Ver)) <= 0 Then '값에 크거나 같으면
                                Setup_Done = "1"
                            End If
                        End If
                    Else
                        If UCase(par_NewBigo) = UCase("not") Then
                            If sw_Install_regKeyFind(Trim(vds_Install_str)) = False Then
                                Setup_Done = "1"
                            End If

                        Else
                            If sw_Install_regKeyFind(Trim(vds_Install_str)) = True Then
                                Setup_Done = "1"
                            End If
                        End If
                    End If

                ElseIf InStr(1, UCase(vds_Install_str), UCase("DriverVersion")) > 0 Then
                    ' The expected driver version is vds_Install_value when CdTag is "0",
                    ' otherwise the part after the comma in vds_Install_str. If it is empty or
                    ' "0", the part after the comma is used anyway, so vds_Install_str must
                    ' contain a comma or the index raises. The default test needs a result of 0
                    ' against Get_User_VerDate(parVDS, "ver").
                    If CdTag = "0" Then
                        this_Get_Ver = Trim(vds_Install_value)
                    Else
                        Fileversion_Get = Split(vds_Install_str, ",")
                        this_Get_Ver = Trim(Fileversion_Get(1))
                    End If
                    If this_Get_Ver = "" Or this_Get_Ver = "0" Then
                        Fileversion_Get = Split(vds_Install_str, ",")
                        this_Get_Ver = Trim(Fileversion_Get(1))
                    End If

                    If UCase(par_NewBigo) = UCase("not") Or UCase(par_NewBigo) = UCase("gre") Or UCase(par_NewBigo) = UCase("les") Then

                        Select Case UCase(par_NewBigo)
                            Case UCase("not")

                                If g_Check_VerString(Get_User_VerDate(parVDS, "ver"), this_Get_Ver) <> 0 Then
                                    Setup_Done = "1"
                                End If
                            Case UCase("gre")

                                If g_Check_VerString(Get_User_VerDate(parVDS, "ver"), this_Get_Ver) >= 0 Then
                                    Setup_Done = "1"
                                End If
                            Case UCase("les")
                                If g_Check_VerString(Get_User_VerDate(parVDS, "ver"), this_Get_Ver) <= 0 Then
                                    Setup_Done = "1"
                                End If
                        End Select
                    Else
                        If g_Check_VerString(Get_User_VerDate(parVDS, "ver"), this_Get_Ver) = 0 Then
                            Setup_Done = "1"
                        End If
                    End If

                ElseIf InStr(1, UCase(vds_Install_str), UCase("Driverdate")) > 0 Then
                    ' Driverdate takes its expected value the same way, but compares with plain
                    ' string comparisons against the key's date rather than g_Check_VerString.
                    ' Ordering with >= and <= is therefore character by character, which follows
                    ' date order only when both strings share the same fixed-width digit layout.
                    If CdTag = "0" Then
                        this_Get_Ver = Trim(vds_Install_value)
                    Else
                        Fileversion_Get = Split(vds_Install_str, ",")
                        this_Get_Ver = Trim(Fileversion_Get(1))
                    End If
                    If this_Get_Ver = "" Or this_Get_Ver = "0" Then
                        Fileversion_Get = Split(vds_Install_str, ",")
                        this_Get_Ver = Trim(Fileversion_Get(1))
                    End If
                    If UCase(par_NewBigo) = UCase("not") Or UCase(par_NewBigo) = UCase("gre") Or UCase(par_NewBigo) = UCase("les") Then

                        Select Case UCase(par_NewBigo)
                            Case UCase("not")

                                If Get_User_VerDate(parVDS, "date") <> Trim(this_Get_Ver) Then
                                    Setup_Done = "1"
                                End If
                            Case UCase("gre")

                                If Get_User_VerDate(parVDS, "date") >= Trim(this_Get_Ver) Then
                                    Setup_Done = "1"
                                End If
                            Case UCase("les")
                                If Get_User_VerDate(parVDS, "date") <= Trim(this_Get_Ver) Then
                                    Setup_Done = "1"
                                End If
                        End Select
                    Else
                        If Trim(this_Get_Ver) = Get_User_VerDate(parVDS, "date") Then
                            Setup_Done = "1"
                        End If
                    End If
                ElseIf InStr(1, UCase(vds_Install_str), UCase("DeviceType")) > 0 Then
                    ' Here "not" is compared without uppercasing, so only lowercase not selects
                    ' the negated test; "NOT" falls into the default branch.
                    If par_NewBigo = "not" Then
                        If parBigo = "0" Then
                            If Get_Devicetype("0", Trim(vds_Install_value)) = False Then
                                Setup_Done = "1"
                            End If
                        Else
                            If Get_Devicetype("1", Trim(vds_Install_value)) = False Then
                                Setup_Done = "1"
                            End If
                        End If
                    Else

                        If parBigo = "0" Then
                            If Get_Devicetype("0", Trim(vds_Install_value)) = True Then
                                Setup_Done = "1"
                            End If
                        Else
                            If Get_Devicetype("1", Trim(vds_Install_value)) = True Then
                                Setup_Done = "1"
                            End If
                        End If

                    End If
                End If
            Case UCase("file")

                Select Case Trim(UCase(vds_Install_str))
                    ' For find, gre and les match no Case in the inner Select, so they leave the
                    ' result at "0". Only not (file missing) and the default (file present) can
                    ' pass.
                    Case UCase("find")
                        Fileversion_Get = Split(vds_Install_value, ",")
                        Select Case Trim(UCase(Fileversion_Get(0)))
                            Case UCase("%reg%")
                                str_Down_File = sw_Install_Detect(Fileversion_Get(2)) & Fileversion_Get(1)
                            Case UCase("%systemroot%"), UCase("%windir%")
                                str_Down_File = Trim(g_Get_WindowsDir) & Fileversion_Get(1)
                            Case UCase("%system32root%")
                                str_Down_File = Win_Sysdir & Fileversion_Get(1)
                            Case UCase("%programfiles%")
                                str_Down_File = Environ("programfiles") & Fileversion_Get(1)

                            Case UCase("%root%")
                                str_Down_File = Left(Trim(g_Get_WindowsDir), 3) & Fileversion_Get(1)

                            Case UCase("%downpath%")
                                str_Down_File = Inst_Path & "update\" & parId & Fileversion_Get(1)
                            Case UCase("%system64root%")
                                str_Down_File = Win_Sys64dir & Fileversion_Get(1)
                        End Select
                        If InStr(UCase(Trim(Fileversion_Get(0))), UCase("%windir%"), vbTextCompare) > 0 And UBound(Fileversion_Get) = 0 Then
                            str_Down_File = Replace(UCase(Fileversion_Get(0)), UCase("%windir%"), Trim(g_Get_WindowsDir), 1, -1, CompareMethod.Binary)
                        End If
                        If Not str_Down_File = "" Then

                            If UCase(par_NewBigo) = UCase("not") Or UCase(par_NewBigo) = UCase("gre") Or UCase(par_NewBigo) = UCase("les") Then

                                Select Case UCase(par_NewBigo)
                                    Case UCase("not")
                                        If g_Exist_File(str_Down_File) Then

                                        Else
                                            Setup_Done = "1"
                                        End If

                                End Select
                            Else
                                If g_Exist_File(str_Down_File) Then
                                    Setup_Done = "1"
                                End If
                            End If
                        End If
                    ' ver and date follow Get_User_SWInstall_Status: operators compare (found,
                    ' expected), and the default needs a result of 0 for (expected, found).
                    Case UCase("ver"), UCase("date")
                        Fileversion_Get = Split(vds_Install_value, ",")
                        Select Case Trim(UCase(Fileversion_Get(0)))
                            Case UCase("%reg%")
                                str_Down_File = sw_Install_Detect(Fileversion_Get(3)) & Fileversion_Get(1)
                            Case UCase("%systemroot%"), UCase("%windir%")
                                str_Down_File = Trim(g_Get_WindowsDir) & Fileversion_Get(1)
                            Case UCase("%system32root%")
                                str_Down_File = Win_Sysdir & Fileversion_Get(1)
                            Case UCase("%programfiles%")
                                str_Down_File = Environ("programfiles") & Fileversion_Get(1)
                            Case UCase("%root%")
                                str_Down_File = Left(Trim(g_Get_WindowsDir), 3) & Fileversion_Get(1)
                            Case UCase("%downpath%")
                                str_Down_File = Inst_Path & "update\" & parId & Fileversion_Get(1)
                            Case UCase("%system64root%")
                                str_Down_File = Win_Sys64dir & Fileversion_Get(1)
                        End Select

                        If InStr(UCase(Trim(Fileversion_Get(0))), UCase("%windir%"), vbTextCompare) > 0 And UBound(Fileversion_Get) = 0 Then
                            str_Down_File = Replace(UCase(Fileversion_Get(0)), UCase("%windir%"), Trim(g_Get_WindowsDir), 1, -1, CompareMethod.Binary)
                        End If
                        If Not str_Down_File = "" Then
                            If Trim(UCase(vds_Install_str)) = UCase("date") Then
                                If g_Exist_File(str_Down_File) Then
                                    this_FileDate = FileDateTime(str_Down_File)
                                    this_Before_Ver = VB6.Format((this_FileDate), "yyyymmddhhmm")
                                Else
                                    this_Before_Ver = "0"
                                End If
                            Else
                                this_Before_Ver = g_Get_FileVersion(str_Down_File)
                            End If

                            If UCase(par_NewBigo) = UCase("not") Or UCase(par_NewBigo) = UCase("gre") Or UCase(par_NewBigo) = UCase("les") Then

                                Select Case UCase(par_NewBigo)
                                    Case UCase("not")
                                        If g_Check_VerString(this_Before_Ver, Fileversion_Get(2)) <> 0 Then
                                            Setup_Done = "1"
                                        End If
                                    Case UCase("gre")

                                        If g_Check_VerString(this_Before_Ver, Fileversion_Get(2)) >= 0 Then
                                            Setup_Done = "1"
                                        End If
                                    Case UCase("les")
                                        If g_Check_VerString(this_Before_Ver, Fileversion_Get(2)) <= 0 Then
                                            Setup_Done = "1"
                                        End If
                                End Select
                            Else
                                If g_Check_VerString(Fileversion_Get(2), this_Before_Ver) = 0 Then
                                    Setup_Done = "1"
                                End If
                            End If
                        End If
                End Select

        End Select

        Get_User_DRVInstall_Status = Setup_Done

    End Function

    ''' <summary>
    ''' Returns the version (parStr "ver") or, for any other parStr, the date of the first installed
    ''' key that matches Reg_key, using the direct, PCI-prefix and comma-list matching of
    ''' Xml_Temp_To_DownFile. Returns "0" when no key matches. Example: for Reg_key "USB\A,USB\B"
    ''' and a key "USB\B&amp;X" whose version is "3.0", "ver" returns "3.0".
    ''' </summary>
    Public Function Get_User_VerDate(ByRef Reg_key As String, ByRef parStr As String) As String
        Dim Prod_Ver_Date As String

        Prod_Ver_Date = "0"

        Dim Hp_hdd_cnt, i_dev As Short
        Dim dev_list() As String
        Dim dev_Bound As Object
        ' For each key, direct containment jumps to new_try_win, which reads the arrays and leaves
        ' the loop. Otherwise new_try_pci tries the weaker forms, and on failure the loop moves
        ' on. The comma list here does not skip empty elements, and an empty element matches any
        ' key.
        For Hp_hdd_cnt = 0 To HWKey_Count 'VDS KEY 반복 확인
            If InStr(1, UCase(Reg_key), UCase(HwKey_id_Array(Hp_hdd_cnt))) > 0 Then
                GoTo new_try_win
            End If
            GoTo new_try_pci
new_try_win:

            If parStr = "ver" Then
                Prod_Ver_Date = HwKey_Ver_Array(Hp_hdd_cnt)
            Else
                Prod_Ver_Date = HwKey_Date_Array(Hp_hdd_cnt)
            End If
            Exit For
new_try_pci:
            If InStr(1, Reg_key, "PCI\", vbTextCompare) > 0 And Left(UCase(HwKey_id_Array(Hp_hdd_cnt)), 3) = UCase("PCI") Then
                If InStr(1, UCase(Reg_key), UCase("subsys")) > 0 Then
                    If InStr(1, UCase(Reg_key), UCase(HwKey_id_Array(Hp_hdd_cnt))) > 0 Then
                        GoTo new_try_win
                    End If
                ElseIf InStr(1, UCase(Reg_key), UCase(Left(HwKey_id_Array(Hp_hdd_cnt), 21))) > 0 Then
                    GoTo new_try_win
                End If
            Else
                dev_list = Split(Reg_key, ",")
                dev_Bound = Split(Reg_key, ",")
                For i_dev = 0 To UBound(dev_Bound)
                    If InStr(1, UCase(HwKey_id_Array(Hp_hdd_cnt)), UCase(dev_list(i_dev))) > 0 Then
                        GoTo new_try_win
                    End If
                Next
            End If
        Next
        System.Windows.Forms.Application.DoEvents()

        Get_User_VerDate = Prod_Ver_Date

    End Function

    ''' <summary>
    ''' Evaluates a condition combined with an operator par_NCheck (not, gre or les). Only not has
    ''' special handling for compound (&amp;&amp; or ||), hwkey and verfield conditions. Every other
    ''' combination, including those conditions under gre or les, goes to the type's status
    ''' function, which recognises only reg and file and otherwise returns "0". par_NCurVer carries
    ''' the up_install_str that the S/W verfield test reads.
    ''' </summary>
    Public Function New_AddBeforeCheck(ByRef par_NCheck As String, ByRef par_NId As String, ByRef par_NType As String, ByRef par_NVds As String, _
                                       ByRef par_NCon As String, ByRef par_NStr As String, ByRef par_NValue As String, Optional ByRef par_NCurVer As String = "") As Boolean
        Dim first_Check, second_Check As Boolean
        Dim i_con, i_sub, Prod_cnt, i_hw, i_vds As Short
        Dim con_Bound, sub_Bound, hw_Bound, vds_Bound As Object
        Dim con_SP(), str_SP() As String
        Dim hw_SP(), vds_SP(), or_SP(), and_SP(), field_SP(), cur_SP() As String
        Dim be_Result As Boolean
        Dim sw_Ver, field_Type, field_Ver, cur_Str As String
        Dim this_Check As Boolean = False

        ' A condition of "0" or empty passes at once, whatever the operator.
        If Trim(par_NCon) = "0" Or par_NCon = "" Then
            this_Check = True
        ElseIf InStr(1, UCase(par_NCon), UCase("&&")) > 0 And UCase(par_NCheck) = UCase("not") Then
            ' not with &&: each part goes to Be_All_Check with the operator. first_Check records
            ' part 0, and second_Check the latest of the later parts, each overwriting the one
            ' before. The whole passes only when both recorded results are False. Example: in
            ' A&&B, A passing gives False; both failing gives True. With three parts, only the
            ' first and the third count.
            con_SP = Split(par_NCon, "&&")
            str_SP = Split(par_NStr, "&&")
            con_Bound = Split(par_NCon, "&&")
            For i_con = 0 To UBound(con_Bound)
                be_Result = Be_All_Check(par_NId, par_NType, par_NVds, con_SP(i_con), str_SP(i_con), par_NValue, par_NCheck)
                If be_Result Then
                    If i_con = 0 Then
                        first_Check = True
                    Else
                        second_Check = True
                    End If
                ElseIf i_con = 0 Then
                    first_Check = False
                Else
                    second_Check = False
                End If
            Next
            If Not first_Check And Not second_Check Then
                this_Check = True
            Else
                this_Check = False
            End If
        ElseIf InStr(1, UCase(par_NCon), UCase("||")) > 0 And UCase(par_NCheck) = UCase("not") Then
            ' not with ||: results are recorded the same way, but the whole passes when at least
            ' one of the two recorded results is False. Example: A passes and B fails gives True;
            ' both passing gives False.
            con_SP = Split(par_NCon, "||")
            str_SP = Split(par_NStr, "||")
            con_Bound = Split(par_NCon, "||")
            For i_con = 0 To UBound(con_Bound)
                be_Result = Be_All_Check(par_NId, par_NType, par_NVds, con_SP(i_con), str_SP(i_con), par_NValue, par_NCheck)
                If be_Result Then
                    If i_con = 0 Then
                        first_Check = True
                    Else
                        second_Check = True
                    End If
                ElseIf i_con = 0 Then
                    first_Check = False
                Else
                    second_Check = False
                End If
            Next
            If Not first_Check Or Not second_Check Then
                this_Check = True
            Else
                this_Check = False
            End If
        ElseIf UCase(Trim(par_NCon)) = UCase("hwkey") And UCase(par_NCheck) = UCase("not") Then
            ' hwkey under not: the loop looks for installed hardware listed in par_NStr, matching
            ' the whole key, its first 21 characters for PCI keys, or a comma fragment contained
            ' in the key. The outcome is then inverted, so the condition passes only when none of
            ' the listed hardware is found. An empty or "0" string passes at once.
            If Trim(par_NStr) = "0" Or par_NStr = "" Then
                this_Check = True
            Else
                For Prod_cnt = 0 To HWKey_Count
                    If InStr(1, UCase(par_NStr), UCase(HwKey_id_Array(Prod_cnt))) > 0 Then
                        this_Check = True
                        Exit For
                    End If
                    If InStr(1, par_NStr, "PCI\", vbTextCompare) > 0 And Left(UCase(HwKey_id_Array(Prod_cnt)), 3) = UCase("PCI") Then
                        If InStr(1, UCase(par_NStr), UCase("subsys")) > 0 Then
                            If InStr(1, UCase(par_NStr), UCase(HwKey_id_Array(Prod_cnt))) > 0 Then
                                this_Check = True
                                Exit For
                            End If
                        ElseIf InStr(1, UCase(par_NStr), UCase(Left(HwKey_id_Array(Prod_cnt), 21))) > 0 Then
                            this_Check = True
                            Exit For
                        End If
                    Else
                        hw_SP = Split(par_NStr, ",")
                        hw_Bound = Split(par_NStr, ",")
                        For i_hw = 0 To UBound(hw_Bound)
                            If InStr(1, UCase(HwKey_id_Array(Prod_cnt)), UCase(hw_SP(i_hw))) > 0 Then
                                this_Check = True
                                Exit For
                            End If
                        Next
                    End If
                Next
                If Not this_Check Then
                    this_Check = True
                Else
                    this_Check = False
                End If
            End If
        ElseIf UCase(Trim(par_NCon)) = UCase("verfield") And UCase(par_NCheck) = UCase("not") Then
            ' verfield under not applies the same *, = and - tests as Before_Status_Check and then
            ' inverts the outcome. It passes when no matching key's version (D), or the registry
            ' value (S/W), fits the field; the D loop stops at the first key that fits.
            If Trim(par_NStr) = "0" Or par_NStr = "" Then
                this_Check = True
            Else
                Select Case UCase(par_NType)
                    Case "D"
                        For Prod_cnt = 0 To HWKey_Count
                            If InStr(1, UCase(par_NVds), UCase(HwKey_id_Array(Prod_cnt))) > 0 Then
                                GoTo field_try_win
                            End If
                            GoTo field_try_pci
field_try_win:
                            field_SP = Split(par_NStr, ",")
                            field_Type = UCase(Trim(field_SP(0)))
                            field_Ver = UCase(Trim(field_SP(1)))
                            Select Case Trim(field_Type)
                                Case "*"
                                    If field_Ver = UCase(Left(HwKey_Ver_Array(Prod_cnt), Len(field_Ver))) Then
                                        this_Check = True
                                        Exit For
                                    End If
                                Case "="
                                    or_SP = Split(field_Ver, "||")
                                    sub_Bound = Split(field_Ver, "||")
                                    For i_sub = 0 To UBound(sub_Bound)
                                        If UCase(Trim(or_SP(i_sub))) = UCase(Trim(HwKey_Ver_Array(Prod_cnt))) Then
                                            this_Check = True
                                            Exit For
                                        End If
                                    Next
                                    If this_Check Then Exit For
                                Case "-"
                                    and_SP = Split(field_Ver, "&&")
                                    sub_Bound = Split(field_Ver, "&&")
                                    For i_sub = 0 To UBound(sub_Bound)
                                        or_SP = Split(and_SP(i_sub), "||")
                                        If g_Check_VerString(Left(HwKey_Ver_Array(Prod_cnt), Len(Trim(or_SP(0)))), Trim(or_SP(0))) >= 0 AndAlso g_Check_VerString(Left(HwKey_Ver_Array(Prod_cnt), Len(Trim(or_SP(1)))), Trim(or_SP(1))) <= 0 Then
                                            this_Check = True
                                            Exit For
                                        End If
                                    Next
                                    If this_Check Then Exit For
                            End Select
                            GoTo field_try_next
field_try_pci:
                            If InStr(1, par_NVds, "PCI\", vbTextCompare) > 0 And Left(UCase(HwKey_id_Array(Prod_cnt)), 3) = UCase("PCI") Then
                                If InStr(1, UCase(par_NVds), UCase("subsys")) > 0 Then
                                    If InStr(1, UCase(par_NVds), UCase(HwKey_id_Array(Prod_cnt))) > 0 Then
                                        GoTo field_try_win
                                    End If
                                ElseIf InStr(1, UCase(par_NVds), UCase(Left(HwKey_id_Array(Prod_cnt), 21))) > 0 Then
                                    GoTo field_try_win
                                End If
                            Else
                                vds_SP = Split(par_NVds, ",")
                                vds_Bound = Split(par_NVds, ",")
                                For i_vds = 0 To UBound(vds_Bound)
                                    If Not vds_SP(i_vds).Trim = "" Then
                                        If InStr(1, UCase(HwKey_id_Array(Prod_cnt)), UCase(vds_SP(i_vds))) > 0 Then
                                            GoTo field_try_win
                                        End If
                                    End If
                                Next
                            End If
field_try_next:
                        Next
                    Case "S", "W"
                        field_SP = Split(par_NStr, ",")
                        field_Type = UCase(Trim(field_SP(0)))
                        field_Ver = UCase(Trim(field_SP(1)))
                        ' For S and W, the registry path is the first comma part of par_NCurVer.
                        ' When the argument is omitted, Split of the empty string yields one empty
                        ' part, and that is what sw_Install_Detect receives.
                        cur_Str = par_NCurVer
                        cur_SP = Split(cur_Str, ",")
                        sw_Ver = sw_Install_Detect(cur_SP(0))
                        If (Not sw_Ver = "0") Or sw_Ver = "0" Then
                            Select Case Trim(field_Type)
                                Case "*"
                                    If field_Ver = UCase(Left(sw_Ver, Len(field_Ver))) Then
                                        this_Check = True
                                    End If
                                Case "="
                                    or_SP = Split(field_Ver, "||")
                                    sub_Bound = Split(field_Ver, "||")
                                    For i_sub = 0 To UBound(sub_Bound)
                                        If UCase(Trim(or_SP(i_sub))) = UCase(Trim(sw_Ver)) Then
                                            this_Check = True
                                            Exit For
                                        End If
                                    Next
                                Case "-"
                                    and_SP = Split(field_Ver, "&&")
                                    sub_Bound = Split(field_Ver, "&&")
                                    For i_sub = 0 To UBound(sub_Bound)
                                        or_SP = Split(and_SP(i_sub), "||")
                                        If g_Check_VerString(Left(sw_Ver, Len(Trim(or_SP(0)))), Trim(or_SP(0))) >= 0 AndAlso g_Check_VerString(Left(sw_Ver, Len(Trim(or_SP(1)))), Trim(or_SP(1))) <= 0 Then
                                            this_Check = True
                                            Exit For
                                        End If
                                    Next
                            End Select
                        End If
                End Select
                If Not this_Check Then
                    this_Check = True
                Else
                    this_Check = False
                End If
            End If
        Else
            ' Plain conditions go to the type's status function with the operator forwarded,
            ' parBigo "0", and CdTag "0" for drivers. Any type other than D, S or W leaves the
            ' result False.
            Select Case UCase(par_NType)
                Case "D"
                    If Get_User_DRVInstall_Status(par_NId, par_NVds, par_NCon, par_NStr, par_NValue, "0", "0", par_NCheck) = "1" Then
                        this_Check = True
                    Else
                        this_Check = False
                    End If
                Case "S", "W"
                    If Get_User_SWInstall_Status(par_NId, par_NCon, par_NStr, par_NValue, "0", par_NCheck) = "1" Then
                        this_Check = True
                    Else
                        this_Check = False
                    End If
            End Select
        End If

        New_AddBeforeCheck = this_Check

    End Function

    ''' <summary>
    ''' Returns True when every user_update in up_down_tmp.xml whose up_priority is not "0" has an
    ''' attribute named parAttr, compared ignoring case. Entries with up_priority "0" are exempt,
    ''' and an empty list gives True. Any error, such as a missing file or an entry without
    ''' up_priority, sends control to Error_Attr and returns False.
    ''' </summary>
    Public Function Exist_Attribute(ByVal parAttr As String) As Boolean
        On Error GoTo Error_Attr
        Dim this_Value As Boolean
        Dim Attr_Count As Integer
        Dim i As Integer
        Dim this_NodeAttr As System.Xml.XmlNode
        Dim All_Node_List As Object
        Dim this_first_Value As String
        Dim down_root As Xml.XmlElement
        Dim Get_Attr_Name As String

        Dim downxmlDoc As New System.Xml.XmlDocument

        downxmlDoc.Load(Inst_Path_V_User & "up_down_tmp.xml")

        down_root = downxmlDoc.DocumentElement

        All_Node_List = downxmlDoc.SelectNodes("//user_update")
        Exist_Attribute = True

        For Each this_NodeAttr In All_Node_List
            Attr_Count = this_NodeAttr.Attributes.Count
            this_Value = False
            ' up_priority is read from every entry before the exemption test, so an entry lacking
            ' it raises here and the whole check returns False.
            this_first_Value = this_NodeAttr.Attributes.GetNamedItem("up_priority").InnerText
            If Not this_first_Value = "0" Then
                For i = 0 To Attr_Count - 1
                    Get_Attr_Name = this_NodeAttr.Attributes.Item(i).Name
                    If UCase(Get_Attr_Name) = UCase(parAttr) Then
                        this_Value = True
                        Exit For
                    End If
                Next
            Else
                this_Value = True
            End If
            If this_Value = False Then
                Exist_Attribute = False

                Exit For
            End If

        Next
        downxmlDoc = Nothing
        down_root = Nothing
        this_NodeAttr = Nothing
        All_Node_List = Nothing

        Exit Function
' Any exception ends the check with False, even if the entries examined so far all had the
' attribute.
Error_Attr:
        Exist_Attribute = False

    End Function

End Module

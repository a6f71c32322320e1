' Reads the machine's detected devices from driver.xml into parallel module arrays, then uses them
' together with up_down_tmp.xml to decide which entries of the update list up_list_1.xml still
' apply. Get_User_All_DVS_id must run first, because every matching routine scans HwKey_id_Array,
' HwKey_Ver_Array and HWKey_Count. UP_ListFile_NotDetect_Item_Delete walks each update item and
' picks a hardware, software or patch check from the part of its id after the underscore.
' Depending on the check, it drops the item, resets its setup flags, or marks it for download, and
' then saves the file. The recheck functions share one convention: mode "re" returning True makes
' the caller reset setup and runsetup to "0", and "del" returning True makes it remove the item.
Option Strict Off
Option Explicit On
Imports System.Xml
Imports System.Management
Imports Microsoft.VisualBasic.Compatibility
Module getversion
    ''' <summary>
    ''' Parallel arrays filled by Get_User_All_DVS_id: slot i of HwKey_id_Array, HwKey_Ver_Array and
    ''' HwKey_Date_Array describes the same device record, and an empty or missing value is stored
    ''' as "0".
    ''' </summary>
    Public HwKey_Ver_Array() As String
    Public HwKey_id_Array() As String
    Public HwKey_Date_Array() As String
    ''' <summary>
    ''' Highest valid index into the three arrays, not a count: loops run 0 To HWKey_Count, and -1
    ''' means no device, which makes every such loop run zero times.
    ''' </summary>
    Public HWKey_Count As Short
    ''' <summary>
    ''' Flags for the user32 RemoveMenu call: MF_BYPOSITION makes nPosition a zero-based item
    ''' position rather than a command id.
    ''' </summary>
    Public Const MF_BYPOSITION As Short = 1024
    Public Const MF_REMOVE As Short = 4096

    Public Declare Function UpdateDrv4PNPDevices Lib "devinst" (ByVal hwndParent As Integer, ByVal HardwareId As String, ByVal HardwareDesc As String, ByVal FullInfPath As String, ByVal InstallFlags As Integer, ByVal bSelDesc As Integer, ByRef bRebootRequired As Integer) As Integer
    Public Declare Function FindCompHardwareId Lib "devinst" (ByVal String1 As String, ByVal String2 As String, ByVal ReturnString As String) As Integer
    ''' <summary>
    ''' Win32 menu APIs: GetSystemMenu returns a window's system menu handle, GetMenuItemCount its
    ''' number of items, RemoveMenu deletes one, and DrawMenuBar repaints the menu bar after a
    ''' change.
    ''' </summary>
    Public Declare Function DrawMenuBar Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function GetMenuItemCount Lib "user32" (ByVal hMenu As Integer) As Integer
    Public Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Integer) As Integer
    Public Declare Function RemoveMenu Lib "user32" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer

    ''' <summary>
    ''' Returns the version of the first device in the hardware arrays that matches Reg_key, or "0"
    ''' when none matches or HWKey_Count is -1.
    ''' </summary>
    Public Function Get_User_Driver_Ver(ByRef Reg_key As String) As String
        Get_User_Driver_Ver = "0"
        '//////디바이스 새로 조회
        Dim i As Short
        Dim inst_Arr() As String
        For i = 0 To HWKey_Count
            ' First test: the stored device ID occurs anywhere in Reg_key, ignoring case.
            If InStr(1, UCase(Reg_key), UCase(HwKey_id_Array(i))) > 0 Then
                Get_User_Driver_Ver = HwKey_Ver_Array(i)
                GoTo End_FUN
            End If
            
            ' The final InStr argument 1 is a text comparison, so "pci\" matches too. The looser
            ' PCI rules apply only when the stored ID also starts with PCI; any other pairing
            ' falls to the comma-list test below.
            If InStr(1, Reg_key, "PCI\", 1) > 0 And (UCase(Left(HwKey_id_Array(i), 3)) = UCase("PCI")) Then
                ' With a SUBSYS part, the full stored ID must appear, so this repeats the first
                ' test.
                If InStr(1, UCase(Reg_key), UCase("subsys")) > 0 Then
                    If InStr(1, UCase(Reg_key), UCase(HwKey_id_Array(i))) > 0 Then
                        Get_User_Driver_Ver = HwKey_Ver_Array(i)
                        GoTo End_FUN
                    End If
                Else
                    ' Without SUBSYS, only the first 21 characters of the stored ID are compared.
                    ' For PCI\VEN_1234&DEV_5678&SUBSYS_... that is exactly PCI\VEN_1234&DEV_5678,
                    ' so any subsystem or revision of that vendor and device matches.
                    If InStr(1, UCase(Reg_key), UCase(Left(HwKey_id_Array(i), 21))) > 0 Then
                        Get_User_Driver_Ver = HwKey_Ver_Array(i)
                        GoTo End_FUN
                    End If
                End If
            Else
                ' Non-PCI case: Reg_key is treated as a comma list, and a match is any piece that
                ' occurs inside the stored ID, the reverse direction of the first test. Pieces are
                ' not trimmed here, so a space after a comma becomes part of the searched text.
                inst_Arr = Split(Reg_key, ",")
                Dim gArr = Split(Reg_key, ",")
                Dim j As Short
                For j = 0 To UBound(gArr)
                    If InStr(1, UCase(HwKey_id_Array(i)), UCase(inst_Arr(j))) > 0 Then
                        Get_User_Driver_Ver = HwKey_Ver_Array(i)
                        GoTo End_FUN
                    End If
                Next
            End If
        Next
' Every match jumps here; DoEvents lets the UI handle pending messages before the result is
' returned.
End_FUN:
        System.Windows.Forms.Application.DoEvents()
    End Function

    '----------------------------------------------------------------------------------------------
    '장치 유형 확인: parValue (쉼표로 구분한 장치 ID) 중 하나가 driver.xml 의 장치에 있으면 True
    '----------------------------------------------------------------------------------------------
    Public Function Get_Devicetype(ByVal parMode As String, ByVal parValue As String) As Boolean
        Dim i As Short
        ' Each trimmed piece of parValue is tested for containment inside each stored ID. Blank
        ' pieces and blank IDs are skipped, since InStr with an empty search string returns 1.
        ' Example: "ABC, XYZ" splits into "ABC" and " XYZ", and the trimmed "XYZ" matches a stored
        ' ID "ROOT\XYZ01".
        Dim dev_Arr() As String = Split(parValue, ",")
        Dim j As Integer
        Get_Devicetype = False
        For i = 0 To HWKey_Count
            For j = 0 To UBound(dev_Arr)
                If Trim(dev_Arr(j)) <> "" And HwKey_id_Array(i) <> "" Then
                    If InStr(1, UCase(HwKey_id_Array(i)), UCase(Trim(dev_Arr(j)))) > 0 Then
                        Return True
                    End If
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Fills the hardware arrays from driver.xml in Inst_Path_V_User, treating the parent of each
    ''' STATUS element as one device record with DETECT, VER and DRIVERDATE entries.
    ''' </summary>
    Public Sub Get_User_All_DVS_id()

        Dim Xdoc As XmlDocument
        Dim xNode As XmlNode
        Dim i As Integer
        Dim s_count As Short
        On Error GoTo Err_File_Load
        Xdoc = New XmlDocument
        Dim users_list As XmlNodeList
        Dim xRoot As XmlElement
        Dim xstatus_node, item_node As XmlNode
        Dim det, drv_ver As XmlNode
        Dim drv_date As XmlNode
        Dim pos As Short
        Xdoc.Load(Inst_Path_V_User & "driver.xml")


        ' Two passes are made: this first one only counts STATUS nodes to size the arrays, so they
        ' are large enough even though records without DETECT are skipped later.
        HWKey_Count = 0
        i = 0
        xRoot = Xdoc.DocumentElement
        users_list = Xdoc.SelectNodes("//STATUS")

        If users_list Is Nothing Then
            Xdoc = Nothing
            xRoot = Nothing
            xNode = Nothing
            users_list = Nothing
            Exit Sub
        End If

        For Each xNode In users_list
            HWKey_Count = HWKey_Count + 1
        Next

        ' Turns the count into a last index; with no STATUS nodes it becomes -1 and the sub
        ' returns before the ReDim, leaving any earlier array contents in place.
        HWKey_Count = HWKey_Count - 1
        If HWKey_Count < 0 Then
            Xdoc = Nothing
            xRoot = Nothing
            xNode = Nothing
            users_list = Nothing
            Exit Sub
        End If


        ' ReDim without Preserve discards the contents from an earlier load.
        ReDim HwKey_id_Array(HWKey_Count)
        ReDim HwKey_Ver_Array(HWKey_Count)
        ReDim HwKey_Date_Array(HWKey_Count)

        xRoot = Xdoc.DocumentElement
        users_list = Xdoc.SelectNodes("//STATUS")
        For Each xNode In users_list
            item_node = xNode.ParentNode
            ' .//DETECT searches all descendants of the record, whereas VER and DRIVERDATE below
            ' must be direct children.
            det = item_node.SelectSingleNode(".//DETECT")
            If det Is Nothing Then
            Else

                ' The text compare finds "REV" in any case. The ID is cut two characters before
                ' it, dropping the separator and the revision: for "PCI\VEN_1234&DEV_5678&REV_01",
                ' pos is 23 and Left(..., 21) gives "PCI\VEN_1234&DEV_5678".
                pos = InStr(1, det.InnerText, "REV", 1)
                If pos > 0 Then

                    If Left(det.InnerText, pos - 2) = "" Then
                        ' Empty IDs become "0" so that later InStr checks never search for an
                        ' empty string, which would match every key.
                        HwKey_id_Array(i) = "0"
                    Else
                        HwKey_id_Array(i) = Left(det.InnerText, pos - 2)
                    End If
                Else
                    If det.InnerText = "" Then
                        HwKey_id_Array(i) = "0"
                    Else
                        HwKey_id_Array(i) = det.InnerText
                    End If

                End If

                drv_ver = item_node.SelectSingleNode("./VER")
                If drv_ver Is Nothing Then
                    HwKey_Ver_Array(i) = "0"
                Else
                    If drv_ver.InnerText = "" Then
                        HwKey_Ver_Array(i) = "0"
                    Else
                        HwKey_Ver_Array(i) = drv_ver.InnerText
                    End If
                End If

                drv_date = item_node.SelectSingleNode("./DRIVERDATE")
                If drv_date Is Nothing Then
                    HwKey_Date_Array(i) = "0"
                Else
                    If drv_date.InnerText = "" Then
                        HwKey_Date_Array(i) = "0"
                    Else
                        HwKey_Date_Array(i) = drv_date.InnerText
                    End If
                End If

                ' i only advances for items that have a DETECT node; HWKey_Count is set from it
                ' after the loop, so the loops visit the filled slots only.
                i = i + 1
            End If
            ' The per-record DoEvents and 10 ms sleep keep the UI responsive, at a cost of about
            ' 10 ms per STATUS node.
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Next xNode
        ' Shrinks the last index to the records actually filled; the arrays keep their larger
        ' size, but the scanning loops stop here.
        HWKey_Count = i - 1

        System.Windows.Forms.Application.DoEvents()
        Xdoc = Nothing
        xRoot = Nothing
        users_list = Nothing
        xNode = Nothing
        xstatus_node = Nothing
        item_node = Nothing
        det = Nothing
        drv_ver = Nothing
        drv_date = Nothing
        Exit Sub
' If driver.xml is missing or malformed, the error is cleared and no device is listed.
Err_File_Load:
        Err.Clear()
        ' With -1, the scanning loops in the other routines run zero times, so nothing is detected
        ' as present.
        HWKey_Count = -1
    End Sub

    ''' <summary>
    ''' Rechecks each up_list_1.xml item that has a detect attribute against the current machine,
    ''' then writes the file back. Each item is removed, has setup and runsetup reset to "0", or is
    ''' selected for download. Any error, including a missing attribute, resumes at the next
    ''' statement through Resume Next.
    ''' </summary>
    Public Sub UP_ListFile_NotDetect_Item_Delete()
        Dim Xdoc As XmlDocument
        Dim xNode As XmlNode
        Dim i As Integer

        Dim store_sizeAttr As XmlElement
        Dim store_list As XmlNodeList
        Dim det_check As Boolean
        Dim UP_Detect_Chk As String

        On Error GoTo Err_File_Load
        Xdoc = New XmlDocument
        Dim item_node, xfind_node As XmlNode
        Dim up_updown As XmlNode
        Dim gcmp As String
        Dim gcmp_Arr() As String
        Dim l_id As String
        Dim gisDel As Boolean
        Dim up_det As String
        Dim up_setup, up_run As String
        Dim up_id_str, Get_parid As String
        Xdoc.Load(Inst_Path_V_User & "up_list_1.xml")
        store_sizeAttr = Xdoc.DocumentElement
        store_list = Xdoc.SelectNodes("//item")
        ' Iterates over a copied list so that RemoveChild inside the loop cannot disturb the live
        ' XmlNodeList.
        For Each xNode In store_list.Cast(Of XmlNode)().ToList()
            item_node = xNode
            det_check = False
            up_det = "" : up_setup = "" : up_run = "" : up_id_str = ""
            ' GetNamedItem gives Nothing for a missing attribute; the error then resumes on the
            ' next line, and the variable keeps the empty string set just above.
            up_det = item_node.Attributes.GetNamedItem("detect").InnerText
            up_setup = item_node.Attributes.GetNamedItem("setup").InnerText
            up_run = item_node.Attributes.GetNamedItem("runsetup").InnerText
            up_id_str = item_node.Attributes.GetNamedItem("id").InnerText
            Get_parid = up_id_str
            System.Windows.Forms.Application.DoEvents()

            ' Items with an empty detect attribute are left unchanged, including their download
            ' flags.
            If up_det <> "" Then

                '//////디바이스 재체크
                gcmp_Arr = Split(up_id_str, "_")
                ' The part after the first underscore selects the check: D compares with the
                ' hardware arrays, S uses Get_Remove_SWRecheck and W uses Get_Remove_WinRecheck.
                ' An id of "12_D" yields "D". An id without an underscore fails here, Resume Next
                ' leaves the whole id in up_id_str, and the Select matches no case.
                up_id_str = gcmp_Arr(1)

                Select Case UCase(up_id_str)
                    Case "D"
                        Dim j As Short
                        ' Applies the same three matching rules as Get_User_Driver_Ver to the
                        ' item's detect string; det_check records whether any detected device
                        ' matches.
                        For j = 0 To HWKey_Count
                            If InStr(1, UCase(up_det), UCase(HwKey_id_Array(j))) > 0 Then
                                det_check = True
                                Exit For
                            End If

                            If InStr(1, up_det, "PCI\", 1) > 0 And (UCase(Left(HwKey_id_Array(j), 3)) = UCase("PCI")) Then
                                If InStr(1, UCase(up_det), UCase("subsys")) > 0 Then
                                    If InStr(1, UCase(up_det), UCase(HwKey_id_Array(j))) > 0 Then
                                        det_check = True
                                        Exit For
                                    End If
                                Else
                                    If InStr(1, UCase(up_det), UCase(Left(HwKey_id_Array(j), 21))) > 0 Then
                                        det_check = True
                                        Exit For
                                    End If
                                End If
                            Else
                                Dim inst_Arr() = Split(up_det, ",")
                                Dim gArr = Split(up_det, ",")
                                Dim m As Short
                                For m = 0 To UBound(gArr)
                                    If InStr(1, UCase(HwKey_id_Array(j)), UCase(inst_Arr(m))) > 0 Then
                                        det_check = True
                                        ' This Exit For leaves only the loop over m; the scan over
                                        ' j continues, but det_check stays True.
                                        Exit For
                                    End If
                                Next
                            End If

                        Next
                        UP_Detect_Chk = ""


                        gisDel = False

                        ' No device on this machine matches the item, so it is dropped.
                        If det_check = False Then

                            gisDel = True
                            up_updown = item_node.ParentNode
                            up_updown.RemoveChild(item_node)
                        Else
                            ' For setup "1", the flags are reset when Get_Remove_Recheck "re"
                            ' holds. Otherwise, an item with runsetup "0" is removed when the
                            ' "del" check holds.
                            If up_setup = "1" Then
                                If Get_Remove_Recheck(up_det, "re") = True Then
                                    item_node.Attributes.GetNamedItem("runsetup").InnerText = "0"
                                    item_node.Attributes.GetNamedItem("setup").InnerText = "0"
                                End If
                            Else
                                If up_run = "0" Then
                                    If Get_Remove_Recheck(up_det, "del") = True Then
                                        gisDel = True
                                        up_updown = item_node.ParentNode
                                        up_updown.RemoveChild(item_node)
                                    End If
                                End If
                            End If
                        End If
                        ' Items still in the document are also removed when HW_PriInstall_Check
                        ' returns "1" for the full id.
                        If gisDel = False Then
                            If HW_PriInstall_Check(Get_parid) = "1" Then
                                up_updown = item_node.ParentNode
                                up_updown.RemoveChild(item_node)

                            End If
                        End If
                    ' Software items are looked up by the full id as up_listid, with the same
                    ' setup/runsetup rules as hardware items.
                    Case "S"
                        If up_setup = "1" Then
                            If Get_Remove_SWRecheck(Get_parid, "re") = True Then
                                item_node.Attributes.GetNamedItem("runsetup").InnerText = "0"
                                item_node.Attributes.GetNamedItem("setup").InnerText = "0"
                            End If
                        Else
                            If up_run = "0" Then
                                If Get_Remove_SWRecheck(Get_parid, "del") = True Then
                                    up_updown = item_node.ParentNode
                                    up_updown.RemoveChild(item_node)
                                End If
                            End If
                        End If
                    Case "W"

                        ' For setup "1", both the patch check and the software check must hold in
                        ' "re" before the flags are reset. For runsetup "0", either "del" check
                        ' alone removes the item; the software check is consulted only when the
                        ' patch check fails.
                        If up_setup = "1" Then
                            If Get_Remove_WinRecheck(up_det, "re") = True Then
                                If Get_Remove_SWRecheck(Get_parid, "re") = True Then
                                    item_node.Attributes.GetNamedItem("runsetup").InnerText = "0"
                                    item_node.Attributes.GetNamedItem("setup").InnerText = "0"
                                End If
                            End If
                        Else
                            If up_run = "0" Then
                                If Get_Remove_WinRecheck(up_det, "del") = True Then
                                    up_updown = item_node.ParentNode
                                    up_updown.RemoveChild(item_node)
                                Else
                                    If Get_Remove_SWRecheck(Get_parid, "del") = True Then
                                        up_updown = item_node.ParentNode
                                        up_updown.RemoveChild(item_node)
                                    End If
                                End If

                            End If
                        End If

                End Select
                ' Runs for every processed item, whichever branch ran. On an item already removed,
                ' the attributes change only the detached node, which the Save below does not
                ' write.
                If Updatexml_DetectDown_Check(Get_parid, "0") = True Then
                    item_node.Attributes.GetNamedItem("downselect").InnerText = "1"
                    item_node.Attributes.GetNamedItem("download").InnerText = "1"
                End If

                xfind_node = Nothing
            End If
            item_node = Nothing


        Next xNode
        ' The whole document is written back here, so removals and flag changes take effect only
        ' at this point.
        Xdoc.Save(Inst_Path_V_User & "up_list_1.xml")
        System.Windows.Forms.Application.DoEvents()
        Xdoc = Nothing
        store_sizeAttr = Nothing
        store_list = Nothing
        item_node = Nothing
        xfind_node = Nothing


        Exit Sub
Err_File_Load:
        Resume Next
    End Sub

    ''' <summary>
    ''' Finds the first user_update node in up_down_tmp.xml whose up_typevds equals parId, ignoring
    ''' case, and matches it against the hardware arrays. It then compares up_typever with the
    ''' installed version through g_Check_VerString's -1/0/1 result. Any error returns False.
    ''' </summary>
    Public Function Get_Remove_Recheck(ByRef parId As String, ByRef parStr As String) As Boolean
        On Error GoTo Err_File_Load
        Dim Xdoc As XmlDocument
        Dim xup_node As XmlNode
        Dim up_Vds, up_drv_ver, up_patch As String
        Dim drv_checked As Boolean
        Dim up_down_inst As XmlNodeList
        Dim p_i As Short
        Dim gArr() As String
        Dim giArr() As String
        Dim gcmp As String
        Dim gcmp_Arr() As String
        Dim xRoot As XmlElement
        Xdoc = New XmlDocument

        Xdoc.Load(Inst_Path_V_User & "up_down_tmp.xml")
        drv_checked = False
        xRoot = Xdoc.DocumentElement
        up_down_inst = Xdoc.SelectNodes("//user_update")

        ' "re" holds when a matching installed device's version makes the comparison return 1; any
        ' parStr other than "re" takes the "del" branch.
        If parStr = "re" Then
            For Each xup_node In up_down_inst
                up_Vds = xup_node.Attributes.GetNamedItem("up_typevds").InnerText
                up_drv_ver = xup_node.Attributes.GetNamedItem("up_typever").InnerText
                If UCase(up_Vds) = UCase((parId)) Then
                    For p_i = 0 To HWKey_Count
                        ' Unlike Get_User_Driver_Ver, the PCI and comma-list rules are tried only
                        ' when the direct containment test fails. A match whose version does not
                        ' qualify keeps scanning the remaining devices.
                        If InStr(1, UCase(up_Vds), UCase(HwKey_id_Array(p_i))) > 0 Then
                            If (g_Check_VerString(up_drv_ver, HwKey_Ver_Array(p_i)) = 1) Then
                                drv_checked = True
                                Exit For
                            End If
                        Else
                            If InStr(1, up_Vds, "PCI\", 1) > 0 And (UCase(Left(HwKey_id_Array(p_i), 3)) = UCase("PCI")) Then
                                If InStr(1, UCase(up_Vds), UCase("subsys")) > 0 Then
                                    If InStr(1, UCase(up_Vds), UCase(HwKey_id_Array(p_i))) > 0 Then
                                        If (g_Check_VerString(up_drv_ver, HwKey_Ver_Array(p_i)) = 1) Then
                                            drv_checked = True
                                            Exit For
                                        End If
                                    End If
                                Else
                                    If InStr(1, UCase(up_Vds), UCase(Left(HwKey_id_Array(p_i), 21))) > 0 Then
                                        If (g_Check_VerString(up_drv_ver, HwKey_Ver_Array(p_i)) = 1) Then
                                            drv_checked = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Else

                                Dim inst_Arr() As String
                                inst_Arr = Nothing
                                inst_Arr = Split(up_Vds, ",")
                                gArr = Nothing
                                gArr = Split(up_Vds, ",")

                                Dim j As Short
                                For j = 0 To UBound(gArr)
                                    ' Blank pieces are skipped, since InStr with an empty search
                                    ' string returns 1 and would match any device.
                                    If Not inst_Arr(j).Trim() = "" Then
                                        If InStr(1, UCase(HwKey_id_Array(p_i)), UCase(inst_Arr(j))) > 0 Then
                                            If (g_Check_VerString(up_drv_ver, HwKey_Ver_Array(p_i)) = 1) Then
                                                drv_checked = True
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        '’드라이버 디바이스 아이디체크
                    Next
                    ' Only the first node with this up_typevds is examined; the outer loop ends
                    ' whether or not a device qualified.
                    Exit For
                Else

                End If
                If drv_checked = True Then
                    Exit For
                End If
            Next
        Else


            ' "del" holds when a matching device gives -1, or 0 with up_patch "0". For example, a
            ' result of 0 with up_patch "1" leaves drv_checked False.
            For Each xup_node In up_down_inst
                up_Vds = xup_node.Attributes.GetNamedItem("up_typevds").InnerText
                up_drv_ver = xup_node.Attributes.GetNamedItem("up_typever").InnerText
                up_patch = xup_node.Attributes.GetNamedItem("up_patch").InnerText

                If UCase(up_Vds) = UCase((parId)) Then
                    For p_i = 0 To HWKey_Count
                        If InStr(1, UCase(up_Vds), UCase(HwKey_id_Array(p_i))) > 0 Then
                            '있을경우
                            '버전 체크

                            If (g_Check_VerString(up_drv_ver, HwKey_Ver_Array(p_i)) = -1) Then
                                drv_checked = True
                                Exit For
                            End If
                            If (g_Check_VerString(up_drv_ver, HwKey_Ver_Array(p_i)) = 0) And (up_patch = "0") Then
                                drv_checked = True
                                Exit For
                            End If

                            '-1은 낮다 0은 같다 1은 높다
                        Else
                            If InStr(1, up_Vds, "PCI\", 1) > 0 And (UCase(Left(HwKey_id_Array(p_i), 3)) = UCase("PCI")) Then
                                If InStr(1, UCase(up_Vds), UCase("subsys")) > 0 Then
                                    If InStr(1, UCase(up_Vds), UCase(HwKey_id_Array(p_i))) > 0 Then
                                        If (g_Check_VerString(up_drv_ver, HwKey_Ver_Array(p_i)) = -1) Then
                                            drv_checked = True
                                            Exit For
                                        End If
                                        If (g_Check_VerString(up_drv_ver, HwKey_Ver_Array(p_i)) = 0) And (up_patch = "0") Then
                                            drv_checked = True
                                            Exit For
                                        End If
                                    End If
                                Else
                                    If InStr(1, UCase(up_Vds), UCase(Left(HwKey_id_Array(p_i), 21))) > 0 Then
                                        If (g_Check_VerString(up_drv_ver, HwKey_Ver_Array(p_i)) = -1) Then
                                            drv_checked = True
                                            Exit For
                                        End If
                                        If (g_Check_VerString(up_drv_ver, HwKey_Ver_Array(p_i)) = 0) And (up_patch = "0") Then
                                            drv_checked = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Else
                                Dim inst_Arr() As String
                                inst_Arr = Nothing
                                inst_Arr = Split(up_Vds, ",")
                                gArr = Nothing
                                gArr = Split(up_Vds, ",")
                                Dim j As Short
                                For j = 0 To UBound(gArr)
                                    If Not inst_Arr(j).Trim() = "" Then
                                        If InStr(1, UCase(HwKey_id_Array(p_i)), UCase(inst_Arr(j))) > 0 Then
                                            '있을경우
                                            '버전 체크
                                            If (g_Check_VerString(up_drv_ver, HwKey_Ver_Array(p_i)) = -1) Then
                                                drv_checked = True
                                                Exit For
                                            End If
                                            If (g_Check_VerString(up_drv_ver, HwKey_Ver_Array(p_i)) = 0) And (up_patch = "0") Then
                                                drv_checked = True
                                                Exit For
                                            End If

                                        End If
                                    End If
                                Next
                            End If
                        End If
                        '’드라이버 디바이스 아이디체크
                    Next
                    Exit For

                Else

                End If
                If drv_checked = True Then
                    Exit For
                End If

            Next
        End If

        Xdoc = Nothing
        xRoot = Nothing
        up_down_inst = Nothing
        xup_node = Nothing
        Get_Remove_Recheck = drv_checked
        Exit Function
Err_File_Load:
        ' A missing file or attribute ends here with False, so the caller neither resets nor
        ' removes the item.
        Err.Clear()
        Get_Remove_Recheck = False
    End Function

    ''' <summary>
    ''' Maps get_regpatch.Check_Install_Patch on the trimmed parId to the re/del convention: "re" is
    ''' True when that check returns False, and "del" when it returns True. Any other parStr gives
    ''' False.
    ''' </summary>
    Public Function Get_Remove_WinRecheck(ByRef parId As String, ByRef parStr As String) As Boolean
        Dim drv_checked As Boolean
        drv_checked = False
        Select Case parStr
            Case "re"
                If get_regpatch.Check_Install_Patch(Trim((parId))) = False Then
                    drv_checked = True
                End If
            Case "del"
                If get_regpatch.Check_Install_Patch(Trim((parId))) = True Then
                    drv_checked = True
                End If
        End Select
        Get_Remove_WinRecheck = drv_checked

    End Function
    ''' <summary>
    ''' Evaluates the install condition of the user_update node whose up_listid is parId, chosen by
    ''' up_install_con and up_install_str. It returns False when no node matches. There is no error
    ''' handler, so load or attribute errors reach the caller.
    ''' </summary>
    Public Function Get_Remove_SWRecheck(ByRef parId As String, ByRef parStr As String) As Boolean
        Dim Xdoc As XmlDocument
        Dim xspc_node As XmlNode
        Dim xFind_val, up_patch As String
        Dim drv_checked As Boolean
        Dim up_down_inst As XmlNodeList
        Dim giArr() As String
        Dim gcmp As String
        Dim reg_con, reg_key, reg_val As String
        Dim gCurrdate As Date
        Dim BinPath As String
        Dim xRoot As XmlElement
        Xdoc = New XmlDocument
        BinPath = ""
        drv_checked = False
        Xdoc.Load(Inst_Path_V_User & "up_down_tmp.xml")

        xRoot = Xdoc.DocumentElement
        ' parId is placed between single quotes in the XPath predicate, so it must not contain a
        ' single quote.
        xspc_node = Xdoc.SelectSingleNode("//user_update [@up_listid='" & parId & "']")

        If xspc_node Is Nothing Then
            Exit Function
        Else
            reg_con = xspc_node.Attributes.GetNamedItem("up_install_con").InnerText
            reg_key = xspc_node.Attributes.GetNamedItem("up_install_str").InnerText
            reg_val = xspc_node.Attributes.GetNamedItem("up_install_value").InnerText
            up_patch = xspc_node.Attributes.GetNamedItem("up_patch").InnerText
            '* 임시 패치 시작 
            Select Case UCase((reg_con))
                Case UCase("reg")
                    ' A comma in up_install_str selects a version test. Without one, the test is
                    ' device presence or registry key existence.
                    If InStr(1, reg_key, ",", 1) > 0 Then
                        giArr = Split(reg_key, ",")
                        'giArr(0) 레지스터 명
                        'giArr(1) 값
                        gcmp = sw_Install_Detect(giArr(0))
                        Select Case parStr
                            Case "re"
                                ' giArr(1) and the value read from the registry are compared as
                                ' versions, part by part.
                                If g_Check_VerString(Trim(giArr(1)), gcmp) > 0 Then
                                    drv_checked = True
                                End If
                            Case "del"
                                ' "del" holds on a negative result, or on 0 when up_patch is "0".
                                ' An equal pair with up_patch "1" satisfies neither mode.
                                If g_Check_VerString(Trim(giArr(1)), gcmp) < 0 Then
                                    drv_checked = True
                                End If
                                If g_Check_VerString(Trim(giArr(1)), gcmp) = 0 Then
                                    If up_patch = "0" Then
                                        drv_checked = True
                                    End If
                                End If
                        End Select


                    Else
                        ' A key naming DeviceType treats up_install_value as a comma list of
                        ' device IDs for Get_Devicetype: "re" holds when none is present, "del"
                        ' when one is.
                        If InStr(1, UCase(reg_key), UCase("DeviceType")) > 0 Then
                            '디바이스 타입 
                            Select Case parStr
                                Case "re"
                                    If Get_Devicetype("1", Trim((reg_val))) = False Then
                                        drv_checked = True
                                    End If
                                Case "del"
                                    If Get_Devicetype("1", Trim((reg_val))) = True Then
                                        drv_checked = True
                                    End If
                            End Select
                        Else
                            ' Otherwise the test is whether the registry key in up_install_str is
                            ' found: "re" holds when it is missing, "del" when it is present.
                            Select Case parStr
                                Case "re"
                                    If sw_Install_regKeyFind(Trim((reg_key))) = False Then
                                        drv_checked = True
                                    End If
                                Case "del"
                                    If sw_Install_regKeyFind(Trim((reg_key))) = True Then
                                        drv_checked = True
                                    End If
                            End Select
                        End If

                    End If

                Case UCase("file")
                    ' For "find", up_install_value is "base token,relative path[,name]". The token
                    ' picks the folder the path is appended to, and %reg% takes that folder from
                    ' sw_Install_Detect on the third piece. Example: "%programfiles%,\App\a.exe"
                    ' gives the programfiles environment value followed by \App\a.exe.
                    Select Case Trim(UCase(reg_key))
                        Case UCase("find")
                            giArr = Split(reg_val, ",")
                            Select Case Trim(UCase(giArr(0)))
                                Case UCase("%reg%")
                                    BinPath = sw_Install_Detect(giArr(2)) & giArr(1)
                                Case UCase("%systemroot%"), UCase("%windir%")
                                    BinPath = Trim(g_Get_WindowsDir) & giArr(1)
                                Case UCase("%system32root%")
                                    BinPath = Win_Sysdir & giArr(1)
                                Case UCase("%programfiles%")
                                    BinPath = Environ("programfiles") & giArr(1)
                                Case UCase("%root%")
                                    BinPath = Left(Trim(g_Get_WindowsDir), 3) & giArr(1)
                                Case UCase("%downpath%")
                                    BinPath = Inst_Path & "update\" & parId & giArr(1)
                                Case UCase("%system64root%")
                                    BinPath = Win_Sys64dir & giArr(1)

                            End Select
                            ' A single piece containing %windir% is resolved by text replacement
                            ' after the whole piece is uppercased. Such a piece matches no case
                            ' above, so BinPath would otherwise stay empty.
                            If InStr(UCase(Trim(giArr(0))), UCase("%windir%"), CompareMethod.Text) > 0 And UBound(giArr) = 0 Then
                                BinPath = Replace(UCase(giArr(0)), UCase("%windir%"), Trim(g_Get_WindowsDir))
                            End If
                            ' "re" holds when the file at BinPath is missing, and "del" when it
                            ' exists.
                            Select Case parStr
                                Case "re"
                                    If g_Exist_File(BinPath) Then
                                    Else
                                        drv_checked = True
                                    End If
                                Case "del"
                                    If g_Exist_File(BinPath) Then
                                        drv_checked = True
                                    End If
                            End Select
                        ' For "ver" and "date" the list is "base token,relative path,required
                        ' value[,name]", so %reg% reads the fourth piece here.
                        Case UCase("ver"), UCase("date")
                            giArr = Split(reg_val, ",")
                            Select Case Trim(UCase(giArr(0)))
                                Case UCase("%reg%")
                                    BinPath = sw_Install_Detect(giArr(3)) & giArr(1)
                                Case UCase("%systemroot%"), UCase("%windir%")
                                    BinPath = Trim(g_Get_WindowsDir) & giArr(1)
                                Case UCase("%system32root%")
                                    BinPath = Win_Sysdir & giArr(1)
                                Case UCase("%programfiles%")
                                    BinPath = Environ("programfiles") & giArr(1)
                                Case UCase("%root%")
                                    BinPath = Left(Trim(g_Get_WindowsDir), 3) & giArr(1)
                                Case UCase("%downpath%")
                                    BinPath = Inst_Path & "update\" & parId & giArr(1)
                                Case UCase("%system64root%")
                                    BinPath = Win_Sys64dir & giArr(1)

                            End Select
                            If InStr(UCase(Trim(giArr(0))), UCase("%windir%"), CompareMethod.Text) > 0 And UBound(giArr) = 0 Then
                                BinPath = Replace(UCase(giArr(0)), UCase("%windir%"), Trim(g_Get_WindowsDir))
                            End If
                            ' A file's timestamp becomes digits for year, month, day, hour and
                            ' minute; the mm after hh means minutes in VB6 format. This lets it go
                            ' through the same -1/0/1 comparison as versions. A missing file gives
                            ' "0".
                            If (Trim(UCase(reg_key)) = UCase("date")) Then
                                If g_Exist_File(BinPath) Then
                                    gCurrdate = FileDateTime(BinPath)
                                    xFind_val = VB6.Format(gCurrdate, "yyyymmddhhmm")
                                Else
                                    xFind_val = "0"
                                End If
                            Else

                                xFind_val = g_Get_FileVersion(BinPath)

                            End If
                            ' "re" holds when the required value compares as 1 against the found
                            ' one. "del" holds on -1, or on 0 when up_patch is "0".
                            Select Case parStr
                                Case "re"
                                    If g_Check_VerString(giArr(2), xFind_val) = 1 Then
                                        drv_checked = True
                                    End If
                                    '-1은 낮다 0은 같다 1은 높다
                                Case "del"
                                    If g_Check_VerString(giArr(2), xFind_val) = -1 Then
                                        drv_checked = True
                                    End If
                                    If g_Check_VerString(giArr(2), xFind_val) = 0 Then
                                        If up_patch = "0" Then
                                            drv_checked = True
                                        End If

                                    End If


                            End Select

                    End Select
            End Select
            '* 임시 패치 끝
        End If

        Xdoc = Nothing
        xRoot = Nothing
        up_down_inst = Nothing
        xspc_node = Nothing
        Get_Remove_SWRecheck = drv_checked
    End Function

    ''' <summary>
    ''' Returns "1" when Get_User_DRVInstall_Status returns "1" for the item's up_install_*
    ''' condition, else "0". It also returns "0" when no user_update node has that up_listid.
    ''' </summary>
    Public Function HW_PriInstall_Check(ByRef parId As String) As String
        Dim Xdoc As XmlDocument
        Dim xup_node As XmlNode
        Dim Check_Content, KeyStr, ValStr, upType As String
        Dim up_down_inst As XmlNodeList
        Dim xRoot As XmlElement
        Xdoc = New XmlDocument
        HW_PriInstall_Check = "0"
        Xdoc.Load(Inst_Path_V_User & "up_down_tmp.xml")
        xRoot = Xdoc.DocumentElement
        xup_node = Xdoc.SelectSingleNode("//user_update [@up_listid='" & parId & "']")

        If xup_node Is Nothing Then
            Exit Function
        Else
            ' Writes the shared User_Install_OK_Vds and User_Install_OK_Ver, which keep these
            ' values after this function returns.
            User_Install_OK_Vds = xup_node.Attributes.GetNamedItem("up_typevds").InnerText
            User_Install_OK_Ver = xup_node.Attributes.GetNamedItem("up_typever").InnerText
            upType = xup_node.Attributes.GetNamedItem("up_type").InnerText
            Check_Content = xup_node.Attributes.GetNamedItem("up_install_con").InnerText
            KeyStr = xup_node.Attributes.GetNamedItem("up_install_str").InnerText
            ValStr = xup_node.Attributes.GetNamedItem("up_install_value").InnerText
            If Get_User_DRVInstall_Status(parId, User_Install_OK_Vds, Check_Content, KeyStr, ValStr, "0", "", "") = "1" Then
                HW_PriInstall_Check = "1"

            End If

        End If

        Xdoc = Nothing
        xRoot = Nothing
        up_down_inst = Nothing
        xup_node = Nothing

    End Function


End Module

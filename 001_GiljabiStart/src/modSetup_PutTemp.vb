Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Module modSetup_PutTemp

    ''' <summary>
    ''' Carries one package record from CD_XmlFile_Info_PutTemp to New_TempFile_Set as fields joined
    ''' by Chr(8). New_TempFile_Set accepts it only when it splits into exactly 41 fields (indexes 0
    ''' to 40), so no field value may itself contain Chr(8). It is cleared for each SETUP_SW entry,
    ''' so it only ever holds the latest package's record.
    ''' </summary>
    Public TempCd_Arr As String
    ''' <summary>
    ''' Returns at once unless up_temp.xml already has a user_update with a non-empty up_listid,
    ''' because every package is later kept only when it matches such an entry. Otherwise the three
    ''' list files are handled in a fixed order (driver, software, update), each with its own check
    ''' code, and a missing file is simply skipped. DoEvents after each file lets the window process
    ''' pending messages between the longer XML passes.
    ''' </summary>
    Sub CD_Setup_Info_PutTemp()
        Dim parFile As String
        Dim parCheck As String
        Dim Cdlist_bool As Boolean
        Cdlist_bool = Check_Temp_List()
        If Cdlist_bool = False Then
            Exit Sub
        End If
        ' Inst_Path_V_User is joined to the file name with no separator, so it must already end
        ' with a path separator; the same holds for up_temp.xml in every routine below.
        If g_Exist_File(Inst_Path_V_User & "driver_g.xml") = True Then
            parFile = Inst_Path_V_User & "driver_g.xml"
            parCheck = "1"
            CD_XmlFile_Info_PutTemp(parFile, parCheck)
            System.Windows.Forms.Application.DoEvents()
        End If
        If g_Exist_File(Inst_Path_V_User & "software.xml") = True Then
            parCheck = "2"
            parFile = Inst_Path_V_User & "software.xml"
            CD_XmlFile_Info_PutTemp(parFile, parCheck)
            System.Windows.Forms.Application.DoEvents()
        End If
        If g_Exist_File(Inst_Path_V_User & "w_update.xml") = True Then
            parFile = Inst_Path_V_User & "w_update.xml"
            parCheck = "3"
            CD_XmlFile_Info_PutTemp(parFile, parCheck)
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
    ''' <summary>
    ''' parCheck picks both the list element and the class letter: "1" reads DRIVER_LIST as D, "2"
    ''' SOFTWARE_LIST as S and "3" XPSUPP_LIST as W. For each SETUP_SW node, its parent is the
    ''' package node, and every later read (OS/SETUP, NAME, DETECTS/DETECT, OS/VER, DESC,
    ''' OS/INSTALL_SW, OS/DEL_SW) is relative to that parent. Each kept package is written through
    ''' New_TempFile_Set before the next SETUP_SW is read. The two ByRef arguments are only read,
    ''' never changed.
    ''' </summary>
    Sub CD_XmlFile_Info_PutTemp(ByRef parFile As String, ByRef parCheck As String)

        Dim XmlDoc As New Xml.XmlDocument
        Dim Up_Class_Add As String
        Dim SetupPath As String
        Dim setupmd5 As String
        Dim SetupFileSize As Integer

        Dim my_count As Integer
        Dim i As Short

        Dim XmlPRCD_List As Xml.XmlNodeList = Nothing
        Dim XmlPRCDs As Xml.XmlNode
        Dim XmlPRCD As Xml.XmlNode
        Dim XmlCurrent As Xml.XmlElement

        Dim Get_setup_result As String
        Dim Del_setup_result As Object
        Dim Setup_Exe_Name As String
        Dim setupName As String
        Dim CdRKey As String
        Dim w_Name As String

        Dim ListId As String
        Dim Setup_Version As String
        Dim CheckData As Boolean
        Dim CheckVerData As Boolean
        Dim setuppath_length As Short
        Dim StrDetects As String
        Dim StrVer As String
        Dim w_Date As String
        Dim Itm_reg_Ver As String
        Dim Itm_reg_Buf As String
        Dim Itm_file_Buf As String
        Dim Itm_file_Buf2 As String
        Dim Itm_file_Ver As String
        Dim temp_node As Xml.XmlNode
        Dim devLangNode As Xml.XmlNode
        Dim item_node As Xml.XmlNode
        Dim str_buf_arr() As String
        Dim strExcepID As String
        ' Any statement that fails, such as reading a missing node or attribute, is skipped and
        ' execution continues with the next one. A field whose read fails therefore takes the
        ' value CdRKey held from the previous step; the package's EXISTS, LOCATION, NAME and
        ' detect string start empty, and a package without a detect string is not recorded.
        On Error Resume Next
        XmlPRCD_List = Nothing
        ' With no resolver set, external DTDs or entities referenced by the list file are not
        ' fetched while it loads; every routine in this module loads its XML the same way.
        XmlDoc.XmlResolver = Nothing
        XmlDoc.Load(parFile)
        XmlCurrent = XmlDoc.DocumentElement
        Up_Class_Add = ""
        Select Case parCheck
            Case "1"
                XmlPRCD_List = XmlDoc.SelectNodes("//DRIVER_LIST")
                Up_Class_Add = "D"
            Case "2"
                XmlPRCD_List = XmlDoc.SelectNodes("//SOFTWARE_LIST")
                Up_Class_Add = "S"
            Case "3"
                XmlPRCD_List = XmlDoc.SelectNodes("//XPSUPP_LIST")
                Up_Class_Add = "W"
        End Select
        ' Every list element of the selected kind is visited, wherever it sits in the file,
        ' because the path starts with //.
        For Each XmlPRCDs In XmlPRCD_List
            XmlCurrent = XmlPRCDs
            ' For Each evaluates its collection once, when the loop starts, so reusing
            ' XmlPRCD_List here for the SETUP_SW nodes changes only what the inner loop walks, not
            ' the outer loop.
            XmlPRCD_List = XmlCurrent.SelectNodes(".//SETUP_SW")
            For Each XmlPRCD In XmlPRCD_List
                Get_setup_result = "" : strExcepID = "" : setupName = "" : StrDetects = ""
                SetupPath = XmlPRCD.InnerText
                ' The parent's element name is reused later: it ends the list id and, for drivers,
                ' becomes the up_typemodel field.
                temp_node = XmlPRCD.ParentNode
                devLangNode = temp_node.SelectSingleNode(".//OS/SETUP")
                Get_setup_result = devLangNode.Attributes.GetNamedItem("EXISTS").InnerText
                TempCd_Arr = ""
                strExcepID = devLangNode.Attributes.GetNamedItem("LOCATION").InnerText
                strExcepID = Trim(UCase(strExcepID))
                ' LOCATION is trimmed and upper-cased first, so a value of " network " is treated
                ' as NETWORK and the package is skipped.
                If Get_setup_result = "1" And strExcepID <> "NETWORK" And strExcepID <> "" Then
                    ' devLangNode now points at NAME and is read again when the list id is built,
                    ' so no other node may be assigned to it before then.
                    devLangNode = temp_node.SelectSingleNode(".//NAME")
                    setupName = devLangNode.InnerText
                    ' The inner For Each keeps its own enumerator, so reassigning XmlPRCD here
                    ' does not move that loop; the variable just holds the first DETECT node.
                    ' Doubled backslashes in its text are collapsed to single ones.
                    XmlPRCD = temp_node.SelectSingleNode(".//DETECTS/DETECT")
                    StrDetects = Replace(XmlPRCD.InnerText, "\\", "\", 1, -1, CompareMethod.Text)

                    ' A PCI ID with a SUBSYS part is cut to its first 21 characters and
                    ' upper-cased, which is exactly the vendor and device part:
                    ' "PCI\VEN_ABCD&DEV_1234&SUBSYS_..." becomes "PCI\VEN_ABCD&DEV_1234". A PCI ID
                    ' without SUBSYS is kept whole and its case is left unchanged.
                    If InStr(1, StrDetects, "PCI\", CompareMethod.Text) > 0 And UCase(Left(StrDetects, 3)) = UCase("PCI") Then
                        If InStr(1, UCase(StrDetects), UCase("subsys"), CompareMethod.Binary) > 0 Then
                            StrDetects = UCase(Left(StrDetects, 21))
                        End If
                    Else
                        ' Any other ID with SUBSYS keeps only the text before the character that
                        ' precedes SUBSYS: in "XX\DEV_0001&SUBSYS_5", SUBSYS starts at position
                        ' 13, so Left(…, 11) gives "XX\DEV_0001". An ID without SUBSYS is kept as
                        ' read, case included.
                        i = InStr(1, UCase(StrDetects), UCase("subsys"), CompareMethod.Text)
                        If i > 0 Then
                            StrDetects = UCase(Left(StrDetects, i - 2))
                        End If
                    End If


                    CheckData = False
                    CheckVerData = False
                    ' The package goes on only when up_temp.xml already holds an entry of this
                    ' class whose detect field matches StrDetects for the current environment. An
                    ' empty StrDetects is rejected as well.
                    CheckData = Check_Detect_Put_Temp(StrDetects, Up_Class_Add)
                    If CheckData = False Or StrDetects = "" Then
                        GoTo Check_Detect_END
                    End If

                    ' Drivers and software must also carry a version that passes
                    ' Check_Ver_Put_Temp against the versions of the matching entries.
                    ' CheckVerData is reset above, so the previous package's result cannot carry
                    ' over.
                    If parCheck = "1" Or parCheck = "2" Then
                        item_node = temp_node.SelectSingleNode(".//OS/VER")
                        StrVer = Trim(item_node.InnerText)
                        CheckVerData = Check_Ver_Put_Temp(StrDetects, StrVer, Up_Class_Add)
                    End If
                    If CheckData = True And CheckVerData = True Then


                        TempCd_Arr = ""
                        ' Fields are appended in the fixed order New_TempFile_Set reads them by
                        ' index: 0 the serial "0000", 1 the date and time, 2 the list id, 3 the
                        ' model.
                        TempCd_Arr = "0000" & Chr(8)
                        ' The date is yymmdd followed by hhmmss, 12 digits in all; in these format
                        ' patterns mm following hh means minutes.
                        w_Date = VB6.Format(Today, "yymmdd")
                        w_Date = w_Date & VB6.Format(TimeOfDay, "hhmmss")
                        TempCd_Arr = TempCd_Arr & w_Date & Chr(8) 'listid date
                        ' The list id is the NAME text with underscores turned into spaces and
                        ' apostrophes removed, followed by the class marker and the package node's
                        ' name. For example, NAME "My_Drv" under node PKG1 in the driver list
                        ' gives "My Drv_D_PKG1". Any underscores left in the id therefore come
                        ' only from the marker and the node name.
                        ListId = Replace(devLangNode.InnerText, "_", " ", 1, -1, CompareMethod.Text)
                        ListId = Replace(ListId, "'", "", 1, -1, CompareMethod.Text)
                        CdRKey = temp_node.Name

                        Select Case parCheck
                            Case "1"
                                ListId = ListId & "_D_" & CdRKey
                            Case "2"
                                ListId = ListId & "_S_" & CdRKey
                            Case "3"
                                ListId = ListId & "_W_" & CdRKey
                        End Select
                        TempCd_Arr = TempCd_Arr & ListId & Chr(8)
                        TempCd_Arr = TempCd_Arr & UCase(User_Giljabi_Model) & Chr(8)

                        ' Fields 4 and 5 are the fixed placeholders "0" and "0.0", written as
                        ' up_model_sysid and up_modelver.
                        TempCd_Arr = TempCd_Arr & "0" & Chr(8)
                        TempCd_Arr = TempCd_Arr & "0.0" & Chr(8)
                        ' Field 6 is the class letter, which Check_Detect_Put_Temp and
                        ' Check_Ver_Put_Temp later compare with their parCheck argument.
                        Select Case parCheck
                            Case "1"
                                CdRKey = "D"
                            Case "2"
                                CdRKey = "S"
                            Case "3"
                                CdRKey = "W"
                        End Select
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8)
                        ' Field 7 is the package node's element name for drivers and the detect
                        ' string for the other classes.
                        Select Case parCheck
                            Case "1"
                                CdRKey = temp_node.Name
                            Case "2"
                                CdRKey = StrDetects
                            Case "3"
                                CdRKey = StrDetects
                        End Select

                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8)
                        TempCd_Arr = TempCd_Arr & setupName & Chr(8)

                        ' Field 9 is the package's OS/VER text for drivers and software and "0.0"
                        ' otherwise. Then come field 10 "0", field 11 the detect string that
                        ' Get_up_class and Get_Up_Priority look up, field 12 "0" (which
                        ' New_TempFile_Set does not write) and field 13 "0".
                        If parCheck = "1" Or parCheck = "2" Then
                            item_node = temp_node.SelectSingleNode(".//OS/VER")
                            CdRKey = Trim(item_node.InnerText)
                        Else
                            CdRKey = "0.0"
                        End If

                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8)
                        TempCd_Arr = TempCd_Arr & "0" & Chr(8)
                        TempCd_Arr = TempCd_Arr & StrDetects & Chr(8)
                        TempCd_Arr = TempCd_Arr & "0" & Chr(8)
                        TempCd_Arr = TempCd_Arr & "0" & Chr(8)
                        ' Fields 14 to 16 record the current OS, language and computer type, the
                        ' values the lookups below test up_os, up_lang and up_comtype against.
                        TempCd_Arr = TempCd_Arr & User_Os & Chr(8)
                        TempCd_Arr = TempCd_Arr & User_Lang_ID & Chr(8)

                        TempCd_Arr = TempCd_Arr & User_Type & Chr(8) 'comtype 

                        item_node = temp_node.SelectSingleNode(".//OS/SETUP_TYPE")
                        CdRKey = Trim(item_node.InnerText)

                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) 'setuptype
                        ' Field 18: setup types "1" and "2" store "0" as the setup inf; any other
                        ' type stores the OS/SETUP text with doubled backslashes collapsed.
                        If CdRKey = "1" Or CdRKey = "2" Then
                            CdRKey = "0"
                        Else
                            item_node = temp_node.SelectSingleNode(".//OS/SETUP")
                            CdRKey = Trim(item_node.InnerText)
                            CdRKey = Replace(CdRKey, "\\", "\", 1, -1, CompareMethod.Text)
                        End If
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) 'setupinf
                        ' Fields 19 to 21 are the SILENT, SILENT_PAR and SILENT_UPPAR attributes
                        ' of OS/SETUP, the last two with doubled backslashes collapsed.
                        item_node = temp_node.SelectSingleNode(".//OS/SETUP")

                        CdRKey = Trim(item_node.Attributes.GetNamedItem("SILENT").InnerText)
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) 'silent
                        CdRKey = Trim(item_node.Attributes.GetNamedItem("SILENT_PAR").InnerText)
                        CdRKey = Replace(CdRKey, "\\", "\", 1, -1, CompareMethod.Text)
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) 'silent_par
                        CdRKey = Trim(item_node.Attributes.GetNamedItem("SILENT_UPPAR").InnerText)
                        CdRKey = Replace(CdRKey, "\\", "\", 1, -1, CompareMethod.Text)
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) 'silent_uppar
                        ' Fields 22 to 24 all come from the OS/SETUP text, but each Replace runs
                        ' on the previous result. So a run of four backslashes is stored as two in
                        ' field 22 and as one in fields 23 and 24.
                        CdRKey = Trim(item_node.InnerText)
                        CdRKey = Replace(CdRKey, "\\", "\", 1, -1, CompareMethod.Text)
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) 'exename
                        CdRKey = Replace(CdRKey, "\\", "\", 1, -1, CompareMethod.Text)
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) 'filename
                        CdRKey = Replace(CdRKey, "\\", "\", 1, -1, CompareMethod.Text)
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) 'filepath
                        ' The size comes from User_Setup_Dir first and from User_FullSetup_Dir
                        ' only when the file is not found there; both directories are joined with
                        ' no separator.
                        CdRKey = Trim(item_node.InnerText)
                        CdRKey = Replace(CdRKey, "\\", "\", 1, -1, CompareMethod.Text)
                        SetupPath = User_Setup_Dir & CdRKey
                        If g_Exist_File(SetupPath) Then
                            SetupFileSize = FileLen(SetupPath)
                        Else
                            SetupPath = User_FullSetup_Dir & CdRKey
                            If g_Exist_File(SetupPath) Then
                                SetupFileSize = FileLen(SetupPath)
                            End If
                        End If

                        ' Str puts a leading space before a non-negative number, so a size of 2048
                        ' is stored in field 25 as " 2048".
                        CdRKey = Str(SetupFileSize)
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) 'filekey
                        ' Field 26 repeats the package name, field 27 is the DESC text, field 28
                        ' is empty, and fields 29 to 32 are fixed "0".
                        CdRKey = setupName
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) 'reasontitle
                        item_node = temp_node.SelectSingleNode(".//DESC")
                        CdRKey = Trim(item_node.InnerText)
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) 'reasondesc_new
                        CdRKey = ""
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) 'reasondesc_up
                        CdRKey = "0"
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) '0  'reboot
                        CdRKey = "0"
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) '2 'before_con
                        CdRKey = "0"
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) '3 'before_str
                        CdRKey = "0"
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) '4 'before_value
                        ' Field 33 is the INSTALL_SW CONDITION as written. Fields 34 and 35 are
                        ' split from the INSTALL_SW text according to that condition, compared
                        ' case-insensitively as REG or FILE. Any other condition appends nothing
                        ' for 34 and 35, leaving 39 fields, so New_TempFile_Set rejects the
                        ' record.
                        item_node = temp_node.SelectSingleNode(".//OS/INSTALL_SW")
                        CdRKey = Trim(item_node.Attributes.GetNamedItem("CONDITION").InnerText)
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) '5 'install_con
                        Select Case UCase(CdRKey)
                            Case UCase("reg")
                                CdRKey = Trim(item_node.InnerText)
                                CdRKey = Replace(CdRKey, "\\", "\", 1, -1, CompareMethod.Text)
                                ' For REG, the text "DriverVersion,1.2.3" gives install string
                                ' "DriverVersion" and value "1.2.3", and any piece after the
                                ' second is dropped. Text with a comma but a different first
                                ' piece, or with no comma, is stored whole with value "0".
                                If InStr(1, UCase(CdRKey), ",", CompareMethod.Binary) > 0 Then
                                    str_buf_arr = Split(CdRKey, ",")
                                    If UCase(str_buf_arr(0)) = UCase("DriverVersion") Then
                                        TempCd_Arr = TempCd_Arr & str_buf_arr(0) & Chr(8) '6 'install_str
                                        TempCd_Arr = TempCd_Arr & str_buf_arr(1) & Chr(8) '7 'install_value
                                    Else
                                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) '6 'install_str
                                        TempCd_Arr = TempCd_Arr & "0" & Chr(8) '7 'install_value
                                    End If
                                Else
                                    TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) '6 'install_str
                                    TempCd_Arr = TempCd_Arr & "0" & Chr(8) '7 'install_value

                                End If
                            Case UCase("file")
                                CdRKey = Trim(item_node.InnerText)
                                CdRKey = Replace(CdRKey, "\\", "\", 1, -1, CompareMethod.Text)
                                ' For FILE, the text before the first comma is the install string
                                ' and the rest, commas kept, is the value: "drv.sys,1,0,5" gives
                                ' "drv.sys" and "1,0,5". With no comma, the whole text is the
                                ' string and the value is "0".
                                If InStr(1, UCase(CdRKey), ",", CompareMethod.Binary) > 0 Then
                                    str_buf_arr = Split(CdRKey, ",")
                                    Dim msgpri_arr As Object
                                    msgpri_arr = Split(CdRKey, ",")
                                    TempCd_Arr = TempCd_Arr & str_buf_arr(0) & Chr(8) '6 'install_str
                                    Itm_file_Buf = ""
                                    For i = 1 To CShort(UBound(msgpri_arr))
                                        If i = 1 Then
                                            Itm_file_Buf = str_buf_arr(i)
                                        Else
                                            Itm_file_Buf = Itm_file_Buf & "," & str_buf_arr(i)
                                        End If
                                    Next i
                                    TempCd_Arr = TempCd_Arr & Itm_file_Buf & Chr(8) '7 'install_value
                                Else
                                    TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) '6 'install_str
                                    TempCd_Arr = TempCd_Arr & "0" & Chr(8) '7 'install_value

                                End If
                        End Select
                        ' Fields 36 and 37 are the DEL_SW CONDITION and text, field 38 is the FIND
                        ' attribute of OS/SETUP, and fields 39 and 40 are "0". The last field has
                        ' no trailing Chr(8), so the split yields exactly 41 pieces.
                        item_node = temp_node.SelectSingleNode(".//OS/DEL_SW")

                        CdRKey = Trim(item_node.Attributes.GetNamedItem("CONDITION").InnerText)
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) '8 'uninstall_con
                        CdRKey = Trim(item_node.InnerText)
                        CdRKey = Replace(CdRKey, "\\", "\", 1, -1, CompareMethod.Text)
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) '9 'uninstall_str
                        item_node = temp_node.SelectSingleNode(".//OS/SETUP")
                        CdRKey = Trim(item_node.Attributes.GetNamedItem("FIND").InnerText)
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8) '10 'excep
                        CdRKey = "0"
                        TempCd_Arr = TempCd_Arr & CdRKey & Chr(8)
                        CdRKey = "0"
                        TempCd_Arr = TempCd_Arr & CdRKey

                        ' The record is handed over only once every field is appended.
                        ' New_TempFile_Set checks the field count again before saving, and the
                        ' jump then moves on to the next SETUP_SW.
                        New_TempFile_Set()
                        GoTo Check_Detect_END
                    End If
Check_Detect_END:
                End If
            Next
        Next
        XmlDoc = Nothing
        XmlCurrent = Nothing
        XmlPRCD_List = Nothing
        XmlPRCDs = Nothing
        XmlPRCD = Nothing
        temp_node = Nothing
        devLangNode = Nothing
        item_node = Nothing

    End Sub
    ''' <summary>
    ''' Any error jumps to LoadError, which sits after the Save, so a failure before saving leaves
    ''' up_temp.xml unchanged. On success, execution falls through into the same cleanup. A record
    ''' that does not split into exactly 41 fields is dropped without touching the file.
    ''' </summary>
    Sub New_TempFile_Set()

        Dim XmlDoc As New Xml.XmlDocument
        Dim Xml_user_list As Xml.XmlNode
        Dim Xml_list_tmp As Object
        Dim Xml_user_attribute As Xml.XmlAttribute
        Dim Xml_user_tmp As Xml.XmlNode
        Dim Xml_user_arr As Object
        Dim XmlCurrent As Xml.XmlElement
        Dim arr() As String

        On Error GoTo LoadError
        arr = Split(TempCd_Arr, Chr(8))
        Xml_user_arr = Split(TempCd_Arr, Chr(8))
        If UBound(Xml_user_arr) <> 40 Then
            Exit Sub
        End If
        XmlDoc.XmlResolver = Nothing
        XmlDoc.Load(Inst_Path_V_User & "up_temp.xml")

        XmlCurrent = XmlDoc.DocumentElement
        Xml_user_tmp = XmlDoc.CreateNode(Xml.XmlNodeType.Element, "user_update", "")


        Xml_user_tmp.InnerText = ""
        ' The new element is appended to the root only in memory; other routines see it only after
        ' the Save below.
        XmlCurrent.AppendChild(Xml_user_tmp)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_sn")
        Xml_user_attribute.InnerText = arr(0)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_date")
        Xml_user_attribute.InnerText = arr(1)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_listid")
        Xml_user_attribute.InnerText = arr(2)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_model")
        Xml_user_attribute.InnerText = arr(3)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)

        Xml_user_attribute = XmlDoc.CreateAttribute("up_model_sysid")
        Xml_user_attribute.InnerText = arr(4)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_modelver")
        Xml_user_attribute.InnerText = arr(5)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_type")
        Xml_user_attribute.InnerText = arr(6)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_typemodel")
        Xml_user_attribute.InnerText = arr(7)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_typedesc")
        Xml_user_attribute.InnerText = arr(8)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_class")
        ' up_class and up_priority (below) are looked up by the detect string in field 11. Those
        ' functions reload up_temp.xml from disk, so they see only entries saved earlier, never
        ' the element being built here.
        Xml_user_attribute.InnerText = Get_up_class(arr(11))
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_typever")
        Xml_user_attribute.InnerText = arr(9)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_typever_field")
        Xml_user_attribute.InnerText = arr(10)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_typevds")
        Xml_user_attribute.InnerText = arr(11)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_priority")
        Xml_user_attribute.InnerText = Get_Up_Priority(arr(11))
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)

        Xml_user_attribute = XmlDoc.CreateAttribute("up_condition")
        ' Index 12 is skipped; up_condition takes field 13.
        Xml_user_attribute.InnerText = arr(13)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_os")
        Xml_user_attribute.InnerText = arr(14)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_lang")
        Xml_user_attribute.InnerText = arr(15)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_comtype")
        Xml_user_attribute.InnerText = arr(16)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_setuptype")
        Xml_user_attribute.InnerText = arr(17)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_setupinf")
        Xml_user_attribute.InnerText = arr(18)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_silent")
        Xml_user_attribute.InnerText = arr(19)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_silent_par")
        Xml_user_attribute.InnerText = arr(20)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_silent_uppar")
        Xml_user_attribute.InnerText = arr(21)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_exename")
        Xml_user_attribute.InnerText = arr(22)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_filename")
        Xml_user_attribute.InnerText = arr(23)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_filepath")
        Xml_user_attribute.InnerText = arr(24)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_filesize")
        Xml_user_attribute.InnerText = arr(25)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)

        Xml_user_attribute = XmlDoc.CreateAttribute("up_reasontitle")
        Xml_user_attribute.InnerText = arr(26)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_reasondesc")
        Xml_user_attribute.InnerText = arr(27)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_reasondesc_up")
        Xml_user_attribute.InnerText = arr(28)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_reboot")
        Xml_user_attribute.InnerText = arr(29)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_before_con")
        Xml_user_attribute.InnerText = arr(30)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_before_str")
        Xml_user_attribute.InnerText = arr(31)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_before_value")
        Xml_user_attribute.InnerText = arr(32)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_install_con")
        Xml_user_attribute.InnerText = arr(33)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_install_str")
        Xml_user_attribute.InnerText = arr(34)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_install_value")
        Xml_user_attribute.InnerText = arr(35)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)

        Xml_user_attribute = XmlDoc.CreateAttribute("up_uninstall_con")
        Xml_user_attribute.InnerText = arr(36)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_uninstall_str")
        Xml_user_attribute.InnerText = arr(37)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_excep")
        Xml_user_attribute.InnerText = arr(38)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)

        Xml_user_attribute = XmlDoc.CreateAttribute("up_patch")
        ' As built by CD_XmlFile_Info_PutTemp, both fields are "0". Because up_devlang is present
        ' and is not "1", later lookups test this entry's up_lang against User_Lang_ID, even for
        ' class W.
        Xml_user_attribute.InnerText = arr(39)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)
        Xml_user_attribute = XmlDoc.CreateAttribute("up_devlang")
        Xml_user_attribute.InnerText = arr(40)
        Xml_user_tmp.Attributes.SetNamedItem(Xml_user_attribute)

        XmlDoc.Save(Inst_Path_V_User & "up_temp.xml")

LoadError:
        XmlDoc = Nothing
        XmlCurrent = Nothing
        Xml_list_tmp = Nothing
        Xml_user_list = Nothing
        Xml_user_tmp = Nothing
        Xml_user_attribute = Nothing
        Xml_user_arr = Nothing

    End Sub
    ''' <summary>
    ''' Returns True at the first user_update that has a non-empty up_listid, passes the environment
    ''' filter, has up_type equal to parCheck and matches parDetect. For class D, the detect string
    ''' only needs to occur inside up_typevds, which may list several IDs; other classes need an
    ''' exact, case-insensitive match. Any error, including an entry that lacks one of the
    ''' attributes read, ends the scan through LoadError with False, because True is set only just
    ''' before Exit Function.
    ''' </summary>
    Public Function Check_Detect_Put_Temp(ByRef parDetect As String, ByRef parCheck As String) As Boolean
        Dim XmlDoc As New Xml.XmlDocument
        Dim Xml_list_tmp As Object
        Dim Xml_user_list As Xml.XmlNode
        Dim Xml_up_setupname As String
        Dim XmlCurrent As Xml.XmlElement

        Dim DetectField As String
        Dim strDriver_type As String
        Dim detect_Str As String
        Dim setupCond As String
        Dim Setuplang As String
        Dim setupVer As String
        Check_Detect_Put_Temp = False
        On Error GoTo LoadError
        XmlDoc.XmlResolver = Nothing
        XmlDoc.Load(Inst_Path_V_User & "up_temp.xml")

        XmlCurrent = XmlDoc.DocumentElement
        Xml_list_tmp = XmlDoc.SelectNodes("//user_update")
        For Each Xml_user_list In Xml_list_tmp
            Xml_up_setupname = Xml_user_list.Attributes.GetNamedItem("up_listid").InnerText
            DetectField = ""
            strDriver_type = ""
            detect_Str = ""
            setupVer = ""
            If Xml_up_setupname <> "" Then
                DetectField = Trim(Xml_user_list.Attributes.GetNamedItem("up_typevds").InnerText)
                setupVer = Trim(Xml_user_list.Attributes.GetNamedItem("up_typever").InnerText)
                strDriver_type = Trim(Xml_user_list.Attributes.GetNamedItem("up_type").InnerText)
                '--------------lang

                If Trim(UCase(Xml_user_list.Attributes.GetNamedItem("up_type").InnerText)) = Trim(UCase("W")) Then
                    If InStr(1, UCase(Xml_user_list.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                        If Trim(UCase(Xml_user_list.Attributes.GetNamedItem("up_devlang").InnerText)) = Trim(UCase("1")) Then
                            Setuplang = User_Def_Lang_ID
                        Else
                            Setuplang = User_Lang_ID
                        End If
                    Else
                        Setuplang = User_Def_Lang_ID
                    End If
                Else
                    If InStr(1, UCase(Xml_user_list.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                        If Trim(UCase(Xml_user_list.Attributes.GetNamedItem("up_devlang").InnerText)) = Trim(UCase("1")) Then
                            Setuplang = User_Def_Lang_ID
                        Else
                            Setuplang = User_Lang_ID
                        End If
                    Else
                        Setuplang = User_Lang_ID
                    End If
                End If

                ' Each test is a case-insensitive substring check, so an attribute may list
                ' several values, and "A1" also matches an entry listing "A10". up_model may
                ' instead be exactly ALL. An empty current value matches every entry, because
                ' InStr returns 1 for an empty search string. And does not short-circuit, so all
                ' four attributes are read for each entry.
                If InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_os").InnerText), UCase(User_Os), CompareMethod.Binary) > 0 And _
                    InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_lang").InnerText), UCase(Setuplang), CompareMethod.Binary) > 0 And _
                    (InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_model").InnerText), UCase(User_Giljabi_Model), CompareMethod.Binary) > 0 Or UCase(Xml_user_list.Attributes.GetNamedItem("up_model").InnerText) = "ALL") And _
                    InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_comtype").InnerText), UCase(User_Type), CompareMethod.Binary) > 0 Then
                    If UCase(Trim(parCheck)) = UCase(Trim(strDriver_type)) Then
                        If UCase(Trim(parCheck)) = "D" Then
                            ' Substring match: parDetect "PCI\VEN_ABCD&DEV_1234" matches an
                            ' up_typevds of "PCI\VEN_ABCD&DEV_1234,PCI\VEN_ABCD&DEV_5678".
                            If InStr(1, UCase(DetectField), UCase(parDetect), CompareMethod.Binary) > 0 Then
                                Check_Detect_Put_Temp = True
                                Exit Function
                            End If
                        Else
                            If UCase(DetectField) = UCase(parDetect) Then
                                Check_Detect_Put_Temp = True
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If
        Next
LoadError:
        XmlDoc = Nothing
        XmlCurrent = Nothing
        Xml_list_tmp = Nothing
        Xml_user_list = Nothing

    End Function
    ''' <summary>
    ''' Uses the same entry filter and detect match as Check_Detect_Put_Temp, but visits every
    ''' matching entry instead of stopping at the first. It returns True only when
    ''' g_Check_VerString(parVer, Returnver) returns 1 against the version kept from those entries.
    ''' An error while scanning returns False. For classes other than D, both detect strings are
    ''' trimmed before the equality test.
    ''' </summary>
    Public Function Check_Ver_Put_Temp(ByRef parDetect As String, ByRef parVer As String, ByRef parCheck As String) As Boolean
        Dim XmlDoc As New Xml.XmlDocument
        Dim Xml_list_tmp As Object
        Dim Xml_user_list As Xml.XmlNode
        Dim Xml_up_setupname As String
        Dim XmlCurrent As Xml.XmlElement

        Dim DetectField As String
        Dim strDriver_type As String
        Dim Returnver As String
        Dim Setuplang As String
        Dim detect_Str As String
        Dim setupVer As String
        Dim StrBi As Short

        Check_Ver_Put_Temp = False
        On Error GoTo LoadError
        XmlDoc.XmlResolver = Nothing
        XmlDoc.Load(Inst_Path_V_User & "up_temp.xml")
        Returnver = ""
        XmlCurrent = XmlDoc.DocumentElement
        Xml_list_tmp = XmlDoc.SelectNodes("//user_update")
        For Each Xml_user_list In Xml_list_tmp
            Xml_up_setupname = Xml_user_list.Attributes.GetNamedItem("up_listid").InnerText
            DetectField = ""
            strDriver_type = ""
            detect_Str = ""
            setupVer = ""
            If Xml_up_setupname <> "" Then
                DetectField = Trim(Xml_user_list.Attributes.GetNamedItem("up_typevds").InnerText)
                setupVer = Trim(Xml_user_list.Attributes.GetNamedItem("up_typever").InnerText)
                strDriver_type = Trim(Xml_user_list.Attributes.GetNamedItem("up_type").InnerText)
                '--------------lang
                If Trim(UCase(Xml_user_list.Attributes.GetNamedItem("up_type").InnerText)) = Trim(UCase("W")) Then
                    If InStr(1, UCase(Xml_user_list.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                        If Trim(UCase(Xml_user_list.Attributes.GetNamedItem("up_devlang").InnerText)) = Trim(UCase("1")) Then
                            Setuplang = User_Def_Lang_ID
                        Else
                            Setuplang = User_Lang_ID
                        End If
                    Else
                        Setuplang = User_Def_Lang_ID
                    End If
                Else
                    If InStr(1, UCase(Xml_user_list.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                        If Trim(UCase(Xml_user_list.Attributes.GetNamedItem("up_devlang").InnerText)) = Trim(UCase("1")) Then
                            Setuplang = User_Def_Lang_ID
                        Else
                            Setuplang = User_Lang_ID
                        End If
                    Else
                        Setuplang = User_Lang_ID
                    End If
                End If
                If InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_os").InnerText), UCase(User_Os), CompareMethod.Binary) > 0 And _
                    InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_lang").InnerText), UCase(Setuplang), CompareMethod.Binary) > 0 And _
                    (InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_model").InnerText), UCase(User_Giljabi_Model), CompareMethod.Binary) > 0 Or UCase(Xml_user_list.Attributes.GetNamedItem("up_model").InnerText) = "ALL") And _
                    InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_comtype").InnerText), UCase(User_Type), CompareMethod.Binary) > 0 Then
                    If UCase(Trim(parCheck)) = UCase(Trim(strDriver_type)) Then
                        If UCase(Trim(parCheck)) = "D" Then
                            If InStr(1, UCase(DetectField), UCase(parDetect), CompareMethod.Binary) > 0 Then
                                ' The first matching entry's up_typever is kept as is; a later one
                                ' replaces it only when g_Check_VerString(candidate, kept) returns
                                ' 1.
                                If Returnver = "" Then
                                    Returnver = setupVer
                                Else
                                    StrBi = g_Check_VerString(setupVer, Returnver)

                                    If StrBi = 1 Then
                                        Returnver = setupVer
                                    End If

                                End If
                            End If
                        Else
                            If UCase(Trim(DetectField)) = UCase(Trim(parDetect)) Then
                                If Returnver = "" Then
                                    Returnver = setupVer
                                Else
                                    StrBi = g_Check_VerString(setupVer, Returnver)
                                    If StrBi = 1 Then
                                        Returnver = setupVer
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' The package's own version is compared against the kept version after the loop. An entry
        ' order that changes which version is kept can change this result.
        StrBi = g_Check_VerString(parVer, Returnver)
        If StrBi = 1 Then
            Check_Ver_Put_Temp = True
        Else
            Check_Ver_Put_Temp = False
        End If

LoadError:
        XmlDoc = Nothing
        XmlCurrent = Nothing
        Xml_list_tmp = Nothing
        Xml_user_list = Nothing

    End Function
    ''' <summary>
    ''' Returns the up_class of the first entry that passes the environment filter and whose
    ''' up_typevds is parDetect, either as the whole value or as one element of a comma-separated
    ''' list. It returns an empty string when nothing matches or on any error. Unlike
    ''' Check_Detect_Put_Temp, it tests neither up_listid nor up_type, so an entry of any class can
    ''' supply the value.
    ''' </summary>
    Public Function Get_up_class(ByVal parDetect As String) As String
        On Error GoTo LoadError
        Dim Xml_list_tmp As Object
        Dim Xml_user_list As Xml.XmlNode
        Dim XmlDoc As New Xml.XmlDocument
        Dim XmlCurrent As Xml.XmlElement
        Dim str_buf As String
        Dim str_arr As Object
        Dim strarr_buf As String
        Dim strReturn As String
        Dim strDriver_type As String
        Dim Setuplang As String
        Dim my_count As Integer
        str_buf = ""
        strReturn = ""
        Get_up_class = ""
        XmlDoc.XmlResolver = Nothing
        XmlDoc.Load(Inst_Path_V_User & "up_temp.xml")
        Xml_list_tmp = XmlDoc.SelectNodes("//user_update")
        For Each Xml_user_list In Xml_list_tmp
            strarr_buf = Xml_user_list.Attributes.GetNamedItem("up_typevds").InnerText
            If Trim(UCase(Xml_user_list.Attributes.GetNamedItem("up_type").InnerText)) = Trim(UCase("W")) Then
                If InStr(1, UCase(Xml_user_list.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                    If Trim(UCase(Xml_user_list.Attributes.GetNamedItem("up_devlang").InnerText)) = Trim(UCase("1")) Then
                        Setuplang = User_Def_Lang_ID
                    Else
                        Setuplang = User_Lang_ID
                    End If
                Else
                    Setuplang = User_Def_Lang_ID
                End If
            Else
                If InStr(1, UCase(Xml_user_list.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                    If Trim(UCase(Xml_user_list.Attributes.GetNamedItem("up_devlang").InnerText)) = Trim(UCase("1")) Then
                        Setuplang = User_Def_Lang_ID
                    Else
                        Setuplang = User_Lang_ID
                    End If
                Else
                    Setuplang = User_Lang_ID
                End If
            End If

            If InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_os").InnerText), UCase(User_Os), CompareMethod.Binary) > 0 And _
                InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_lang").InnerText), UCase(Setuplang), CompareMethod.Binary) > 0 And _
                (InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_model").InnerText), UCase(User_Giljabi_Model), CompareMethod.Binary) > 0 Or UCase(Xml_user_list.Attributes.GetNamedItem("up_model").InnerText) = "ALL") And _
                InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_comtype").InnerText), UCase(User_Type), CompareMethod.Binary) > 0 Then
                ' The substring test is only a quick filter, and a hit must also be a whole
                ' element. With up_typevds "ACPI\X1,ACPI\X12", parDetect "ACPI\X1" matches the
                ' first element. With "ACPI\X12" alone, the substring hit is discarded.
                If InStr(1, UCase(strarr_buf), UCase(parDetect), CompareMethod.Text) > 0 Then
                    If UCase(strarr_buf) = UCase(parDetect) Then
                        str_buf = Xml_user_list.Attributes.GetNamedItem("up_class").InnerText
                        Exit For
                    Else

                        str_arr = Split(UCase(strarr_buf), ",", -1, CompareMethod.Text)
                        ' List elements are trimmed and blank ones skipped, so "ACPI\X1, ,ACPI\X2"
                        ' is checked as two IDs; parDetect itself is not trimmed.
                        For my_count = 0 To UBound(str_arr)
                            If Trim(str_arr(my_count)) <> "" Then
                                If Trim(UCase(str_arr(my_count))) = UCase(parDetect) Then
                                    strReturn = Xml_user_list.Attributes.GetNamedItem("up_class").InnerText
                                    Exit For
                                End If
                            End If
                        Next
                        ' The inner Exit For leaves only the element scan; this one stops the
                        ' entry scan once a class is found.
                        If strReturn <> "" Then
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
        If str_buf <> "" Then
            Get_up_class = str_buf
        Else
            Get_up_class = strReturn
        End If

        XmlDoc = Nothing
        XmlCurrent = Nothing
        Xml_list_tmp = Nothing
        Xml_user_list = Nothing
        str_arr = Nothing
        Exit Function
LoadError:
        Err.Clear()
        Get_up_class = ""
    End Function
    ''' <summary>
    ''' Scans every entry that passes the environment filter and holds parDetect as its whole
    ''' up_typevds or as one list element. Each such entry whose up_typever makes
    ''' g_Check_VerString(last kept version, this version) return 0 replaces the kept version and
    ''' supplies its up_priority; the kept version starts at "0". A result of "4" is returned as
    ''' "2", and no match or an error gives "0".
    ''' </summary>
    Public Function Get_Up_Priority(ByVal parDetect As String) As String
        On Error GoTo LoadError
        Dim Xml_list_tmp As Object
        Dim Xml_user_list As Xml.XmlNode
        Dim XmlDoc As New Xml.XmlDocument
        Dim XmlCurrent As Xml.XmlElement
        Dim str_buf As String
        Dim str_buf_Last As String
        Dim strarr_buf As String
        Dim str_arr As Object
        Dim strDriver_type As String
        Dim Setuplang As String
        Dim my_count As Integer
        Dim str_check_bool As Boolean
        str_buf_Last = "0"
        str_buf = "0"
        Get_Up_Priority = "0"
        XmlDoc.XmlResolver = Nothing
        XmlDoc.Load(Inst_Path_V_User & "up_temp.xml")
        Xml_list_tmp = XmlDoc.SelectNodes("//user_update")
        For Each Xml_user_list In Xml_list_tmp
            strarr_buf = Xml_user_list.Attributes.GetNamedItem("up_typevds").InnerText
            If Trim(UCase(Xml_user_list.Attributes.GetNamedItem("up_type").InnerText)) = Trim(UCase("W")) Then
                If InStr(1, UCase(Xml_user_list.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                    If Trim(UCase(Xml_user_list.Attributes.GetNamedItem("up_devlang").InnerText)) = Trim(UCase("1")) Then
                        Setuplang = User_Def_Lang_ID
                    Else
                        Setuplang = User_Lang_ID
                    End If
                Else
                    Setuplang = User_Def_Lang_ID
                End If
            Else
                If InStr(1, UCase(Xml_user_list.OuterXml), UCase("up_devlang="), CompareMethod.Binary) > 0 Then
                    If Trim(UCase(Xml_user_list.Attributes.GetNamedItem("up_devlang").InnerText)) = Trim(UCase("1")) Then
                        Setuplang = User_Def_Lang_ID
                    Else
                        Setuplang = User_Lang_ID
                    End If
                Else
                    Setuplang = User_Lang_ID
                End If
            End If

            If InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_os").InnerText), UCase(User_Os), CompareMethod.Binary) > 0 And _
                InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_lang").InnerText), UCase(Setuplang), CompareMethod.Binary) > 0 And _
                (InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_model").InnerText), UCase(User_Giljabi_Model), CompareMethod.Binary) > 0 Or UCase(Xml_user_list.Attributes.GetNamedItem("up_model").InnerText) = "ALL") And _
                InStr(1, UCase(Xml_user_list.Attributes.GetNamedItem("up_comtype").InnerText), UCase(User_Type), CompareMethod.Binary) > 0 Then


                If InStr(1, UCase(strarr_buf), UCase(parDetect), CompareMethod.Text) > 0 Then
                    ' The version is read before knowing whether the hit is a whole element; it is
                    ' used only when str_check_bool ends True.
                    str_buf = Xml_user_list.Attributes.GetNamedItem("up_typever").InnerText
                    str_check_bool = False
                    If UCase(strarr_buf) = UCase(parDetect) Then
                        str_check_bool = True
                    Else
                        str_arr = Split(UCase(strarr_buf), ",", -1, CompareMethod.Text)
                        For my_count = 0 To UBound(str_arr)
                            If Trim(str_arr(my_count)) <> "" Then
                                If Trim(UCase(str_arr(my_count))) = UCase(parDetect) Then
                                    str_check_bool = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    If str_check_bool = True Then
                        If g_Check_VerString(str_buf_Last, str_buf) = 0 Then
                            str_buf_Last = str_buf
                            Get_Up_Priority = Xml_user_list.Attributes.GetNamedItem("up_priority").InnerText
                        End If
                    End If
                End If
            End If
        Next
        If Get_Up_Priority = "4" Then
            Get_Up_Priority = "2"
        End If
        XmlDoc = Nothing
        XmlCurrent = Nothing
        Xml_list_tmp = Nothing
        Xml_user_list = Nothing
        str_arr = Nothing
        Exit Function
LoadError:
        Err.Clear()
        Get_Up_Priority = "0"
    End Function
    ''' <summary>
    ''' Returns True as soon as one user_update has a non-empty up_listid. A missing or unloadable
    ''' file, a file with no such entry, or an entry without up_listid read before any match all
    ''' return False through LoadError.
    ''' </summary>
    Function Check_Temp_List() As Boolean
        Dim XmlDoc As New Xml.XmlDocument
        Dim Xml_list_tmp As Object
        Dim Xml_user_list As System.Xml.XmlNode
        Dim Xml_up_setupname As String
        Dim XmlCurrent As Xml.XmlElement
        Check_Temp_List = False
        On Error GoTo LoadError
        XmlDoc.XmlResolver = Nothing
        XmlDoc.Load(Inst_Path_V_User & "up_temp.xml")
        XmlCurrent = XmlDoc.DocumentElement
        Xml_list_tmp = XmlDoc.SelectNodes("//user_update")

        For Each Xml_user_list In Xml_list_tmp
            Xml_up_setupname = Xml_user_list.Attributes.GetNamedItem("up_listid").InnerText
            If Xml_up_setupname <> "" Then
                Check_Temp_List = True
                Exit Function
            End If
        Next
LoadError:
        XmlDoc = Nothing
        XmlCurrent = Nothing
        Xml_list_tmp = Nothing
        Xml_user_list = Nothing

    End Function
End Module

' Decides for every item in up_list_1.xml whether it is flagged, and stores the answer as a
' fileupchk attribute of "1" or "0" that Get_InsSilent_Par later reads. Each id is split on
' underscores. A second part of W always gives "0", ids starting with CD are answered from
' driver_g.xml or software.xml, and all others go through NET_PreInstall_Check. That function
' finds the matching user_update entry in up_down_tmp.xml, copies its version fields into the
' update and modcdfile modules, and passes its detection rule to the driver or software status
' check. Those checks return "1" only when g_Check_VerString gives a positive result.
Imports Microsoft.VisualBasic.Compatibility
Module modVerBigo
    Public Sub Set_VerBigo_UpdateCheck()
        Dim objXmlDoc As New Xml.XmlDocument
        Dim xmlNode As Xml.XmlNode
        Dim objNodes
        Dim xmlD_Element As Xml.XmlElement
        Dim ID_Value As String
        Dim idArr() As String
        Dim xmlA_id As Xml.XmlAttribute

        objXmlDoc.Load(Inst_Path_V_User & "up_list_1.xml")
        xmlD_Element = objXmlDoc.DocumentElement
        ' Every item element anywhere in the document is visited, whatever its parent.
        objNodes = objXmlDoc.SelectNodes("//item")

        For Each xmlNode In objNodes
            ID_Value = xmlNode.Attributes.GetNamedItem("id").InnerText
            ' Each id needs at least one underscore, since idArr(1) is read. For example,
            ' CD_S_Name splits into CD, S and Name; the second part is not W and the id starts
            ' with CD, so CD_PreInstall_Check answers it.
            idArr = Split(ID_Value, "_")
            ' A new attribute is built for each item. SetNamedItem replaces any fileupchk already
            ' present, so running this again overwrites the earlier flags.
            xmlA_id = objXmlDoc.CreateAttribute("fileupchk")

            If UCase(idArr(1)) = UCase("W") Then
                xmlA_id.InnerText = "0"

            Else
                If UCase(Microsoft.VisualBasic.Left(ID_Value, 2)) = UCase("CD") Then
                    xmlA_id.InnerText = CD_PreInstall_Check(ID_Value)
                Else
                    xmlA_id.InnerText = NET_PreInstall_Check(ID_Value)
                End If

            End If
            xmlNode.Attributes.SetNamedItem(xmlA_id)
        Next

        ' The flags are written back to the same file, which is where Get_InsSilent_Par reads
        ' them.
        objXmlDoc.Save(Inst_Path_V_User & "up_list_1.xml")

        objXmlDoc = Nothing
        xmlD_Element = Nothing
        objNodes = Nothing
        xmlNode = Nothing
    End Sub

    ''' <summary>
    ''' Handles ids of the form CD_D_name or CD_S_name. The second part picks the driver list or the
    ''' software list, and the third part is matched, ignoring case, against each entry's NAME. The
    ''' SETUP_SW text of the first match decides the result: "1" gives "1" and anything else gives
    ''' "0". When there is no match or the second part is something else, "0" stands.
    ''' </summary>
    Public Function CD_PreInstall_Check(ByRef parId As String) As String
        'ver, bigo 수집 file for cd
        Dim objXmlDoc As New Xml.XmlDocument
        Dim sw_Name As String
        Dim sw_Detect As String
        Dim subNodelist As Xml.XmlNodeList
        Dim objNode As Object
        Dim subNode As Xml.XmlNode
        Dim objNodes
        Dim xmlD_Element As Xml.XmlElement
        Dim xmlParent As Xml.XmlNode
        Dim xmlNm As Xml.XmlNode
        Dim xmlDete As Xml.XmlNode
        Dim xmlVer As Xml.XmlNode
        Dim xmlDate As Xml.XmlNode
        Dim xmlBigo As Xml.XmlNode
        Dim idArr() As String
        ' From here on, a runtime error does not reach the caller; execution carries on with the
        ' next statement, and the default "0" stays unless a match sets it.
        On Error Resume Next

        objNodes = Nothing
        CD_PreInstall_Check = "0"
        xmlD_Element = objXmlDoc.DocumentElement
        idArr = Split(parId, "_")

        Select Case UCase(idArr(1))
            Case "D"
                objXmlDoc.Load(Inst_Path_V_User & "driver_g.xml")
                objNodes = objXmlDoc.SelectNodes("//DRIVER_LIST")
            Case "S"
                objXmlDoc.Load(Inst_Path_V_User & "software.xml")
                objNodes = objXmlDoc.SelectNodes("//SOFTWARE_LIST")
        End Select

        For Each objNode In objNodes
            ' Each SETUP_SW under the list is visited, and NAME and DETECTS/DETECT are looked up
            ' under its parent element.
            subNodelist = objNode.selectNodes(".//SETUP_SW")
            For Each subNode In subNodelist
                xmlParent = subNode.ParentNode
                xmlNm = xmlParent.SelectSingleNode(".//NAME")
                sw_Name = xmlNm.InnerText
                xmlDete = xmlParent.SelectSingleNode(".//DETECTS/DETECT")
                ' Doubled backslashes in the DETECT text are collapsed to single ones.
                sw_Detect = Replace(xmlDete.InnerText, "\\", "\", 1, -1, CompareMethod.Text)

                If UCase(sw_Name) = UCase(idArr(2)) Then
                    If subNode.InnerText = "1" Then
                        CD_PreInstall_Check = "1"
                    Else
                        CD_PreInstall_Check = "0"
                    End If
                    ' The first matching name ends both loops, so later entries with the same name
                    ' are ignored.
                    GoTo ErrExit

                End If
            Next
        Next

ErrExit:

        objXmlDoc = Nothing
        xmlD_Element = Nothing
        objNodes = Nothing
        objNode = Nothing
        xmlNm = Nothing
        xmlDete = Nothing
        xmlVer = Nothing
        xmlDate = Nothing
        xmlBigo = Nothing

    End Function
    ''' <summary>
    ''' Finds the first user_update entry whose up_listid equals parId, ignoring case, and checks it
    ''' by its up_type. D goes to the driver check with CdTag "0", and S goes to the software check.
    ''' When no entry matches or the type is something else, the result is "0".
    ''' </summary>
    Public Function NET_PreInstall_Check(ByRef parId As String) As String
        Dim objXmlDoc As New Xml.XmlDocument
        Dim objNodes
        Dim xmlNode As Xml.XmlNode
        Dim xmlD_Element As Xml.XmlElement
        Dim sw_id As String
        Dim sw_Install_con As String
        Dim sw_Install_str As String
        Dim sw_Install_value As String
        Dim sw_Type As String


        NET_PreInstall_Check = "0"
        objXmlDoc.Load(Inst_Path_V_User & "up_down_tmp.xml")
        xmlD_Element = objXmlDoc.DocumentElement
        objNodes = objXmlDoc.SelectNodes("//user_update")

        For Each xmlNode In objNodes
            sw_id = xmlNode.Attributes.GetNamedItem("up_listid").InnerText


            If UCase(sw_id) = UCase(parId) Then
                ' These shared fields are set for any matching entry before its type is examined,
                ' so they change even when the type is neither D nor S.
                update.User_Install_OK_Vds = xmlNode.Attributes.GetNamedItem("up_typevds").InnerText
                update.User_Install_OK_Ver = xmlNode.Attributes.GetNamedItem("up_typever").InnerText
                sw_Type = xmlNode.Attributes.GetNamedItem("up_type").InnerText
                modcdfile.User_CD_Get_Ver = update.User_Install_OK_Ver

                Select Case UCase(sw_Type)
                    Case "D"
                        sw_Install_con = xmlNode.Attributes.GetNamedItem("up_install_con").InnerText
                        sw_Install_str = xmlNode.Attributes.GetNamedItem("up_install_str").InnerText
                        sw_Install_value = xmlNode.Attributes.GetNamedItem("up_install_value").InnerText
                        ' Passing CdTag "0" lets the driver check take up_install_value as its
                        ' required version or date.
                        If UP_Get_User_DRVInstall_Status(sw_id, update.User_Install_OK_Vds, sw_Install_con, sw_Install_str, sw_Install_value, "0") = "1" Then
                            NET_PreInstall_Check = "1"
                        Else
                            NET_PreInstall_Check = "0"
                        End If
                    Case "S"
                        sw_Install_con = xmlNode.Attributes.GetNamedItem("up_install_con").InnerText
                        sw_Install_str = xmlNode.Attributes.GetNamedItem("up_install_str").InnerText
                        sw_Install_value = xmlNode.Attributes.GetNamedItem("up_install_value").InnerText

                        If UP_Get_User_SWInstall_Status(sw_id, sw_Install_con, sw_Install_str, sw_Install_value) = "1" Then
                            NET_PreInstall_Check = "1"
                        Else
                            NET_PreInstall_Check = "0"
                        End If
                End Select
                ' Only the first entry with this id is used.
                Exit For
            End If
        Next

        objXmlDoc = Nothing
        xmlD_Element = Nothing
        objNodes = Nothing
        xmlNode = Nothing

    End Function

    ''' <summary>
    ''' Returns "1" when a value detected on this machine compares positive against a required
    ''' value, and "0" otherwise.
    ''' </summary>
    Public Function UP_Get_User_SWInstall_Status(ByRef parId As String, ByRef vds_Install_con As String, ByRef vds_Install_str As String, ByRef vds_Install_value As String) As String
        Dim vds_detects As String
        Dim vds_Get_Date As String

        Dim Install_value() As String
        Dim f_CON As String


        vds_Get_Date = ""
        Dim str_Ret As String = "0"

        f_CON = UCase(vds_Install_con)
        Select Case f_CON
            Case UCase("reg")
                ' A reg rule needs a comma in vds_Install_str. The part before it goes to
                ' sw_Install_Detect, and the part after it is the required value, passed to
                ' g_Check_VerString before the detected one. Without a comma, or when the detected
                ' value is "0", the result is "0".
                If InStr(1, vds_Install_str, ",", CompareMethod.Text) > 0 Then
                    Install_value = Split(vds_Install_str, ",")
                    vds_detects = sw_Install_Detect(Install_value(0))

                    If vds_detects = "0" Then
                        str_Ret = "0"
                    ElseIf g_Check_VerString(Trim(Install_value(1)), Trim(vds_detects)) > 0 Then
                        str_Ret = "1"
                    End If

                End If
            Case UCase("file")
                ' A file rule has vds_Install_str of ver or date, and vds_Install_value is a comma
                ' list. Its fields are a location token, a path appended to it, the required
                ' value, and for %reg% a fourth field whose sw_Install_Detect result becomes the
                ' prefix. For example, %system32root%,\a.dll,1.2.3 checks Win_Sysdir followed by
                ' \a.dll against 1.2.3.
                Select Case Trim(UCase(vds_Install_str))
                    Case UCase("ver"), UCase("date")
                        Install_value = Split(vds_Install_value, ",")
                        Select Case Trim(UCase(Install_value(0)))
                            Case UCase("%reg%")
                                vds_Get_Date = sw_Install_Detect(Install_value(3)) & Install_value(1)
                            Case UCase("%systemroot%"), UCase("%windir%")
                                vds_Get_Date = Trim(g_Get_WindowsDir()) & Install_value(1)

                            Case UCase("%system32root%")
                                vds_Get_Date = Win_Sysdir & Install_value(1)

                            Case UCase("%programfiles%")
                                vds_Get_Date = Environ("programfiles") & Install_value(1)

                            Case UCase("%root%")
                                ' Keeps the first three characters of Win_Dir, so a value starting
                                ' with C:\ gives C:\ as the prefix.
                                vds_Get_Date = Microsoft.VisualBasic.Left(Win_Dir, 3) & Install_value(1)

                            Case UCase("%downpath%")
                                ' With parId NET_S_x and a path field of \a.exe, this gives
                                ' Inst_Path followed by update\NET_S_x\a.exe.
                                vds_Get_Date = Inst_Path & "update\" & parId & Install_value(1)

                            Case UCase("%system64root%")
                                vds_Get_Date = Win_Sys64dir & Install_value(1)

                        End Select
                        ' A single field with no commas, such as "%windir%\x.dll", matches no
                        ' token above. Here %windir% inside it is replaced, and the whole
                        ' upper-cased field becomes the path. It has no required value, so it
                        ' never counts as newer.
                        If InStr(UCase(Trim(Install_value(0))), UCase("%windir%"), CompareMethod.Text) > 0 And UBound(Install_value) = 0 Then
                            vds_Get_Date = Replace(UCase(Install_value(0)), UCase("%windir%"), Trim(g_Get_WindowsDir()))
                        End If
                        If vds_Get_Date <> "" Then
                            If Trim(UCase(vds_Install_str)) = UCase("date") Then
                                If g_Exist_File(vds_Get_Date) = True Then
                                    Dim file_date_01 As Date
                                    file_date_01 = FileDateTime(vds_Get_Date)
                                    ' The file's modified time becomes a 12-digit year, month,
                                    ' day, hour and minute string for the comparison below.
                                    vds_detects = VB6.Format(file_date_01, "yyyymmddhhmm")
                                Else
                                    vds_detects = "0"
                                End If
                            Else
                                vds_detects = g_Get_FileVersion(vds_Get_Date)
                            End If
                        Else
                            vds_detects = "0"
                        End If

                        If vds_detects = "0" Then
                            str_Ret = "0"
                        ElseIf UBound(Install_value) > 1 AndAlso g_Check_VerString(Install_value(2), vds_detects) > 0 Then
                            str_Ret = "1"
                        End If

                End Select
        End Select

        UP_Get_User_SWInstall_Status = str_Ret
    End Function
    ''' <summary>
    ''' Uses the same rules as the software check. Under reg, a vds_Install_str that does not start
    ''' with HKEY is treated as a DriverVersion or Driverdate keyword. The rule then compares
    ''' up_install_value with what update.Get_User_VerDate returns for parVDS with "ver" or "date".
    ''' A string matching neither keyword leaves "0".
    ''' </summary>
    Public Function UP_Get_User_DRVInstall_Status(ByRef parId As String, ByRef parVDS As String, ByRef vds_Install_con As String, ByRef vds_Install_str As String, ByRef vds_Install_value As String, ByRef CdTag As String) As String
        Dim vds_detects As String
        Dim vds_Get_Date As String
        Dim vds_Get_down As String
        Dim File_DrV As String
        Dim date_DrV As String
        Dim Install_value() As String
        Dim f_CON As String

        vds_Get_Date = ""
        vds_Get_down = ""

        Dim str_Ret As String = "0"
        f_CON = UCase(vds_Install_con)

        Select Case f_CON
            Case UCase("reg")
                ' HKEY is matched on the first four trimmed characters, ignoring case.
                If UCase(Microsoft.VisualBasic.Left(Trim(vds_Install_str), 4)) = UCase("HKEY") Then
                    If InStr(1, vds_Install_str, ",", CompareMethod.Text) > 0 Then
                        Install_value = Split(vds_Install_str, ",")
                        vds_detects = sw_Install_Detect(Install_value(0))

                        If vds_detects = "0" Then
                            str_Ret = "0"
                        ElseIf g_Check_VerString(Trim(Install_value(1)), Trim(vds_detects)) > 0 Then
                            str_Ret = "1"
                        End If
                    End If
                Else
                    If InStr(1, UCase(vds_Install_str), UCase("DriverVersion"), CompareMethod.Binary) > 0 Then
                        ' With any CdTag other than "0", vds_Get_down stays empty, so an empty
                        ' required value goes to g_Check_VerString.
                        If CdTag = "0" Then
                            vds_Get_down = vds_Install_value
                        End If
                        vds_Get_Date = update.Get_User_VerDate(parVDS, "ver")

                        ' A "0" from Get_User_VerDate gives "0" without any comparison.
                        If vds_Get_Date = "0" Then
                            str_Ret = "0"
                        ElseIf g_Check_VerString(vds_Get_down, vds_Get_Date) > 0 Then
                            str_Ret = "1"
                        End If
                    ElseIf InStr(1, UCase(vds_Install_str), UCase("Driverdate"), CompareMethod.Binary) > 0 Then
                        If CdTag = "0" Then
                            vds_Get_down = Trim(vds_Install_value)
                        End If
                        vds_Get_Date = update.Get_User_VerDate(parVDS, "date")

                        If vds_Get_Date = "0" Then
                            str_Ret = "0"
                        Else
                            ' Both dates are reformatted to the same yyyymmddhhmm layout before
                            ' they are compared.
                            File_DrV = VB6.Format(vds_Get_down, "yyyymmddhhmm")
                            date_DrV = VB6.Format(vds_Get_Date, "yyyymmddhhmm")
                            If g_Check_VerString(File_DrV, date_DrV) > 0 Then
                                str_Ret = "1"
                            End If
                        End If
                    End If
                End If
            Case UCase("file")

                ' This file branch repeats the software check's rules, including the %windir%
                ' single-field case and the need for a third field before any "1".
                Select Case Trim(UCase(vds_Install_str))
                    Case UCase("ver"), UCase("date")
                        Install_value = Split(vds_Install_value, ",")
                        Select Case Trim(UCase(Install_value(0)))
                            Case UCase("%reg%")
                                vds_Get_Date = sw_Install_Detect(Install_value(3)) & Install_value(1)
                            Case UCase("%systemroot%"), UCase("%windir%")
                                vds_Get_Date = Trim(g_Get_WindowsDir()) & Install_value(1)

                            Case UCase("%system32root%")
                                vds_Get_Date = Win_Sysdir & Install_value(1)

                            Case UCase("%programfiles%")
                                vds_Get_Date = Environ("programfiles") & Install_value(1)

                            Case UCase("%root%")
                                vds_Get_Date = Microsoft.VisualBasic.Left(Win_Dir, 3) & Install_value(1)

                            Case UCase("%downpath%")
                                vds_Get_Date = Inst_Path & "update\" & parId & Install_value(1)

                            Case UCase("%system64root%")
                                vds_Get_Date = Win_Sys64dir & Install_value(1)
                        End Select
                        If InStr(UCase(Trim(Install_value(0))), UCase("%windir%"), CompareMethod.Text) > 0 And UBound(Install_value) = 0 Then
                            vds_Get_Date = Replace(UCase(Install_value(0)), UCase("%windir%"), Trim(g_Get_WindowsDir()))
                        End If
                        If vds_Get_Date <> "" Then
                            If Trim(UCase(vds_Install_str)) = UCase("date") Then
                                If g_Exist_File(vds_Get_Date) = True Then
                                    Dim file_date_01 As Date
                                    file_date_01 = FileDateTime(vds_Get_Date)
                                    vds_detects = VB6.Format(file_date_01, "yyyymmddhhmm")
                                Else
                                    vds_detects = "0"
                                End If
                            Else
                                vds_detects = g_Get_FileVersion(vds_Get_Date)
                            End If
                        Else
                            vds_detects = "0"
                        End If

                        If vds_detects = "0" Then
                            str_Ret = "0"
                        ElseIf UBound(Install_value) > 1 AndAlso g_Check_VerString(Install_value(2), vds_detects) > 0 Then
                            str_Ret = "1"
                        End If

                End Select
        End Select

        UP_Get_User_DRVInstall_Status = str_Ret
    End Function
End Module

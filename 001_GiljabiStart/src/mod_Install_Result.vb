''' <summary>
''' Records installation results in up_his.xml under Inst_Path_V_User, and NewUp_hisXmlCreate writes
''' an empty root document there only when that file is missing. User_Install_Result_Check takes the
''' first user_update in up_down_tmp.xml whose up_listid equals parId ignoring case, but looks it up
''' in the history with parId's exact case. With no history entry, a new user_update gets copies of
''' the source's attributes but not its children. Otherwise the old entry is replaced by a deep
''' import of the source. The history is saved even when nothing matched. Get_RunSetup_Check passes
''' each runsetup="1" item's id, the current time and setupsrc to Set_Update_OK_Detail, and stops at
''' the first error.
''' </summary>
Module mod_Install_Result
    Public Sub User_Install_Result_Check(ByRef parId As String)
        Dim xmlDoc_1 As New Xml.XmlDocument
        Dim xmlDoc_hs As New Xml.XmlDocument

        Dim xmlDoc_down_tmp As New Xml.XmlDocument
        Dim mainCommand As Xml.XmlElement
        Dim Commands As Object
        Dim xmlNode_down_tmp As Xml.XmlNode
        Dim xmlNode_hs As Xml.XmlNode
        Dim xmlNode_in As Xml.XmlNode
        Dim xmlNode_root As Xml.XmlNode
        Dim xmlNode_new As Xml.XmlNode
        Dim xmlAttrs As Xml.XmlNamedNodeMap
        Dim xmlAttr As Xml.XmlAttribute
        Dim i As Integer

        Dim tmperr_str As String

        NewUp_hisXmlCreate(Inst_Path_V_User & "up_his.xml")
        Application.DoEvents()
        xmlDoc_1.Load(Inst_Path_V_User & "up_down_tmp.xml")
        xmlDoc_hs.Load(Inst_Path_V_User & "up_his.xml")

        mainCommand = xmlDoc_1.DocumentElement
        Commands = xmlDoc_1.SelectNodes("//user_update")

        For Each xmlNode_down_tmp In Commands
            tmperr_str = xmlNode_down_tmp.Attributes.GetNamedItem("up_listid").InnerText
            If UCase(tmperr_str) = UCase(parId) Then
                xmlNode_hs = xmlDoc_hs.SelectSingleNode("//user_update [@up_listid='" & parId & "']")
                If xmlNode_hs Is Nothing Then
                    xmlNode_root = xmlDoc_hs.SelectSingleNode("root")
                    xmlNode_new = xmlDoc_hs.CreateNode(Xml.XmlNodeType.Element, "user_update", "")
                    xmlAttrs = xmlNode_new.Attributes
                    For i = 0 To xmlNode_down_tmp.Attributes.Count - 1
                        xmlAttr = xmlDoc_hs.CreateAttribute(xmlNode_down_tmp.Attributes(i).Name)
                        xmlAttr.Value = xmlNode_down_tmp.Attributes(i).Value
                        xmlAttrs.SetNamedItem(xmlAttr)
                    Next
                    xmlNode_root.AppendChild(xmlNode_new)
                Else
                    xmlNode_in = xmlNode_hs.ParentNode
                    xmlNode_in.ReplaceChild(xmlDoc_hs.ImportNode(xmlNode_down_tmp, True), xmlNode_hs)
                End If
                Exit For
            End If
        Next

        xmlDoc_hs.Save(Inst_Path_V_User & "up_his.xml")
        Application.DoEvents()

        xmlDoc_1 = Nothing
        xmlDoc_hs = Nothing

        xmlDoc_down_tmp = Nothing
        mainCommand = Nothing
        Commands = Nothing
        xmlNode_down_tmp = Nothing
        xmlNode_hs = Nothing

    End Sub

    Public Sub NewUp_hisXmlCreate(ByRef parFile As String)
        Dim xmlDoc As New Xml.XmlDocument
        If g_Exist_File(parFile) = True Then
        Else
            xmlDoc.LoadXml("<?xml version='1.0' encoding='utf-8'?>" & vbCrLf & "<root>" & vbCrLf & "   </root>" & vbCrLf)
            xmlDoc.Save(parFile)
            Application.DoEvents()

            xmlDoc = Nothing
        End If
    End Sub


    '-----------------------------------------------------------------------------------
    '설치를 실행한 항목 (runsetup="1") 의 설치 결과를 up_his.xml 에 기록, setupsrc 를 CD 구분으로 사용
    '-----------------------------------------------------------------------------------
    Public Sub Get_RunSetup_Check()
        Dim xmlDoc As New Xml.XmlDocument
        Dim xmlNode As Xml.XmlNode
        On Error GoTo Exit_Sub

        xmlDoc.Load(Inst_Path_V_User & "up_list_1.xml")
        For Each xmlNode In xmlDoc.SelectNodes("//item[@runsetup='1']")
            Call Set_Update_OK_Detail(xmlNode.Attributes.GetNamedItem("id").Value, Date.Now.ToString, xmlNode.Attributes.GetNamedItem("setupsrc").Value)
        Next
Exit_Sub:
        xmlDoc = Nothing
    End Sub

End Module

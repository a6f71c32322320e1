''' <summary>
''' Prunes up_list_1.xml of items that no longer apply and saves the result. For each item,
''' User_Up_Down_Check reloads up_down_tmp.xml from disk and reports whether it holds a user_update
''' with that id as up_listid, and an item with no such entry is removed. Before_Status_Check is
''' then called for every item, removed or not. The shared BE_List_Detect flag is reset before each
''' item, and if that call leaves it true, the item is detached from its parent.
''' </summary>
Module mod_List_Del
    Public Sub User_Up_List_Delete()
        Dim tmp_After As Boolean
        Dim xmlDoc As New Xml.XmlDocument
        Dim mainCommand As Xml.XmlElement

        Dim xmlNode_down_tmp As Xml.XmlNode
        Dim xmlNode_in As Xml.XmlNode

        Dim Commands As Object

        Dim tmperr_str As String
        xmlDoc.Load(Inst_Path_V_User & "up_list_1.xml")

        mainCommand = xmlDoc.DocumentElement
        ' A copy of the list, so removing an item does not end the walk.
        Commands = xmlDoc.SelectNodes("//item").Cast(Of Xml.XmlNode)().ToList()

        For Each xmlNode_down_tmp In Commands
            BE_List_Detect = False
            tmperr_str = xmlNode_down_tmp.Attributes.GetNamedItem("id").InnerText

            If User_Up_Down_Check(tmperr_str) = False Then
                xmlNode_in = xmlNode_down_tmp.ParentNode
                xmlNode_in.RemoveChild(xmlNode_down_tmp)
            End If

            tmp_After = Before_Status_Check(tmperr_str, "")


            If BE_List_Detect = True Then
                xmlNode_in = xmlNode_down_tmp.ParentNode
                xmlNode_in.RemoveChild(xmlNode_down_tmp)
            End If

        Next

        xmlDoc.Save(Inst_Path_V_User & "up_list_1.xml")
        xmlDoc = Nothing
        mainCommand = Nothing
        Commands = Nothing
        xmlNode_down_tmp = Nothing
    End Sub

    Public Function User_Up_Down_Check(ByRef parId As String) As Boolean
        Dim xmlDoc_up As New Xml.XmlDocument
        Dim mainCommand As Xml.XmlElement
        Dim Commands As Object
        Dim sTmp As Xml.XmlNode
        User_Up_Down_Check = False

        xmlDoc_up.Load(Inst_Path_V_User & "up_down_tmp.xml")
        mainCommand = xmlDoc_up.DocumentElement
        sTmp = xmlDoc_up.SelectSingleNode("//user_update [@up_listid='" & parId & "']")

        If sTmp Is Nothing Then
        Else
            User_Up_Down_Check = True
        End If

        xmlDoc_up = Nothing
        mainCommand = Nothing
        Commands = Nothing
        sTmp = Nothing
    End Function


End Module

''' <summary>
''' Finds the up_list_1.xml item whose id equals parId and returns True only when its fileupchk
''' attribute is exactly "1"; if no item matches, it returns False.
''' </summary>
Module modSilent_Par
    Public Function Get_InsSilent_Par(ByRef parId As String) As Boolean
        Dim objXmlDoc As New Xml.XmlDocument
        Dim xmlNode As Xml.XmlNode
        Dim objNodes
        Dim xmlD_Element As Xml.XmlElement
        Dim PAR_Value As String
        Get_InsSilent_Par = False


        objXmlDoc.Load(Inst_Path_V_User & "up_list_1.xml")
        xmlD_Element = objXmlDoc.DocumentElement
        xmlNode = objXmlDoc.SelectSingleNode("//item [@id='" & parId & "']")

        If xmlNode Is Nothing Then
        Else
            ' Set_VerBigo_UpdateCheck writes this attribute on each item.
            PAR_Value = xmlNode.Attributes.GetNamedItem("fileupchk").InnerText

            If PAR_Value = "1" Then
                Get_InsSilent_Par = True
            End If

        End If
        objXmlDoc = Nothing
        xmlD_Element = Nothing
        objNodes = Nothing
        xmlNode = Nothing
    End Function
End Module

Option Strict Off
Option Explicit On

Imports GiljabiStart.clsXML
Module _modMSG
    ''' <summary>
    ''' Reloads msg_lang.xml on every call. par goes into the XPath unescaped, so it must be an
    ''' element name.
    ''' </summary>
    Public Function Get_Web_Total_Setup_Message(ByRef par As String) As String
        Dim msg_obj As New clsXML
        msg_obj.OpenXML(My.Application.Info.DirectoryPath & "\msg_lang.xml", clsXML.OpenXMLDoc.oxFile)
        ' The current language names the child of root to search, so par "Title" becomes
        ' "//root/<language>/Title".
        Dim cur_l As String = Get_Language_Change()
        Dim msg As String = "//root/" & cur_l & "/" & par
        Get_Web_Total_Setup_Message = msg_obj.ReadNode(msg)
        msg_obj = Nothing
    End Function
    Public Function Get_Web_Brow_Message(ByVal term_str As String, Optional ByVal cond_val As String = "") As String
        Dim msg_obj As New clsXML
        ' Like the setup message, brow_string.xml is reopened on every call.
        msg_obj.OpenXML(My.Application.Info.DirectoryPath & "\brow_string.xml", clsXML.OpenXMLDoc.oxFile)
        Dim msg As String
        ' A non-empty cond_val narrows the match by its NO attribute, so term_str "Item" with
        ' cond_val "3" builds "//Item[@NO='3']". cond_val sits unescaped inside the quotes.
        If cond_val <> "" Then
            msg = "//" & term_str & "[@NO='" & cond_val & "']"
            Get_Web_Brow_Message = msg_obj.ReadNode(msg)
        Else
            ' With no condition, "//" matches term_str at any depth.
            msg = "//" & term_str
            Get_Web_Brow_Message = msg_obj.ReadNode(msg)
        End If
        msg_obj = Nothing
    End Function

End Module

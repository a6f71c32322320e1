''' <summary>
''' Makes sure the program's XML data files exist and parse, and replaces each missing or unloadable
''' file with an empty document that holds only a root element. User_XmlFile_ErrorCheck runs that
''' check over the upload and download list files, and any error ends it early. NewCreate_XmlFile
''' resets the file's attributes, such as read-only, before saving over it. The final step rewrites
''' up_list_1.xml under Inst_Path_V_User without first trying to load it.
''' </summary>
Module mod_FileSet

    Public Sub User_XmlFile_ErrorCheck()
        Dim fname As String
        On Error GoTo Exit_Sub

        fname = Inst_Path & "v_user\" & "up_list_1.xml"
        User_XmlFile_Create(fname)
        fname = Inst_Path_V_User & "up_temp.xml"
        User_XmlFile_Create(fname)
        fname = Inst_Path_V_User & "up_his.xml"
        User_XmlFile_Create(fname)
        fname = Inst_Path & "html" & "\" & "down\down_down.xml"
        User_XmlFile_Create(fname)
        fname = Inst_Path & "html" & "\" & "down\down_list.xml"
        User_XmlFile_Create(fname)
        fname = Inst_Path_V_User & "up_list_1.xml"
        NewCreate_XmlFile(fname)
Exit_Sub:
    End Sub

    Public Sub User_XmlFile_Create(ByRef parFile As String)
        Dim xmlDoc As New Xml.XmlDocument

        Dim tmp_user As Boolean = False
        With xmlDoc
            If g_Exist_File(parFile) = True Then
                Try
                    .Load(parFile)
                Catch ex As Exception
                    Err.Clear()
                    tmp_user = True
                End Try
                xmlDoc = Nothing
            Else
                tmp_user = True
            End If
        End With

        If tmp_user = True Then
            NewCreate_XmlFile(parFile)
        End If
        Application.DoEvents()
    End Sub

    Public Sub NewCreate_XmlFile(ByRef parFile As String)
        Dim xmlDoc As New Xml.XmlDocument
        If g_Exist_File(parFile) = True Then
            SetAttr(parFile, vbNormal)
        End If
        xmlDoc.LoadXml("<?xml version='1.0' encoding='utf-8'?>" & vbCrLf & "<root>" & vbCrLf & "   </root>" & vbCrLf)
        xmlDoc.Save(parFile)
        Application.DoEvents()
        xmlDoc = Nothing
    End Sub
End Module

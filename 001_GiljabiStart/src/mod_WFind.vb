Option Explicit On
Module mod_WFind
  '윈도우 화일 검색
  '-----------------------------------------------------
  Public Function Xpup_File_Find(ByRef parDetect As String) As Boolean
    Dim Item_ctl_1 As String
    Dim Item_id As String
    Dim xmlNode As Xml.XmlNode '//xmlnode
    Dim xmlNodeChk As Object '//xmlnodelist
    Dim xmlEle As Xml.XmlElement '//xmlele
    Dim xmlDoc As New Xml.XmlDocument
    xmlDoc.Load(Inst_Path_V_User & "up_list_1.xml") '//xml 파일 로드할 xml파일 선언
    xmlEle = xmlDoc.DocumentElement '//xml 파일 정보 ele에 담기
    xmlNodeChk = xmlDoc.SelectNodes("//item") '//해당 id 검색
    For Each xmlNode In xmlNodeChk
      Item_id = xmlNode.Attributes.GetNamedItem("id").InnerText
      Item_ctl_1 = xmlNode.Attributes.GetNamedItem("detect").InnerText '디텍트값
      If UCase(Item_ctl_1) = UCase(parDetect) Then
        '일단 CD 체크
        If Updatexml_CDInstall_DownLoad_Check(Item_id, "") Then
          Xpup_File_Find = True
        Else
          '없을시 다운로드 체크
          If Updatexml_CDInstall_DownLoad_Check(Item_id, "1") Then
            Xpup_File_Find = True
          Else
            Xpup_File_Find = False
          End If
        End If
        Exit For
      End If
    Next
    xmlDoc = Nothing
    xmlEle = Nothing
    xmlNodeChk = Nothing
    xmlNode = Nothing
  End Function
End Module

Option Explicit On
Module mod_Priority
  '프로그램 사용... Priority
  '다운로드 우선 순위
  '------------------------------------------------------------------------------------------
  Public User_FileDownload_Cancel As String
  ''' <summary>
  ''' Returns the trimmed up_priority of the first user_update element whose up_listid equals parId,
  ''' or "0" when none matches. Load throws when the file is missing or is not well-formed XML.
  ''' </summary>
  Function UpPriority(ByRef parId As String) As String
    Dim xmlNode As Xml.XmlNode '//xmlnode
    Dim xmlNodeChk As Object '//xmlnodelist
    Dim xmlEle As Xml.XmlElement '//xmlele
    Dim UupPriority As String
    Dim xmlDoc As New Xml.XmlDocument
    xmlDoc.Load(Inst_Path_V_User & "up_down_tmp.xml") '//xml 파일 로드할 xml파일 선언
    xmlEle = xmlDoc.DocumentElement '//xml 파일 정보 ele에 담기
    UupPriority = "0"
    xmlNode = xmlDoc.SelectSingleNode("//user_update [@up_listid='" & parId & "']") '//해당 id 검색
    If xmlNode Is Nothing Then
    Else
      UupPriority = Trim(xmlNode.Attributes.GetNamedItem("up_priority").Value)
    End If
    xmlDoc = Nothing
    xmlEle = Nothing
    xmlNodeChk = Nothing
    xmlNode = Nothing
    Return UupPriority
  End Function
End Module

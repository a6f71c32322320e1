Imports System.Xml
#Region "clsXML"
Class clsXML
	Public Enum DocInfoConst
		diVERSION
		diENCODING
		diSTANDALONE
	End Enum
	Public Enum OpenXMLDoc
		oxFile
		oxString
	End Enum
	
	Private xDoc As New XmlDocument ' XML¯ù¥ì¥Á°¡ ¥¼ÇØ¥Ç´Â ¾ÈÀü»çÙäðêìÀÌ¿ëÇÏùçîÀÏã¹ û¦ê»¥«¥ÒÀÌ¿ë.
	
	Default Public ReadOnly Property XMLDocumentInfo(ByVal diDesiredInfo As DocInfoConst) As Object
		Get
			Dim strInfo As String = ""
			'ûô¡âÛ»çÙäðê ºÐ£î£û¤Ë¥îâê¸é, ÇÑ»ÓÂü¤Ë¥îâêÀìÙî¨ªò´Ï´Ù.
			' XML¯ù¥ì¥Á  Çì´õÀÇ ú¬´ÉÛ¶ ¢º¾çò ÀúÀåÇÕ´Ï´Ù.
			Select Case diDesiredInfo
				Case clsXML.DocInfoConst.diVERSION : strInfo = "version"
				Case clsXML.DocInfoConst.diENCODING : strInfo = "encoding"
				Case clsXML.DocInfoConst.diSTANDALONE : strInfo = "standalone"
			End Select
			
			Dim docNode As XmlDeclaration
			'°Á ú¬´ÉÛ¶ é©¡¤
			' The declaration's version, encoding and standalone; "" when there is no declaration.
			docNode = TryCast(xDoc.FirstChild, XmlDeclaration)
			If docNode Is Nothing Then Return ""
			XMLDocumentInfo = CallByName(docNode, strInfo, CallType.Get)
			docNode = Nothing
		End Get
	End Property
	
	''' <summary>
	''' Each call replaces the document, so after a failed load the earlier content is gone and
	''' the document is empty.
	''' </summary>
	Public Function OpenXML(ByRef strSource As String, Optional ByRef oType As OpenXMLDoc = clsXML.OpenXMLDoc.oxFile) As Boolean
           ' XML¯ù¥ì¥Á ù«±Ô¤ÆÂÔÀ»Âü¤Ë×´Ïì. (¿áÁè±äð©¤»çÙäðê ¸ó·  ÀúÀåÇÑã¹Ù¢ ¸ÂÐäæù½±Ô¿Í¶¥Àù.)
           xDoc = New XmlDocument
           ' With no resolver, external DTDs and entities named in the input are not fetched
           ' during loading.
           xDoc.XmlResolver = Nothing
           Try
               Select Case oType
                   Case clsXML.OpenXMLDoc.oxFile
                       ' íÜÀü³ú»çÙäðêÇÑ×´Ïì.
                       xDoc.Load(strSource)
                   Case clsXML.OpenXMLDoc.oxString
                       ' ÀÔ·Â¨ªò å´´ÀìñåÀÛ·úÇÑã¹, °£å´»çÙäðêÇÕ´Ï´Ù.
                       xDoc.LoadXml(strSource)
               End Select
               ' XML¯ù¥ì¥ÁÀÇ DOMÆ®ûý°¡  ºÎäßÇì¼­ çôû«û¤ ±¸â±ÇÕ´Ï´Ù.
               OpenXML = True
           Catch ex As Exception
               ' Any load or parse error returns False instead of raising.
               OpenXML = False
           End Try
       End Function
	
       ' ÆÄ¸ÞÅÍ XPath ÄõçöÀÇ °á°¡û¤ Çì´ç µüøôÀÌ¸é ç­ÀÀùêÀÇ InnerText¨ªò ù½±ÔÇÑ×´Ïì
	Public Function ReadNode(ByRef strQuery As String) As String
		Dim xNode As XmlNode ' ç­ÀÀùêÀÇ ³ëµå.
		
		' Any error, including a query that matches nothing, jumps here and returns an empty
		' string.
		On Error GoTo ERROR_READNODE ' çý·¯âÛ¸® ¨©â±
		
           ' XML¯ù¥ì¥Á ûýû³þô¹-ù½µæç÷¾Ç´ ç­ÀÀùêï¿ ³ëµå¸£ â©Í¬ÇÑ×´Ïì.
		xNode = xDoc.DocumentElement.SelectSingleNode(strQuery)
		' ç­ÀÀùêÀÇ XMLû¤ á¶òÐûýñå ñåù½±ÔÇÕ´Ï´Ù.
		ReadNode = xNode.InnerText
		xNode = Nothing
		Exit Function
		
		' XML¯ù¥ì¥Á ûýû³þô¹-ù½µæç÷¾Ç´ ç­ÀÀùê Èæ¿ëç¤Îç¸é çý·¯âÛ¸®.. 
ERROR_READNODE: 
           ReadNode = "" ' çÑ¡´ç´, °ø¹é ñåù½±Ô.
           xNode = Nothing
       End Function
       ' ÆÄ¸ÞÅÍ XPath ÄõçöÀÇ °á°¡û¤ Çì´ç µüøôÀÌ¸é ç­ÀÀùêÀÇ OuterXml¨ªò ù½±ÔÇÑ×´Ïì
	Public Function ReadNodeXML(ByRef strQuery As String) As String
		Dim xNode As XmlNode
		' The query runs from the root element, so relative paths start below it.
		xNode = xDoc.DocumentElement.SelectSingleNode(strQuery)
		' As in ReadNode, a query that matches nothing returns "".
		If xNode Is Nothing Then Return ""
		' ç­ÀÀùêÀÇ ³ëµåó´¸£ XML çâø­û³û¤ Áúî³å´´¢ç¢ç âÛÇÕ´Ï´Ù.
           ReadNodeXML = xNode.OuterXml
		xNode = Nothing
	End Function
	
End Class 
#End Region

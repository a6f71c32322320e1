' Holds one XmlDocument that is replaced on every OpenXML call, whether loading from a file path
' or a string. The indexed property and both read functions query whichever document was loaded
' last, so they are meant to follow a successful OpenXML.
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
	
	Private xDoc As New XmlDocument
	
	''' <summary>
	''' As the Default property, an instance can be indexed directly, for example
	''' x(clsXML.DocInfoConst.diENCODING).
	''' </summary>
	Default Public ReadOnly Property XMLDocumentInfo(ByVal diDesiredInfo As DocInfoConst) As Object
		Get
			Dim strInfo As String = ""
			Select Case diDesiredInfo
				Case clsXML.DocInfoConst.diVERSION : strInfo = "version"
				Case clsXML.DocInfoConst.diENCODING : strInfo = "encoding"
				Case clsXML.DocInfoConst.diSTANDALONE : strInfo = "standalone"
			End Select
			
			Dim docNode As XmlDeclaration
			' The declaration's version, encoding and standalone; "" when there is no declaration.
			docNode = TryCast(xDoc.FirstChild, XmlDeclaration)
			If docNode Is Nothing Then Return ""
			' CallByName reads the declaration property named by strInfo at run time, so
			' diENCODING yields docNode.Encoding.
			XMLDocumentInfo = CallByName(docNode, strInfo, CallType.Get)
			docNode = Nothing
		End Get
	End Property
	
	Public Function OpenXML(ByRef strSource As String, Optional ByRef oType As OpenXMLDoc = clsXML.OpenXMLDoc.oxFile) As Boolean
           ' Because the new document is assigned before the Try, a failed load leaves an empty
           ' document rather than the previous one.
           xDoc = New XmlDocument
           ' With no resolver, external DTDs and entities are not fetched during loading.
           xDoc.XmlResolver = Nothing
           Try
               Select Case oType
                   Case clsXML.OpenXMLDoc.oxFile
                       xDoc.Load(strSource)
                   Case clsXML.OpenXMLDoc.oxString
                       xDoc.LoadXml(strSource)
               End Select
               OpenXML = True
           Catch ex As Exception
               OpenXML = False
           End Try
       End Function
	
	Public Function ReadNode(ByRef strQuery As String) As String
		Dim xNode As XmlNode
		
		' Any error, such as a query with no match or a document with no root element, jumps to
		' the label and returns "".
		On Error GoTo ERROR_READNODE
		
		xNode = xDoc.DocumentElement.SelectSingleNode(strQuery)
		ReadNode = xNode.InnerText
		xNode = Nothing
		Exit Function
		
ERROR_READNODE: 
           ReadNode = ""
           xNode = Nothing
       End Function
	Public Function ReadNodeXML(ByRef strQuery As String) As String
		Dim xNode As XmlNode
		xNode = xDoc.DocumentElement.SelectSingleNode(strQuery)
		' As in ReadNode, a query that matches nothing returns "".
		If xNode Is Nothing Then Return ""
           ReadNodeXML = xNode.OuterXml
		xNode = Nothing
	End Function
	
End Class 
#End Region

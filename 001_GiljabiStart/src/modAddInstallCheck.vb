Imports Microsoft.VisualBasic
Imports System.Security.Cryptography
Imports System.Management
Imports Microsoft.Win32

Module modAddInstallCheck
    '특정 팩키지에 추가로 설치되어야 할 제품 버젼 체크 하는 부분
    Public Function GetSpecialVersion(ByRef parId As String) As String
        On Error GoTo ComponentError

        Dim xmlDoc As New System.Xml.XmlDocument
        Dim vusn, vup_scope As String
        Dim xmlnode_ct As System.Xml.XmlNode
        Dim root As System.Xml.XmlElement

        GetSpecialVersion = ""
        xmlDoc.Load(DataPath_User & "up_down_tray.xml")
        root = xmlDoc.DocumentElement
        xmlnode_ct = xmlDoc.SelectSingleNode("//user_update [@up_listid='" & parId & "']")

        If xmlnode_ct Is Nothing Then
            Exit Function
        Else
            ' The attribute name is compared after LCase, so "UP_INSTALL_CHECK" also matches. Exit
            ' For stops at the first match, so a later attribute with the same name in another
            ' case is ignored.
            For i As Integer = 0 To xmlnode_ct.Attributes.Count - 1
                If LCase("up_install_check") = LCase(xmlnode_ct.Attributes(i).Name) Then
                    vup_scope = xmlnode_ct.Attributes(i).Value
                    Select Case UCase(vup_scope)
                        Case "SRS"
                            GetSpecialVersion = GetSRSVersion()
                        Case "WIDI"
                            GetSpecialVersion = GetWIDIVersion()
                    End Select
                    Exit For
                End If
            Next
        End If

        xmlDoc = Nothing
        root = Nothing
        xmlnode_ct = Nothing

        Exit Function

ComponentError:
        Exit Function
    End Function

    '리턴 1번째는 현재 설치 돤 SRS 버젼
    Public Function GetSRSVersion() As String
        On Error GoTo ComponentError

        Dim strKey, rsRegKey, rdRegKey, rdRegStr As String
        Dim rsValue() As String
        GetSRSVersion = ""
        '등록  되어 있어야 한다.
        rsRegKey = "SOFTWARE\SRS Labs\APO"
        rdRegKey = "ProductCode"

        rdRegStr = Trim(get_RegString(HKEY_LOCAL_MACHINE, rsRegKey, rdRegKey))
        If rdRegStr = "" Then
            ' If the APO key gives no product code, this fixed code is used, so the Uninstall
            ' lookup still runs.
            rdRegStr = "{2998191E-A35E-47E2-BE38-7702C731D722}"
        End If

        rsRegKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & rdRegStr
        rdRegKey = "DisplayVersion"

        rdRegStr = Trim(get_RegString(HKEY_LOCAL_MACHINE, rsRegKey, rdRegKey))
        If rdRegStr <> "" Then
            Return rdRegStr
        End If

        Exit Function

ComponentError:
        Return ""
    End Function

    '리턴 1번째는 현재 설치 되어 있는 WIDI 버젼
    Public Function GetWIDIVersion() As String
        On Error GoTo ComponentError
        Dim i As Integer
        Dim sProductCodeArr() As String = {"{728985C5-A04B-457C-9D62-15360F3EAF85}", "{4E4282C3-F66E-4852-837A-7675527178C2}", "{E1B934BB-6AFA-429F-98E4-76F9CBC72BF6}", "{7257132D-7F65-41E6-A90F-43BF6099461A}"}
        Dim rsRegKey, rsValue, rsRegStr As String

        GetWIDIVersion = ""

        For i = 0 To UBound(sProductCodeArr)
            rsRegKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & sProductCodeArr(i)
            rsValue = "DisplayVersion"
            rsRegStr = Trim(get_RegString(HKEY_LOCAL_MACHINE, rsRegKey, rsValue))
            If rsRegStr <> "" Then
                Return rsRegStr
            End If
        Next

        Exit Function

ComponentError:
        Return ""
    End Function

End Module

''' <summary>
''' Adds a filesrc attribute to each item in up_list_1.xml, naming where that item's setup file
''' comes from, then saves the file back in place. SetupFile_Source_Check drives the pass. Items
''' whose id starts with CD are looked up by name in one of three catalog XML files. All other items
''' go through Get_SetupFile_Src, which runs a download check and then a CD/HDD check, and reads the
''' shared Hdd_Path after the second. Items resolved to HDD or CD also get their download attribute
''' set to 1.
''' </summary>
Module modSetup_FileSrc
  Public Hdd_Path As String
  Public Sub SetupFile_Source_Check()
    Dim oXml As New System.Xml.XmlDocument
    oXml.Load(Inst_Path_V_User & "up_list_1.xml")
    Dim orootNode As System.Xml.XmlElement
    Dim onode As System.Xml.XmlNode
    Dim onodelist
    Dim stritem_id As String
    Dim strSrc As String
    Dim oAttr As System.Xml.XmlAttribute

    orootNode = oXml.DocumentElement
    onodelist = oXml.SelectNodes("//item")
    ' Each item needs id and download attributes; GetNamedItem returns Nothing for a missing one,
    ' and reading InnerText then throws, which ends the pass before the save.
    For Each onode In onodelist
      stritem_id = onode.Attributes.GetNamedItem("id").InnerText
      oAttr = oXml.CreateAttribute("filesrc")
      If UCase(Left(stritem_id, 2)) = UCase("CD") Then
        strSrc = Get_SetupFile_CDSrc(stritem_id)
      Else
        strSrc = Get_SetupFile_Src(stritem_id)
      End If
      oAttr.InnerText = strSrc
      If strSrc = "HDD" Or strSrc = "CD" Then
        onode.Attributes.GetNamedItem("download").InnerText = "1"
      End If
      ' SetNamedItem replaces an existing filesrc attribute, so running the pass again overwrites
      ' it rather than adding a second one.
      onode.Attributes.SetNamedItem(oAttr)
    Next
    oXml.Save(Inst_Path_V_User & "up_list_1.xml")
    System.Windows.Forms.Application.DoEvents()
    System.Threading.Thread.Sleep(100)

    oXml = Nothing
    orootNode = Nothing
    onodelist = Nothing
    onode = Nothing
  End Sub
  Function Get_SetupFile_CDSrc(ByRef parId As String) As String
    Dim strLocation As String
    Dim strTemp As String
    Dim strName As String
    Dim onodeS As System.Xml.XmlNodeList
    Dim onode As System.Xml.XmlNode
    Dim onodelist
    Dim orootNode As System.Xml.XmlElement
    Dim oselectsinglenode As System.Xml.XmlNode
    Dim oNewCdNode As System.Xml.XmlNode
    Dim oSetupSwNode As System.Xml.XmlNode
    Dim oXml As New System.Xml.XmlDocument
    Dim item_ids() As String

    ' Any failing statement below is skipped, so a malformed id, a missing node or a missing
    ' attribute does not raise; the function returns whatever strTemp holds at that point.
    On Error Resume Next
    onodelist = Nothing
    ' Ids are split on underscores: item_ids(1) D, S or W selects driver_g.xml, software.xml or
    ' w_update.xml, and item_ids(2) is compared against NAME. Example: CD_S_Foo loads software.xml
    ' and looks for a NAME of Foo, ignoring case.
    item_ids = Split(parId, "_")
    strTemp = ""
    orootNode = oXml.DocumentElement
    Select Case item_ids(1)
      Case "D"
        oXml.Load(modMain.Inst_Path_V_User & "driver_g.xml")
        onodelist = oXml.SelectNodes("//DRIVER_LIST")
      Case "S"
        oXml.Load(modMain.Inst_Path_V_User & "software.xml")
        onodelist = oXml.SelectNodes("//SOFTWARE_LIST")
      Case "W"
        oXml.Load(modMain.Inst_Path_V_User & "w_update.xml")
        onodelist = oXml.SelectNodes("//XPSUPP_LIST")
    End Select
    For Each onode In onodelist
      onodeS = onode.selectNodes(".//SETUP_SW")
      For Each oSetupSwNode In onodeS
        oNewCdNode = oSetupSwNode.ParentNode
        oselectsinglenode = oNewCdNode.SelectSingleNode(".//NAME")
        strName = oselectsinglenode.InnerText
        ' The first matching SETUP_SW parent wins. Its OS/SETUP LOCATION is upper-cased, HDD2 is
        ' reported as HDD, and any other location is returned as it is.
        If UCase(strName) = UCase(item_ids(2)) Then 'TEST 로 아이들이 있으면
          oselectsinglenode = oNewCdNode.SelectSingleNode(".//OS/SETUP")
          strLocation = UCase(oselectsinglenode.Attributes.GetNamedItem("LOCATION").InnerText)
          If UCase(strLocation) = UCase("HDD2") Then
            strTemp = "HDD"
          Else
            strTemp = strLocation
          End If
          GoTo Get_SetupFile_CDSrc_Exitwith
        End If
      Next
    Next
Get_SetupFile_CDSrc_Exitwith:
    oXml = Nothing
    orootNode = Nothing
    onodelist = Nothing
    onode = Nothing
    oNewCdNode = Nothing
    oselectsinglenode = Nothing
    oSetupSwNode = Nothing
    Get_SetupFile_CDSrc = strTemp
  End Function
  Public Function Get_SetupFile_Src(ByRef parId As String) As String
    ' Cleared for each item, so the Select below reads only the value present after this item's
    ' User_Cd_FileRun_Check call, never one left over from an earlier item.
    Hdd_Path = ""
    Get_SetupFile_Src = ""
    ' Order matters: a passing download check wins over the CD/HDD check, and NETWORK is the
    ' fallback when neither check passes.
    If Updatexml_Install_DownLoad_Check(parId) = True Then '//hdd hotkey copy path
      Get_SetupFile_Src = "HDD"
    ElseIf User_Cd_FileRun_Check(parId) = True Then '//cd/hdd hotkey copy path
      Select Case Hdd_Path
        Case "HDD" '//cd copy path
          Get_SetupFile_Src = "HDD"
        Case "CD" '//cd copy path
          ' CD is reported only when CHKCD finds both marker files; otherwise the item falls back
          ' to NETWORK.
          If CHKCD() Then
            Get_SetupFile_Src = "CD"
          Else
            Get_SetupFile_Src = "NETWORK"
          End If
        Case "NETWORK" '//cd copy path
          Get_SetupFile_Src = "NETWORK"
        Case Else
          Get_SetupFile_Src = ""
      End Select
    Else
      Get_SetupFile_Src = "NETWORK"
    End If
  End Function
  ''' <summary>
  ''' True only when both ZENVONOR.001 and setup\cdver.ini exist under User_Setup_Dir.
  ''' </summary>
  Function CHKCD() As Boolean
    CHKCD = False
    If g_Exist_File(User_Setup_Dir & "ZENVONOR.001") And g_Exist_File(User_Setup_Dir & "setup\cdver.ini") Then
      CHKCD = True
    End If
  End Function
End Module

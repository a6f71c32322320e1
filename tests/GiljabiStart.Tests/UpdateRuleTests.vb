Imports System.IO
Imports System.Xml.Linq
Imports Xunit
Imports GiljabiStart
Imports GiljabiStart.My

' The rules the update check rests on.
<Collection("install")>
Public Class UpdateRuleTests

    ''' <summary>
    ''' Folder under the shared install fixture where every test here reads and writes the update
    ''' xml files; the trailing slash lets file names be appended directly.
    ''' </summary>
    Private Shared ReadOnly VUser As String = InstallFixture.Folder & "/v_user/"

    ''' <summary>
    ''' xUnit builds a new instance for each fact, so the user type, the device list from driver.xml
    ''' and the model are reloaded into shared state before every test, including after a test has
    ''' changed driver.xml.
    ''' </summary>
    Public Sub New()
        modOS.User_Type = get_userinfo.Get_User_Type()
        getversion.Get_User_All_DVS_id()
        get_userinfo.Get_User_Giljabi_Model()
    End Sub

    ' A software entry of the catalogue, wanted here (the registry has Sample\App 1.0.0).
    Private Shared Function Entry(ByVal id As String, ByVal os As String, ByVal lang As String, ByVal model As String,
                                  ByVal comtype As String, Optional ByVal upClass As String = "UTILITY",
                                  Optional ByVal priority As String = "1") As XElement
        ' Each call gives a fresh element, so tests can change single attributes with
        ' SetAttributeValue before saving. up_typevds ends in the id, which is the key the
        ' language test passes to Check_Detect_Put_Temp. up_install_str asks for 2.0.0, which the
        ' install check answers with "0".
        Return <user_update up_listid=<%= id %> up_date="20100701" up_type="S" up_os=<%= os %> up_lang=<%= lang %>
                   up_model=<%= model %> up_comtype=<%= comtype %> up_model_sysid="0" up_typemodel="APP"
                   up_typevds=<%= "HKEY_LOCAL_MACHINE\SOFTWARE\Sample\" & id %> up_typever="2.0.0" up_typever_field="0"
                   up_patch="0" up_priority=<%= priority %> up_class=<%= upClass %> up_install_con="reg"
                   up_install_str="HKEY_LOCAL_MACHINE\SOFTWARE\Sample\App\Version,2.0.0" up_install_value=""
                   up_before_con="0" up_before_str="0" up_before_value="0"/>
    End Function

    ''' <summary>
    ''' Reads the named attribute of each matching child of the root in document order, so array
    ''' assertions also check order; an element without the attribute makes .Value fail on Nothing
    ''' rather than being skipped.
    ''' </summary>
    Private Shared Function Ids(ByVal file As String, ByVal element As String, ByVal attribute As String) As String()
        Return XDocument.Load(VUser & file).Root.Elements(element).Select(Function(e) e.Attribute(attribute).Value).ToArray()
    End Function

    <Fact>
    Public Sub VersionsCompareByNumberPerPart()
        ' Parts are compared as numbers: 10 beats 9 here, whereas a text comparison would put "10"
        ' before "9".
        Assert.Equal(1, _modFile.g_Check_VerString("10.0", "9.0"))
        ' The first three parts are equal and 1 is below 2057, giving -1.
        Assert.Equal(-1, _modFile.g_Check_VerString("8.15.10.1", "8.15.10.2057"))
        ' A missing trailing part counts as zero, so 1.2 and 1.2.0 are equal.
        Assert.Equal(0, _modFile.g_Check_VerString("1.2", "1.2.0"))
    End Sub

    ' Only entries for this OS, language, model (or ALL) and PC type reach up_down_tmp.xml.
    <Fact>
    Public Sub CatalogueFilteredToThisPc()
        ' Read against the expected result, the PC under test is XP, language 0009, model AB100
        ' and type D. OS_S_3 falls out for W7 only, LANG_S_4 for 0012, MODEL_S_5 for ZZ999 and
        ' TYPE_S_6 for N,T. OK_S_1 passes through its comma lists and ALL_S_2 through the ALL
        ' model.
        Dim temp As XElement = <root>
                                   <%= Entry("OK_S_1", "XP,W7", "0009", "AB100", "D,N") %>
                                   <%= Entry("ALL_S_2", "XP", "0009", "ALL", "D") %>
                                   <%= Entry("OS_S_3", "W7", "0009", "AB100", "D") %>
                                   <%= Entry("LANG_S_4", "XP", "0012", "AB100", "D") %>
                                   <%= Entry("MODEL_S_5", "XP", "0009", "ZZ999", "D") %>
                                   <%= Entry("TYPE_S_6", "XP", "0009", "AB100", "N,T") %>
                               </root>
        ' up_temp.xml is the input that Xml_Temp_To_DownFile filters into up_down_tmp.xml.
        temp.Save(VUser & "up_temp.xml")
        update.Xml_Temp_To_DownFile()
        ' The surviving entries keep their catalogue order.
        Assert.Equal({"OK_S_1", "ALL_S_2"}, Ids("up_down_tmp.xml", "user_update", "up_listid"))
    End Sub

    ' A product counts as installed by its registry version, registry key, a file, or a device.
    <Fact>
    Public Sub InstallStateRules()
        Dim app As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Sample\App"
        ' The "key\value,version" form compares the registry value with the given version. 1.0.0
        ' matches the installed 1.0.0, while 2.0.0 is newer than it and gives "0".
        Assert.Equal("1", update.Get_User_SWInstall_Status("X", "reg", app & "\Version,1.0.0", ""))
        Assert.Equal("0", update.Get_User_SWInstall_Status("X", "reg", app & "\Version,2.0.0", ""))
        ' Without a comma only the key's existence is checked; a subkey that is absent gives "0".
        Assert.Equal("1", update.Get_User_SWInstall_Status("X", "reg", app, ""))
        Assert.Equal("0", update.Get_User_SWInstall_Status("X", "reg", app & "\Missing", ""))
        ' For "file" the last argument is a folder variable and a relative name separated by a
        ' comma; only the found and not-found outcomes are asserted.
        Assert.Equal("1", update.Get_User_SWInstall_Status("X", "file", "find", "%windir%,\peltara.ini"))
        Assert.Equal("0", update.Get_User_SWInstall_Status("X", "file", "find", "%windir%,\missing.ini"))
        ' "DeviceType" matches against the device ids the constructor loaded from driver.xml, so
        ' this result changes if that list changes.
        Assert.Equal("1", update.Get_User_SWInstall_Status("X", "reg", "DeviceType", "PCI\VEN_8086&DEV_2A42"))
        Assert.Equal("0", update.Get_User_SWInstall_Status("X", "reg", "DeviceType", "PCI\VEN_1234&DEV_0001"))
        ' a file check of one windir-based field has no required value
        File.WriteAllText(InstallFixture.Folder & "/windows/CHECK.INI", "")
        ' Both the software and the driver forms are held to "0" for this case, so a change to one
        ' of the two checks must keep the other in step.
        Assert.Equal("0", modVerBigo.UP_Get_User_SWInstall_Status("X", "file", "date", "%windir%\check.ini"))
        Assert.Equal("0", modVerBigo.UP_Get_User_DRVInstall_Status("X", "", "file", "date", "%windir%\check.ini", "0"))
    End Sub

    ' The recheck of a set-up item compares registry versions part by number (Viewer is 3.1.0 here).
    <Fact>
    Public Sub RecheckComparesVersionsByNumber()
        ' Viewer holds 3.1.0 and the entry asks for 10.0.0. Numerically 3 is below 10, while as
        ' text "3.1.0" would sort after "10.0.0", so both asserted results rest on comparing part
        ' by number.
        Dim e As XElement = Entry("V_S_1", "XP", "0009", "AB100", "D")
        e.SetAttributeValue("up_install_str", "HKEY_LOCAL_MACHINE\SOFTWARE\Sample\Viewer\Version,10.0.0")
        Call (<root><%= e %></root>).Save(VUser & "up_down_tmp.xml")
        Assert.True(getversion.Get_Remove_SWRecheck("V_S_1", "re"))
        Assert.False(getversion.Get_Remove_SWRecheck("V_S_1", "del"))
    End Sub

    ' The device list as pnp.exe left it: none when it is missing, and no match for a device
    ' without DETECT.
    <Fact>
    Public Sub DeviceListIsTakenAsItIs()
        Dim list As String = VUser & "driver.xml"
        Try
            ' With driver.xml deleted, the reload finds no devices, so the device match that
            ' InstallStateRules expects to succeed now gives "0".
            File.Delete(list)
            getversion.Get_User_All_DVS_id()
            Assert.Equal("0", update.Get_User_SWInstall_Status("X", "reg", "DeviceType", "PCI\VEN_8086&DEV_2A42"))

            ' The first device's DETECT carries an extra REV part; the second has no DETECT at all
            ' and must not match any item.
            Call (<DEVICES>
                      <DEVICE><DETECT>PCI\VEN_8086&amp;DEV_2A42&amp;REV_07</DETECT><STATUS>0</STATUS></DEVICE>
                      <DEVICE><VER>1.0</VER><STATUS>0</STATUS></DEVICE>
                  </DEVICES>).Save(list)
            getversion.Get_User_All_DVS_id()
            ' The item's USB id is in neither device, so UP_ListFile_NotDetect_Item_Delete must
            ' remove it and leave the list empty.
            Call (<root><item id="X_D_1" detect="USB\VID_9999&amp;PID_9999" setup="0" runsetup="0"
                      exclude="0" download="0" downselect="0"/></root>).Save(VUser & "up_list_1.xml")
            getversion.UP_ListFile_NotDetect_Item_Delete()
            Assert.Empty(Ids("up_list_1.xml", "item", "id"))
        Finally
            ' Puts the fixture's device list back and reloads it, even when an assertion above
            ' failed. The file and the loaded ids are then what the other tests in the install
            ' collection expect.
            File.Copy(InstallFixture.Top & "/stubs/install/v_user/driver.xml", list, True)
            getversion.Get_User_All_DVS_id()
        End Try
    End Sub

    ' An "or" condition part without a file marker counts as met, as in an "and" condition.
    <Fact>
    Public Sub OrConditionWithoutFileMarkerIsMet()
        Dim e As XElement = Entry("C_S_1", "XP", "0009", "AB100", "D")
        ' Both attributes hold two "||"-separated parts, and the test expects the condition as a
        ' whole to be met.
        e.SetAttributeValue("up_before_con", "not||not")
        e.SetAttributeValue("up_before_str", "a||b")
        Call (<root><%= e %></root>).Save(VUser & "up_down_tmp.xml")
        Assert.True(update.Before_Status_Check("C_S_1"))
    End Sub

    ' A listed entry with up_devlang="1" is in the system's default language.
    <Fact>
    Public Sub DevLangEntryMatchesTheDefaultLanguage()
        ' The entry's language 0012 differs from the 0009 the filter test shows for this PC; only
        ' up_devlang="1" with the default language set to 0012 lets it match.
        Dim e As XElement = Entry("L_S_1", "XP", "0012", "AB100", "D")
        e.SetAttributeValue("up_devlang", "1")
        Call (<root><%= e %></root>).Save(VUser & "up_temp.xml")
        ' User_Def_Lang_ID is shared state, so its value is saved here and put back in Finally to
        ' keep it from leaking into other tests.
        Dim lang As String = modOS.User_Def_Lang_ID
        modOS.User_Def_Lang_ID = "0012"
        Try
            ' The lookup uses the entry's up_typevds key and the type "S".
            Assert.True(modSetup_PutTemp.Check_Detect_Put_Temp("HKEY_LOCAL_MACHINE\SOFTWARE\Sample\L_S_1", "S"))
        Finally
            modOS.User_Def_Lang_ID = lang
        End Try
    End Sub

    ' A local package without its OS/SETUP node is not recorded with the previous package's data.
    <Fact>
    Public Sub LocalPackageWithoutSetupIsNotRecorded()
        ' Turned into a driver entry ("D") whose up_typevds is the device id that both packages
        ' below list under DETECTS.
        Dim e As XElement = Entry("P_D_1", "XP", "0009", "AB100", "D")
        e.SetAttributeValue("up_type", "D")
        e.SetAttributeValue("up_typevds", "PCI\VEN_8086&DEV_2A42")
        e.SetAttributeValue("up_typever", "1.0")
        Call (<root><%= e %></root>).Save(VUser & "up_temp.xml")
        ' PKG1 has a full OS/SETUP node, while PKG2's OS has none. Only PKG1 may be added to
        ' up_temp.xml, under an id built from NAME, "_D_" and the package tag.
        Call (<DRIVER_LIST>
                  <PKG1><NAME>Pack One</NAME><DETECTS><DETECT>PCI\VEN_8086&amp;DEV_2A42</DETECT></DETECTS>
                      <OS><SETUP EXISTS="1" LOCATION="CD" FIND="0" SILENT="1" SILENT_PAR="/s" SILENT_UPPAR="">one\setup.exe</SETUP>
                          <VER>2.0</VER><SETUP_TYPE>1</SETUP_TYPE><INSTALL_SW CONDITION="reg">DriverVersion,2.0</INSTALL_SW>
                          <DEL_SW CONDITION="0">0</DEL_SW></OS><SETUP_SW>one</SETUP_SW></PKG1>
                  <PKG2><NAME>Pack Two</NAME><DETECTS><DETECT>PCI\VEN_8086&amp;DEV_2A42</DETECT></DETECTS>
                      <OS><VER>3.0</VER><INSTALL_SW CONDITION="reg">DriverVersion,3.0</INSTALL_SW>
                          <DEL_SW CONDITION="0">0</DEL_SW></OS><SETUP_SW>two</SETUP_SW></PKG2>
              </DRIVER_LIST>).Save(VUser & "driver_g.xml")
        Try
            modSetup_PutTemp.CD_Setup_Info_PutTemp()
        Finally
            ' Removed in Finally even when CD_Setup_Info_PutTemp throws, so no later test reads
            ' it.
            File.Delete(VUser & "driver_g.xml")
        End Try
        Dim listed As String() = Ids("up_temp.xml", "user_update", "up_listid")
        Assert.Contains("Pack One_D_PKG1", listed)
        Assert.DoesNotContain("Pack Two_D_PKG2", listed)
    End Sub

    ' pnp.exe that cannot be started does not stop the check.
    <Fact>
    Public Sub PnpToolThatCannotStartIsPassedOver()
        ' A text file under an .exe name cannot be started as a program. The fact has no
        ' assertion, so it passes when g_ShellWaitPnP returns without an exception.
        Dim pnp As String = InstallFixture.Folder & "/pnp.exe"
        File.WriteAllText(pnp, "not a program")
        Try
            _modProcess.g_ShellWaitPnP(pnp, ProcessWindowStyle.Normal)
        Finally
            File.Delete(pnp)
        End Try
    End Sub

    ' Classes the user excluded from alarms are listed with exclude="1".
    <Fact>
    Public Sub ExcludedClassIsMarked()
        ' The exclusion file sits in the per-user folder named by sUserName and is deleted in
        ' Finally, so other tests start without it.
        Dim excl As String = InstallFixture.Folder & "/user/" & modMain.sUserName & "/up_alarmexcl.xml"
        Call (<root>
                  <%= Entry("A_S_1", "XP", "0009", "AB100", "D", "UTILITY") %>
                  <%= Entry("B_S_2", "XP", "0009", "AB100", "D", "VIEWER") %>
              </root>).Save(VUser & "up_down_tmp.xml")
        ' "utility" in lower case still matches the UTILITY class, so the class comparison ignores
        ' case.
        Call (<root><item up_class="utility"/></root>).Save(excl)
        Try
            update.Downxml_Update_Check()
        Finally
            File.Delete(excl)
        End Try
        ' Items in up_list_1.xml follow the entry order: A_S_1 (UTILITY) is marked and B_S_2
        ' (VIEWER) is not.
        Assert.Equal({"1", "0"}, Ids("up_list_1.xml", "item", "exclude"))
    End Sub

    ' Pending: priority not "0", setup "0" and exclude "0", all three.
    <Fact>
    Public Sub PendingCountNeedsAllThreeConditions()
        ' Each of the last three entries breaks exactly one condition: P_S_2 has setup "1", P_S_3
        ' has exclude "1" and P_S_4 has priority "0". Only P_S_1 is left to count.
        Call (<root>
                  <%= Entry("P_S_1", "XP", "0009", "AB100", "D") %>
                  <%= Entry("P_S_2", "XP", "0009", "AB100", "D") %>
                  <%= Entry("P_S_3", "XP", "0009", "AB100", "D") %>
                  <%= Entry("P_S_4", "XP", "0009", "AB100", "D", priority:="0") %>
              </root>).Save(VUser & "up_down_tmp.xml")
        Call (<root>
                  <item id="P_S_1" setup="0" exclude="0"/>
                  <item id="P_S_2" setup="1" exclude="0"/>
                  <item id="P_S_3" setup="0" exclude="1"/>
                  <item id="P_S_4" setup="0" exclude="0"/>
              </root>).Save(VUser & "up_list_1.xml")
        ' Priority comes from up_down_tmp.xml and setup/exclude from up_list_1.xml, paired by id.
        Assert.Equal(1, MyProject.Forms.frmMain.Priority_List_Setting_Count())
    End Sub

    ' With the server out of reach nothing is prompted and the 24-hour timer is armed.
    <Fact>
    Public Sub OfflineRetriesLater()
        ' The site name is shared state, so it is saved here and restored in Finally; the local
        ' address makes the connection fail.
        Dim site As String = modMain.site_TmpName
        modMain.site_TmpName = "http://127.0.0.1:9"
        Try
            ' The timer is switched off first, so finding it on afterwards shows that Run_Again
            ' armed it.
            MyProject.Forms.frmMain.tmrTimeCheck.Enabled = False
            MyProject.Forms.frmMain.Run_Again()
        Finally
            modMain.site_TmpName = site
        End Try
        Assert.False(modMain.i_Connect)
        Assert.True(MyProject.Forms.frmMain.tmrTimeCheck.Enabled)
        Assert.False(MyProject.Forms.frmMSGShow.Visible)
        ' Switched off again so the 24-hour timer does not stay running into later tests.
        MyProject.Forms.frmMain.tmrTimeCheck.Enabled = False
    End Sub

End Class

Imports System.IO
Imports System.Xml.Linq
Imports Xunit
Imports GiljabiStart
Imports GiljabiStart.My

' The rules the update check rests on.
<Collection("install")>
Public Class UpdateRuleTests

    Private Shared ReadOnly VUser As String = InstallFixture.Folder & "/v_user/"

    Public Sub New()
        modOS.User_Type = get_userinfo.Get_User_Type()
        getversion.Get_User_All_DVS_id()
        get_userinfo.Get_User_Giljabi_Model()
    End Sub

    ' A software entry of the catalogue, wanted here (the registry has Sample\App 1.0.0).
    Private Shared Function Entry(ByVal id As String, ByVal os As String, ByVal lang As String, ByVal model As String,
                                  ByVal comtype As String, Optional ByVal upClass As String = "UTILITY",
                                  Optional ByVal priority As String = "1") As XElement
        Return <user_update up_listid=<%= id %> up_date="20100701" up_type="S" up_os=<%= os %> up_lang=<%= lang %>
                   up_model=<%= model %> up_comtype=<%= comtype %> up_model_sysid="0" up_typemodel="APP"
                   up_typevds=<%= "HKEY_LOCAL_MACHINE\SOFTWARE\Sample\" & id %> up_typever="2.0.0" up_typever_field="0"
                   up_patch="0" up_priority=<%= priority %> up_class=<%= upClass %> up_install_con="reg"
                   up_install_str="HKEY_LOCAL_MACHINE\SOFTWARE\Sample\App\Version,2.0.0" up_install_value=""
                   up_before_con="0" up_before_str="0" up_before_value="0"/>
    End Function

    Private Shared Function Ids(ByVal file As String, ByVal element As String, ByVal attribute As String) As String()
        Return XDocument.Load(VUser & file).Root.Elements(element).Select(Function(e) e.Attribute(attribute).Value).ToArray()
    End Function

    <Fact>
    Public Sub VersionsCompareByNumberPerPart()
        Assert.Equal(1, _modFile.g_Check_VerString("10.0", "9.0"))
        Assert.Equal(-1, _modFile.g_Check_VerString("8.15.10.1", "8.15.10.2057"))
        Assert.Equal(0, _modFile.g_Check_VerString("1.2", "1.2.0"))
    End Sub

    ' Only entries for this OS, language, model (or ALL) and PC type reach up_down_tmp.xml.
    <Fact>
    Public Sub CatalogueFilteredToThisPc()
        Dim temp As XElement = <root>
                                   <%= Entry("OK_S_1", "XP,W7", "0009", "AB100", "D,N") %>
                                   <%= Entry("ALL_S_2", "XP", "0009", "ALL", "D") %>
                                   <%= Entry("OS_S_3", "W7", "0009", "AB100", "D") %>
                                   <%= Entry("LANG_S_4", "XP", "0012", "AB100", "D") %>
                                   <%= Entry("MODEL_S_5", "XP", "0009", "ZZ999", "D") %>
                                   <%= Entry("TYPE_S_6", "XP", "0009", "AB100", "N,T") %>
                               </root>
        temp.Save(VUser & "up_temp.xml")
        update.Xml_Temp_To_DownFile()
        Assert.Equal({"OK_S_1", "ALL_S_2"}, Ids("up_down_tmp.xml", "user_update", "up_listid"))
    End Sub

    ' A product counts as installed by its registry version, registry key, a file, or a device.
    <Fact>
    Public Sub InstallStateRules()
        Dim app As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Sample\App"
        Assert.Equal("1", update.Get_User_SWInstall_Status("X", "reg", app & "\Version,1.0.0", ""))
        Assert.Equal("0", update.Get_User_SWInstall_Status("X", "reg", app & "\Version,2.0.0", ""))
        Assert.Equal("1", update.Get_User_SWInstall_Status("X", "reg", app, ""))
        Assert.Equal("0", update.Get_User_SWInstall_Status("X", "reg", app & "\Missing", ""))
        Assert.Equal("1", update.Get_User_SWInstall_Status("X", "file", "find", "%windir%,\peltara.ini"))
        Assert.Equal("0", update.Get_User_SWInstall_Status("X", "file", "find", "%windir%,\missing.ini"))
        Assert.Equal("1", update.Get_User_SWInstall_Status("X", "reg", "DeviceType", "PCI\VEN_8086&DEV_2A42"))
        Assert.Equal("0", update.Get_User_SWInstall_Status("X", "reg", "DeviceType", "PCI\VEN_1234&DEV_0001"))
    End Sub

    ' Classes the user excluded from alarms are listed with exclude="1".
    <Fact>
    Public Sub ExcludedClassIsMarked()
        Dim excl As String = InstallFixture.Folder & "/user/" & modMain.sUserName & "/up_alarmexcl.xml"
        Call (<root>
                  <%= Entry("A_S_1", "XP", "0009", "AB100", "D", "UTILITY") %>
                  <%= Entry("B_S_2", "XP", "0009", "AB100", "D", "VIEWER") %>
              </root>).Save(VUser & "up_down_tmp.xml")
        Call (<root><item up_class="utility"/></root>).Save(excl)
        Try
            update.Downxml_Update_Check()
        Finally
            File.Delete(excl)
        End Try
        Assert.Equal({"1", "0"}, Ids("up_list_1.xml", "item", "exclude"))
    End Sub

    ' Pending: priority not "0", setup "0" and exclude "0", all three.
    <Fact>
    Public Sub PendingCountNeedsAllThreeConditions()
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
        Assert.Equal(1, MyProject.Forms.frmMain.Priority_List_Setting_Count())
    End Sub

    ' With the server out of reach nothing is prompted and the 24-hour timer is armed.
    <Fact>
    Public Sub OfflineRetriesLater()
        Dim site As String = modMain.site_TmpName
        modMain.site_TmpName = "http://127.0.0.1:9"
        Try
            MyProject.Forms.frmMain.tmrTimeCheck.Enabled = False
            MyProject.Forms.frmMain.Run_Again()
        Finally
            modMain.site_TmpName = site
        End Try
        Assert.False(modMain.i_Connect)
        Assert.True(MyProject.Forms.frmMain.tmrTimeCheck.Enabled)
        Assert.False(MyProject.Forms.frmMSGShow.Visible)
        MyProject.Forms.frmMain.tmrTimeCheck.Enabled = False
    End Sub

End Class

Imports System.Xml.Linq
Imports Xunit
Imports GiljabiStart
Imports GiljabiStart.My

<Collection("install")>
Public Class UpdateCheckTests

    ''' <summary>
    ''' Folder of the list XML that the update check writes and these tests read back.
    ''' </summary>
    Private Shared ReadOnly VUser As String = InstallFixture.Folder & "/v_user/"

    ''' <summary>
    ''' Returns the setup attribute of the single item with that id; Single throws if there is none
    ''' or more than one, which fails the test.
    ''' </summary>
    Private Shared Function Setup(ByVal list As XDocument, ByVal id As String) As String
        Return list.Root.Elements("item").Single(Function(i) i.@id = id).@setup
    End Function

    ' The job: Run_Again against the server stand-in lists the driver and the software that are
    ' older here, counts them and, for option 1, shows the "updates ready" popup.
    <Fact>
    Public Sub UpdateCheckListsWhatIsOlderHereAndPrompts()
        modFunc.g_Set_Ini_User("userinfo", "opt", "1")
        MyProject.Forms.frmMain.Run_Again()

        Dim list As XDocument = XDocument.Load(VUser & "up_list_1.xml")
        ' The test expects "0" on the two items that are older here and "1" on VIEW_S_2, with no
        ' AUD_D_2 item at all.
        Assert.Equal("0", Setup(list, "VGA_D_1"))
        Assert.Equal("0", Setup(list, "APP_S_1"))
        Assert.Equal("1", Setup(list, "VIEW_S_2"))
        Assert.DoesNotContain(list.Root.Elements("item"), Function(i) i.@id = "AUD_D_2")
        Assert.Equal("PCI\VEN_8086&DEV_2A42", list.Root.Elements("item").First().@detect)
        Assert.Equal(2, MyProject.Forms.frmMain.Priority_List_Setting_Count())

        Dim popup As frmMSGShow = MyProject.Forms.frmMSGShow
        Assert.True(popup.Visible)
        Assert.Equal("Updates available", popup.Label2.Text)
        Assert.Equal("New updates are ready. Click here to see the list.", popup.lbl_Msg.Text)
        popup.ImgExit_Click(popup.ImgExit, EventArgs.Empty)
    End Sub

    ' The check at start goes on past a list item it cannot read.
    <Fact>
    Public Sub StartCheckGoesOnPastABadListItem()
        modFunc.g_Set_Ini_User("userinfo", "opt", "1")
        ' An item with no attributes replaces the whole list, so the start check meets an item it
        ' cannot read.
        Call (<root><item/></root>).Save(VUser & "up_list_1.xml")
        Dim frm As frmMain = MyProject.Forms.frmMain
        frm.Timer_FStart.Enabled = True
        ' The loop pumps messages for as long as the timer stays enabled, with no time limit.
        Do While frm.Timer_FStart.Enabled
            Application.DoEvents()
        Loop
        ' The list is rebuilt with VGA_D_1 as its first item, which shows the check went on past
        ' the bad item.
        Assert.Equal("VGA_D_1", XDocument.Load(VUser & "up_list_1.xml").Root.Element("item").@id)
        MyProject.Forms.frmMSGShow.ImgExit_Click(MyProject.Forms.frmMSGShow.ImgExit, EventArgs.Empty)
        ' The time-check timer is stopped so it does not keep firing into later tests.
        frm.tmrTimeCheck.Enabled = False
    End Sub

End Class

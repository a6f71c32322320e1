Imports System.IO
Imports System.Xml.Linq
Imports Xunit
Imports GiljabiStart
Imports GiljabiStart.My

' Downloading the pending updates (files go to <root>lg_swupdate\update\<id>\).
<Collection("install")>
Public Class DownloadTests

    Private Shared ReadOnly Target As String = "/lg_swupdate/update/"
    Private Shared ReadOnly Server As String = InstallFixture.Top & "/stubs/server/www/drvdata/"
    Private Shared ReadOnly List As String = InstallFixture.Folder & "/v_user/up_list_1.xml"
    Private Shared ReadOnly DownIni As String = Target & "down.ini"

    ' The list of pending items as the update check leaves it, and nothing downloaded yet.
    Public Sub New()
        modOS.User_Type = get_userinfo.Get_User_Type()
        getversion.Get_User_All_DVS_id()
        get_userinfo.Get_User_Giljabi_Model()
        update.Get_Update_Info()
        modVerBigo.Set_VerBigo_UpdateCheck()
        modSetup_FileSrc.SetupFile_Source_Check()
        mod_List_Del.User_Up_List_Delete()
        For Each id As String In {"VGA_D_1", "APP_S_1"}
            If Directory.Exists(Target & id) Then Directory.Delete(Target & id, True)
        Next
        Directory.CreateDirectory(Target)
        modFunc.g_Set_Ini("command", "cmd", "", DownIni)
    End Sub

    Private Shared Function Downloaded() As String()
        Return XDocument.Load(List).Root.Elements("item").Where(Function(i) i.@download = "1").Select(Function(i) i.@id).ToArray()
    End Function

    Private Shared Sub AssertArrived(ByVal file As String, ByVal serverFile As String)
        Assert.Equal(IO.File.ReadAllBytes(Server & serverFile), IO.File.ReadAllBytes(Target & file))
    End Sub

    Private Shared Function PopupTitle() As String
        Dim until As Date = Date.Now.AddSeconds(10)
        Do Until MyProject.Forms.frmMSGShow.Visible Or Date.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Dim popup As frmMSGShow = MyProject.Forms.frmMSGShow
        PopupTitle = popup.Label2.Text
        popup.ImgExit_Click(popup.ImgExit, EventArgs.Empty)
    End Function

    ' The job with option 3: both files arrive whole, are marked downloaded, and the scheduled
    ' prompt comes once the optdate day and hour have come.
    <Fact>
    Public Sub DownloadsPendingItemsThenSchedulesThePrompt()
        modFunc.g_Set_Ini_User("userinfo", "opt", "3")
        modFunc.g_Set_Ini_User("userinfo", "optdate", "0,0")
        modFileDown.File_Download_Check("3")
        AssertArrived("VGA_D_1/vga_setup.exe", "driver/vga/vga_setup.exe")
        AssertArrived("APP_S_1/app_setup.exe", "software/app/app_setup.exe")
        Assert.Equal({"VGA_D_1", "APP_S_1"}, Downloaded())
        Assert.True(MyProject.Forms.frmMain.Timer3.Enabled)
        Assert.Equal("Scheduled install", PopupTitle())
        Assert.False(MyProject.Forms.frmMain.Timer3.Enabled)
    End Sub

    ' Option 2 prompts to install as soon as the files are in.
    <Fact>
    Public Sub OptionTwoPromptsWhenDone()
        modFileDown.File_Download_Check("2")
        Assert.Equal("Download complete", PopupTitle())
    End Sub

    ' A partly downloaded file is completed from where it stopped, not fetched anew.
    <Fact>
    Public Sub PartialFileIsResumed()
        Directory.CreateDirectory(Target & "VGA_D_1")
        IO.File.WriteAllBytes(Target & "VGA_D_1/vga_setup.exe", Enumerable.Repeat(CByte(AscW("X")), 5000).ToArray())
        modFileDown.File_Download_Check("3")
        MyProject.Forms.frmMain.Timer3.Enabled = False
        Dim got As Byte() = IO.File.ReadAllBytes(Target & "VGA_D_1/vga_setup.exe")
        Dim whole As Byte() = IO.File.ReadAllBytes(Server & "driver/vga/vga_setup.exe")
        Assert.Equal(whole.Length, got.Length)
        Assert.All(got.Take(5000), Sub(b) Assert.Equal(CByte(AscW("X")), b))
        Assert.Equal(whole.Skip(5000), got.Skip(5000))
    End Sub

    ' Only selected items are fetched; a file that comes in one read is complete too.
    <Fact>
    Public Sub UnselectedItemIsLeftAndASmallFileArrives()
        Dim doc As XDocument = XDocument.Load(List)
        doc.Root.Elements("item").Single(Function(i) i.@id = "VGA_D_1").@downselect = "0"
        doc.Save(List)
        modFileDown.File_Download_Check("3")
        MyProject.Forms.frmMain.Timer3.Enabled = False
        Assert.False(Directory.Exists(Target & "VGA_D_1"))
        AssertArrived("APP_S_1/app_setup.exe", "software/app/app_setup.exe")
        Assert.Equal({"APP_S_1"}, Downloaded())
    End Sub

    ' An item on CD is not fetched, and is not marked downloaded after the one before it was.
    <Fact>
    Public Sub CdItemIsNotMarkedDownloaded()
        Dim doc As XDocument = XDocument.Load(List)
        doc.Root.Elements("item").Single(Function(i) i.@id = "APP_S_1").@filesrc = "CD"
        doc.Save(List)
        modFileDown.File_Download_Check("3")
        MyProject.Forms.frmMain.Timer3.Enabled = False
        Assert.Equal({"VGA_D_1"}, Downloaded())
    End Sub

    ' A file the server does not have fails the download and leaves a partial file as it is.
    <Fact>
    Public Sub MissingServerFileFails()
        Dim missing As String = modMain.site_TmpName & "/drvdata/missing.exe"
        Assert.False(modDownloading.DownLoad_HTTP(missing, Target & "missing.exe"))
        IO.File.WriteAllText(Target & "part.exe", "part")
        Assert.ThrowsAny(Of Exception)(Sub() modDownloading.Download(missing, Target & "part.exe"))
        Assert.Equal("part", IO.File.ReadAllText(Target & "part.exe"))
    End Sub

    ' down.ini [command] cmd=cancel stops the transfer: nothing is marked downloaded.
    <Fact>
    Public Sub CancelCommandStopsTheTransfer()
        modFunc.g_Set_Ini("command", "cmd", "cancel", DownIni)
        Try
            modFileDown.File_Download_Check("3")
        Finally
            modFunc.g_Set_Ini("command", "cmd", "", DownIni)
        End Try
        Assert.True(New FileInfo(Target & "VGA_D_1/vga_setup.exe").Length < 20000)
        Assert.Empty(Downloaded())
    End Sub

End Class

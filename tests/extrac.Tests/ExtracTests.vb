Imports System.IO
Imports Xunit

Public Class ExtracTests

    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "data.xml"), "<root><item id=""1""/></root>")
        Dim gcab As New ProcessStartInfo("gcab", "-c data_1.cab data.xml") With {.WorkingDirectory = dir, .UseShellExecute = False}
        Process.Start(gcab).WaitForExit()
        File.Delete(Path.Combine(dir, "data.xml"))
        File.WriteAllText(Path.Combine(dir, "new.xml"), "old")
    End Sub

    Private Sub RunExtrac(ByVal args As String)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "extrac.exe")
        Using p As Process = Process.Start(exe, """" & args & """")
            p.WaitForExit()
        End Using
    End Sub

    ' The job: the cab's xml replaces the target and the cab is removed.
    <Fact>
    Public Sub UnpacksRenamesAndDeletesCab()
        RunExtrac(dir & ",data_1.cab,new.xml")
        Assert.Equal("<root><item id=""1""/></root>", File.ReadAllText(Path.Combine(dir, "new.xml")))
        Assert.False(File.Exists(Path.Combine(dir, "data_1.cab")))
        Assert.False(File.Exists(Path.Combine(dir, "data.xml")))
    End Sub

    <Fact>
    Public Sub WithoutCommaTouchesNothing()
        RunExtrac(dir & "/data_1.cab")
        Assert.True(File.Exists(Path.Combine(dir, "data_1.cab")))
        Assert.Equal("old", File.ReadAllText(Path.Combine(dir, "new.xml")))
    End Sub

End Class

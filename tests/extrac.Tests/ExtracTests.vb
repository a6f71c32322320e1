Imports System.IO
Imports Xunit

Public Class ExtracTests

    ''' <summary>
    ''' xUnit makes a new instance per fact, so each test gets its own random folder from the
    ''' constructor.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "data.xml"), "<root><item id=""1""/></root>")
        ' gcab packs data.xml into data_1.cab, and data.xml is then deleted, so only unpacking the
        ' cab can bring its content back. new.xml holds "old" for the replacement to overwrite.
        Dim gcab As New ProcessStartInfo("gcab", "-c data_1.cab data.xml") With {.WorkingDirectory = dir, .UseShellExecute = False}
        Process.Start(gcab).WaitForExit()
        File.Delete(Path.Combine(dir, "data.xml"))
        File.WriteAllText(Path.Combine(dir, "new.xml"), "old")
    End Sub

    Private Function RunExtrac(ByVal args As String) As Integer
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "extrac.exe")
        ' The quotes keep the whole "folder,cab,target" string as one argument; the exit code is
        ' returned for the failure test.
        Using p As Process = Process.Start(exe, """" & args & """")
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    ' The job: the cab's xml replaces the target and the cab is removed.
    <Fact>
    Public Sub UnpacksRenamesAndDeletesCab()
        ' Folder, cab name and target file, separated by commas.
        RunExtrac(dir & ",data_1.cab,new.xml")
        Assert.Equal("<root><item id=""1""/></root>", File.ReadAllText(Path.Combine(dir, "new.xml")))
        Assert.False(File.Exists(Path.Combine(dir, "data_1.cab")))
        Assert.False(File.Exists(Path.Combine(dir, "data.xml")))
    End Sub

    ' A cab that cannot be unpacked is kept and the failure is reported.
    <Fact>
    Public Sub FailedUnpackKeepsCab()
        File.WriteAllText(Path.Combine(dir, "bad_1.cab"), "not a cab")
        ' Exit code 1 reports the failure.
        Assert.Equal(1, RunExtrac(dir & ",bad_1.cab,new.xml"))
        Assert.True(File.Exists(Path.Combine(dir, "bad_1.cab")))
    End Sub

    <Fact>
    Public Sub WithoutCommaTouchesNothing()
        ' With no comma the argument is a single path; the cab stays and new.xml keeps "old".
        RunExtrac(dir & "/data_1.cab")
        Assert.True(File.Exists(Path.Combine(dir, "data_1.cab")))
        Assert.Equal("old", File.ReadAllText(Path.Combine(dir, "new.xml")))
    End Sub

End Class

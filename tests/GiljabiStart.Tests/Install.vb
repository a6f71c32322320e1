Imports System.IO
Imports Xunit
Imports GiljabiStart

' The test output folder laid out as an install folder (stubs/install.sh), the update server
' stand-in at its port, then the program's start-up (modMain.Main) as it runs before frmMain.
Public Class InstallFixture
    Public Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
    Public Shared ReadOnly Top As String = Path.GetFullPath(Path.Combine(Folder, "../../../../.."))

    Public Sub New()
        Environment.SetEnvironmentVariable("windir", Folder & "/windows")
        Run("bash", Top & "/stubs/install.sh " & Folder)
        modMain.Main()
    End Sub

    Public Shared Sub Run(ByVal file As String, ByVal args As String)
        Dim start As New ProcessStartInfo(file, args) With {.UseShellExecute = False}
        Using p As Process = Process.Start(start)
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(file & " " & args & " failed")
        End Using
    End Sub
End Class

<CollectionDefinition("install")>
Public Class InstallCollection
    Implements ICollectionFixture(Of InstallFixture)
End Class

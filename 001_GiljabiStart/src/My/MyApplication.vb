' Runs the program's Main routine as soon as the application framework raises its Startup event.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Global.GiljabiStart.modMain.Main()
        End Sub

    End Class

End Namespace

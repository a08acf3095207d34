' Handles the application's Startup event so DPI awareness is set before any form is created.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Global.Main.GlobalModule.GlobalModule.SetDPIAwareness()
        End Sub

    End Class

End Namespace

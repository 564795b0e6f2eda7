Namespace My

    Partial Friend Class MyApplication

        ' Loads the saved database choice before the main form reads it in frmMain_Load.
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Global.DBSelector.Main.GetConfigSettings()
        End Sub

    End Class

End Namespace

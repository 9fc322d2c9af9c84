''' <summary>Loads the module's settings from the database when the application starts.</summary>
Public Class GlobalApplication
    Inherits HttpApplication

    Protected Sub Application_Start(sender As Object, e As EventArgs)
        iInvMgmt.InitApp()
        iInvMgmt.InitModule()
    End Sub
End Class

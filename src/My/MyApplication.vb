' Handles application lifecycle events. Startup fixes the culture, picks console mode from the
' argument count, builds AppLoader and in console mode runs a BatchRun. Unhandled exceptions close
' the splash through the loader and are logged.
Namespace My
    Partial Friend Class MyApplication
        Friend appLoader As AppLoader
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Fixing en-US on the startup thread makes number and date formatting there
            ' independent of the machine locale.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

            ' CommandLineArgs excludes the executable name, so two arguments give console mode and
            ' a single argument does not.
            VARS.IsConsoleApp = My.Application.CommandLineArgs.Count >= 2

            Dim batch As BatchRun = Nothing

            ' The batch is built before AppLoader. It stays Nothing outside console mode, which
            ' makes both later checks skip.
            If VARS.IsConsoleApp Then batch = New BatchRun()

            appLoader = New AppLoader
            ' The batch runs only after AppLoader has been constructed. Its workers finish in the main
            ' window's message loop, as they do when the window is shown.
            If batch IsNot Nothing Then Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
            If batch IsNot Nothing Then batch.Run()
        End Sub

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown

        End Sub

        Private Sub MyApplication_UnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            ' The loader is still Nothing if the exception happens before its assignment, for
            ' example inside the BatchRun constructor.
            If appLoader IsNot Nothing Then
                appLoader.CloseSpash()
            End If
			Call ERROR_LOGGER.LOG(e.Exception, "General load error C")
        End Sub

        Private Sub MyApplication_StartupNextInstance(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
        End Sub

    End Class
End Namespace

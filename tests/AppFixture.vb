''' <summary>
''' Starts the program once for all tests, as its console start does: the shipped baseline is
''' unpacked into a new working folder and loaded, without the splash screen.
''' </summary>
Public Class AppFixture
    Public Sub New()
        VARS.IsConsoleApp = True
        ' The test host is not beside the program's files, the test assembly is.
        VARS.STARTUP_PATH = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        Workers.Messages.Clear()
        Dim loader As New AppLoader()
    End Sub
End Class

<CollectionDefinition("app")>
Public Class AppCollection
    Implements ICollectionFixture(Of AppFixture)
End Class

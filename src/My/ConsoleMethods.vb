Namespace My
    ''' <summary>
    ''' The console of the batch mode. Where the system has no Windows console the process keeps
    ''' the terminal it was started from.
    ''' </summary>
    Friend Module ConsoleMethods
        <Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="AllocConsole")> Private Function AllocConsole_() As Boolean
        End Function
        Private Delegate Function HandlerRoutine(ctrlType As Integer) As Boolean
        <Runtime.InteropServices.DllImport("kernel32.dll")> Private Function SetConsoleCtrlHandler(handler As HandlerRoutine, add As Boolean) As Boolean
        End Function
        Private closing_handler As HandlerRoutine

        Friend Sub AllocConsole()
            Try
                AllocConsole_()
            Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            End Try
        End Sub

        ''' <summary>
        ''' Closing the console ends the program.
        ''' </summary>
        Friend Sub SetClosingHandler()
            closing_handler = Function(ctrlType)
                                  Environment.Exit(1)
                                  Return True
                              End Function
            Try
                SetConsoleCtrlHandler(closing_handler, True)
            Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                AddHandler Console.CancelKeyPress, Sub() Environment.Exit(1)
            End Try
        End Sub

        ''' <summary>
        ''' True when the output goes to a console window that can be cleared and positioned.
        ''' </summary>
        Friend Function GetConsoleAccess() As Boolean
            Try
                Return Not Console.IsOutputRedirected AndAlso Console.WindowWidth > 0
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Module
End Namespace

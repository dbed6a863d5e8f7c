Namespace My
    ''' <summary>
    ''' The console of the batch mode (Win32 console of kernel32). Where the system has none, the
    ''' process writes to the terminal it was started from and the calls do nothing.
    ''' </summary>
    Friend Module ConsoleMethods
        <Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="AllocConsole")> Private Function AllocConsole_() As Boolean
        End Function
        <Runtime.InteropServices.DllImport("kernel32.dll")> Private Function GetConsoleWindow() As IntPtr
        End Function
        Private Delegate Function HandlerRoutine(ctrlType As Integer) As Boolean
        <Runtime.InteropServices.DllImport("kernel32.dll")> Private Function SetConsoleCtrlHandler(handler As HandlerRoutine, add As Boolean) As Boolean
        End Function
        ' Kept in a field so the delegate lives as long as the process.
        Private closing_handler As HandlerRoutine

        Friend Sub AllocConsole()
            Try
                AllocConsole_()
            Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            End Try
        End Sub

        ''' <summary>
        ''' Closing the console window ends the program (a terminal does so by itself).
        ''' </summary>
        Friend Sub SetClosingHandler()
            closing_handler = Function(ctrlType)
                                  Environment.Exit(1)
                                  Return True
                              End Function
            Try
                SetConsoleCtrlHandler(closing_handler, True)
            Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            End Try
        End Sub

        ''' <summary>
        ''' True when the output goes to a Win32 console window, which the program clears and whose
        ''' cursor and colours the progress bar sets through kernel32.
        ''' </summary>
        Friend Function GetConsoleAccess() As Boolean
            Try
                Return Not Console.IsOutputRedirected AndAlso GetConsoleWindow() <> IntPtr.Zero
            Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                Return False
            End Try
        End Function
    End Module
End Namespace

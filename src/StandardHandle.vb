''' <summary>
''' Values match the Win32 GetStdHandle codes for standard input, output and error.
''' </summary>
Friend Enum StandardHandle As Integer
    Input = -10
    Output = -11
    Errors = -12
End Enum

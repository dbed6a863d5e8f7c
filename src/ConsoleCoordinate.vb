' Two sequential Shorts, x then y, laid out to pass by value to the console cursor call.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Sequential)>
Friend Structure ConsoleCoordinate
    Private _x As Short
    Private _y As Short

    Public Sub New(x As Short, y As Short)
        _x = x
        _y = y
    End Sub

End Structure

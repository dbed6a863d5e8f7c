' Draws a fixed-width text progress bar at a set console position through Win32 console calls. The
' constructor stores the handle, range, width and position; ShowProgressInPercent turns a value
' into a percentage, and ShowProgress redraws the whole bar in place, colouring the completed
' share of characters differently from the rest.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Runtime.InteropServices

Friend Class ConsoleProgressBar

    ''' <summary>
    ''' The cursor call receives ConsoleCoordinate by value, which is why that structure has
    ''' sequential layout.
    ''' </summary>
    <DllImport("kernel32.dll")>
    Friend Shared Function GetStdHandle(intHandleType As Integer) As IntPtr

    End Function

    <DllImport("kernel32.dll")>
    Friend Shared Function SetConsoleTextAttribute(handle As IntPtr, wAttributes As Integer) As Boolean

    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Friend Shared Function SetConsoleCursorPosition(handle As IntPtr, inCoordCharacterAttributes As ConsoleCoordinate) As Boolean
    End Function

    ''' <summary>
    ''' Stays False until the bar has been drawn once.
    ''' </summary>
    Public has_writern As Boolean

    Private minimumValue As Single = 0
    Private maximumValue As Single = 0
    Private handle As IntPtr

    Private consoleCoordinate As ConsoleCoordinate
    Private progressBarSize As Integer = 100

    ''' <summary>
    ''' The handle is resolved once here and reused for every redraw.
    ''' </summary>
    Friend Sub New(handle As StandardHandle, minimumValue As Integer, maximumValue As Integer, progressBarSize As Integer, consoleCoordinate As ConsoleCoordinate)
        Me.handle = GetStdHandle(handle)
        Me.progressBarSize = progressBarSize
        Me.minimumValue = minimumValue
        Me.maximumValue = maximumValue
        Me.consoleCoordinate = consoleCoordinate
        Me.has_writern = False
    End Sub

    ''' <summary>
    ''' The percentage is passed both as the displayed number and as the fill amount.
    ''' </summary>
    Friend Sub ShowProgressInPercent(currentValue As Integer)
        Dim percentComplete As Integer = 0

        If maximumValue > minimumValue Then
            ' A maximum not above the minimum leaves the bar at 0%. For example, 3 of 0 to 12 gives 25.
            percentComplete = CInt((currentValue - minimumValue) / (maximumValue - minimumValue) * 100)
        End If

        ShowProgress(percentComplete, percentComplete, "%", "100")

        Me.has_writern = True
    End Sub

    Private Sub ShowProgress(currentValue As Integer, percentComplete As Integer, unitIndicator As String, maxDisplayValue As String)
        ' At 57% of a 50-character bar, the first 28 characters get the completed colour.
        Dim characterDisplayCompleted As Integer = percentComplete * progressBarSize \ 100

        ' With value 57 and maximum text "100" the text is " 57% / 100%", 11 characters; on a
        ' 50-character bar the left padding is 25 - CInt(5.5) = 19, then PadRight fills to 50.
        Dim text As String = CStr(CStr(currentValue.ToString.PadLeft(maxDisplayValue.Length, " "c) + unitIndicator + " / ") + maxDisplayValue) + unitIndicator

        ' // Calculate padding to be inserted.
        Dim padding As Integer = CInt(progressBarSize / 2 - CInt(text.Length / 2))

        ' // Add padding around text, to padd according to progressbar length.
        text = text.PadLeft(padding + text.Length, " "c)
        text = text.PadRight(progressBarSize, " "c)

        ' Values past the maximum, or a bar narrower than its text, would otherwise split past the
        ' end of the string.
        If characterDisplayCompleted > text.Length Then
            characterDisplayCompleted = text.Length
        End If

        Dim firstHalfText As String = text.Substring(0, characterDisplayCompleted)
        Dim lastHalfText As String = text.Substring(firstHalfText.Length, text.Length - firstHalfText.Length)

        ' // Reset position.
        SetConsoleCursorPosition(Me.handle, Me.consoleCoordinate)

        ' The completed part and the remainder are written with two different text attributes.
        SetConsoleTextAttribute(Me.handle, 31)
        Console.Write(firstHalfText)

        SetConsoleTextAttribute(Me.handle, 127)
        Console.Write(lastHalfText)

        Console.ResetColor() ' // Reset color.
    End Sub
End Class

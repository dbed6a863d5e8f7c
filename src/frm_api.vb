' Declares Win32 functions for drawing per-pixel-alpha layered windows, and a helper that runs a
' splash form on its own message loop. SplashHandler.Load blocks in Application.Run until the
' splash closes, so the caller can only go on if Load runs on another thread. Other threads can
' then call SetText and CloseSpash, which queue their work to the splash thread with BeginInvoke.
Imports System.Runtime.InteropServices

Class frm_api
    Friend Declare Auto Function UpdateLayeredWindow Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal hdcDst As IntPtr, ByRef pptDst As Point, ByRef psize As Size, ByVal hdcSrc As IntPtr, ByRef pprSrc As Point, ByVal crKey As Int32, ByRef pblend As BLENDFUNCTION, ByVal dwFlags As Int32) As Boolean
    Friend Declare Auto Function GetDC Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr
    Friend Declare Auto Function CreateCompatibleDC Lib "gdi32.dll" (ByVal hDC As IntPtr) As IntPtr
    <DllImport("user32.dll", ExactSpelling:=True)>
    Friend Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    End Function
    Friend Declare Auto Function DeleteDC Lib "gdi32.dll" (ByVal hdc As IntPtr) As Boolean
    <DllImport("gdi32.dll", ExactSpelling:=True)>
    Friend Shared Function SelectObject(ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
    End Function
    Friend Declare Auto Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean

    ''' <summary>
    ''' Four bytes with Pack 1 match the native BLENDFUNCTION layout that is passed by reference to
    ''' UpdateLayeredWindow.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Friend Structure BLENDFUNCTION
        Friend BlendOp As Byte
        Friend BlendFlags As Byte
        Friend SourceConstantAlpha As Byte
        Friend AlphaFormat As Byte
    End Structure

#Region "DECLARATIONS"
    ''' <summary>
    ''' AC_SRC_ALPHA makes the blend use the bitmap's own alpha channel, and ULW_ALPHA selects alpha
    ''' blending rather than a color key.
    ''' </summary>
    Friend Shared AC_SRC_OVER As Byte = 0
    Friend Shared AC_SRC_ALPHA As Byte = 1
    Friend Shared ULW_ALPHA As Int32 = 2
#End Region
End Class

Friend NotInheritable Class SplashHandler
    Friend frm_splash As frm_splash
    Public Sub New()
        MyBase.New()
    End Sub
    Friend Sub Load()
        frm_splash = New frm_splash

        Application.Run(frm_splash)
    End Sub

    Friend Sub SetText(ByVal text_status As String)
        Try
            If frm_splash IsNot Nothing Then
                frm_splash.text_status = text_status
                frm_splash.text_license_color = Color.Black
                ' The new values are stored first, and a redraw is queued only from another
                ' thread. A call on the splash thread updates the fields without calling
                ' change_texts.
                If frm_splash.InvokeRequired = True Then
                    frm_splash.BeginInvoke(New MethodInvoker(AddressOf frm_splash.change_texts))
                End If
            Else
                ' Without a splash form, each call advances PROGRESS by one instead.
                PROGRESS.Value = PROGRESS.Value + 1
            End If
        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Splash handler set text")
        End Try
    End Sub

    Friend Sub CloseSpash()

        If frm_splash IsNot Nothing Then
            ' Wait for the splash thread to create the window so the close can be queued to it.
            Do While Not frm_splash.IsHandleCreated AndAlso Not frm_splash.IsDisposed
                Threading.Thread.Sleep(10)
            Loop
            If frm_splash.IsHandleCreated AndAlso Not frm_splash.IsDisposed Then
                Dim del As New DisposeDelegate(AddressOf frm_splash.Close)
                frm_splash.BeginInvoke(del)
            End If
        End If
    End Sub

    Private Delegate Sub DisposeDelegate()
End Class

' Shows a splash window whose image and status text are drawn onto a per-pixel-alpha layered
' window. The constructor sets default fields, and Load copies them onto the labels. In the
' non-MDI path, Load then starts a timer, and each tick calls change_texts, which cycles dots
' after the status text and redraws. UpdateFormDisplay paints the background and the visible label
' texts into a bitmap and hands it to UpdateLayeredWindow, because a layered window shows that
' bitmap rather than its child controls. When is_mdi_child is True, the form instead uses its
' ordinary background and ends the application on close.
Partial Friend Class frm_splash

    Friend text_status As String
    Friend text_license_color As Color
    Friend back_image As Image
    Friend form_icon As Icon
    Friend form_title As String
    Friend label_version_text As String
    Friend label_version_location As Point
    Friend label_register_location As Point
    Friend label_status_location As Point
    ''' <summary>
    ''' Chooses between the ordinary-window path and the layered path in Load, and limits the
    ''' closing handlers to the MDI case.
    ''' </summary>
    Private is_mdi_child As Boolean

    Public Sub New()
        InitializeComponent()
        Me.TopMost = True
        Me.form_title = "COPERT"

        Me.text_status = ""
        Me.text_license_color = Color.Black
        Me.form_icon = My.Resources.copert_ico_48
        Me.back_image = My.Resources.splash

        ' Load applies these positions. UpdateFormDisplay uses only the Y of the register label,
        ' because its X is derived from the form width.
        Me.label_register_location = New Point(349, 27)
        Me.label_register.Text = ""
        Me.label_version_location = New Point(294, 116)
        Me.label_status_location = New Point(40, 211)
        Me.label_status.Text = ""

        Me.label_version_text = VARS.COPERT_VERSION_STRING_SHOW
    End Sub

    Private Sub frm_splash_Load(sender As Object, e As EventArgs) Handles Me.Load

        Me.label_register.Location = Me.label_register_location
        Me.label_version.Location = New Point(Me.label_version_location.X, Me.label_version_location.Y)
        Me.label_version.Text = Me.label_version_text
        Me.label_status.Location = Me.label_status_location

        If is_mdi_child Then
            Me.BackgroundImage = Me.back_image
            Me.Icon = Me.form_icon
            Me.Text = Me.form_title
            Me.Visible = True
        Else
            ' Each tick redraws the status text, so the dots animate while the timer runs.
            Me.timer.Enabled = True
            Call change_back()
            Call UpdateFormDisplay(Me.back_image)
        End If
    End Sub
    Private Sub frm_splash_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        UpdateFormDisplay(back_image)
    End Sub
    ''' <summary>
    ''' Stretches back_image to the full client size; this matters only when the window is not drawn
    ''' through UpdateLayeredWindow.
    ''' </summary>
    Protected Overloads Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = pevent.Graphics
        g.DrawImage(Me.back_image, New Rectangle(0, 0, Me.Width, Me.Height))
    End Sub


    Friend Sub change_back()
        ' Marshals the call to the UI thread, so other threads may call this method.
        If Me.InvokeRequired Then
            Me.Invoke(Sub() change_back())
        Else
            Me.BackgroundImage = Me.back_image
            Me.Icon = Me.form_icon
            Me.Text = Me.form_title
        End If
    End Sub


    Delegate Sub LabelDelegate(text As String)
    ''' <summary>
    ''' Dot counter for the status text, cycling 0, 1, 2, 3, 0. With text_status "Loading" the ticks
    ''' show "Loading", "Loading .", "Loading . ." and "Loading . . .", then start again.
    ''' </summary>
    Dim last As Integer = 0
    Friend Sub change_texts()
        Try
            If Me.InvokeRequired Then
                Me.Invoke(Sub() change_texts())
            Else
                Me.Icon = Me.form_icon
                Me.Text = Me.form_title

                If last = 0 Then
                    Me.label_status.Text = Me.text_status
                    last = 1
                ElseIf last = 1 Then
                    Me.label_status.Text = Me.text_status & " ."
                    last = 2
                ElseIf last = 2 Then
                    Me.label_status.Text = Me.text_status & " . ."
                    last = 3
                ElseIf last = 3 Then
                    Me.label_status.Text = Me.text_status & " . . ."
                    last = 0
                End If

                Me.label_register.Text = ""
                Me.label_register.Appearance.ForeColor = Me.text_license_color

                ' The labels are not painted on a layered window, so their new text only appears
                ' once it is drawn into the bitmap.
                Call UpdateFormDisplay(Me.back_image)
            End If

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Splash change text")
        End Try
    End Sub

    Friend Sub hide_me()
        Me.Hide()
    End Sub

    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        Try
            Call change_texts()

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Splash timer tick")
        End Try
    End Sub

    Private Sub Translucent_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If Not is_mdi_child Then Exit Sub
        Try
            FUNCS.end_app()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same guard as FormClosing; for an MDI child, end_app is reached from both events.
    ''' </summary>
    Private Sub Translucent_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        If Not is_mdi_child Then Exit Sub
        Try
            FUNCS.end_app()
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides ReadOnly Property CreateParams As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' &H80000 is WS_EX_LAYERED, which UpdateLayeredWindow requires on the window.
            cp.ExStyle = cp.ExStyle Or &H80000
            Return cp
        End Get
    End Property

    Friend Sub UpdateFormDisplay(ByVal backgroundImage As Image)
        Dim screenDc As System.IntPtr
        Try
            screenDc = frm_api.GetDC(IntPtr.Zero)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            ' Without layered windows the labels show over the ordinary background.
            Exit Sub
        End Try
        Dim memDc As System.IntPtr = frm_api.CreateCompatibleDC(screenDc)

        Try
            Dim topLoc As System.IntPtr = System.IntPtr.Zero, oldBitMap As System.IntPtr = System.IntPtr.Zero
            ' Draws onto a copy, so back_image itself stays free of text between ticks.
            Dim backBitmap As New Bitmap(backgroundImage)
            Using g As Graphics = Graphics.FromImage(backBitmap)
                g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                g.TextContrast = 6
                g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                If Me.label_register.Visible Then
                    Using formatI As New StringFormat(), brushI As New SolidBrush(Me.label_register.ForeColor)
                        formatI.LineAlignment = StringAlignment.Near
                        ' Far alignment with the anchor at Width - 30 puts the text's right end 30
                        ' pixels from the right edge; a 500-wide form gives x = 470.
                        formatI.Alignment = StringAlignment.Far
                        g.DrawString(Me.label_register.Text, Me.label_register.Font, brushI, New PointF(CSng(Me.Width - 30), Me.label_register.Location.Y), formatI)
                    End Using
                End If
                If Me.label_status.Visible Then
                    Using brushS As New SolidBrush(Me.label_status.ForeColor)
                        g.DrawString(Me.label_status.Text, Me.label_status.Font, brushS, New PointF(Me.label_status.Location.X, Me.label_status.Location.Y))
                    End Using
                End If
                If Me.label_version.Visible Then
                    Using brushV As New SolidBrush(Me.label_version.ForeColor)
                        g.DrawString(Me.label_version.Text, Me.label_version.Font, brushV, New PointF(Me.label_version.Location.X, Me.label_version.Location.Y))
                    End Using
                End If
            End Using

            ' The background colour has alpha 0, so transparent areas of the image stay
            ' transparent in the HBITMAP.
            topLoc = backBitmap.GetHbitmap(Drawing.Color.FromArgb(&H0))
            oldBitMap = frm_api.SelectObject(memDc, topLoc)

            Dim size As New System.Drawing.Size(backBitmap.Size.Width, backBitmap.Size.Height)
            Dim pointSource As New System.Drawing.Point(0, 0)
            Dim topPos As New System.Drawing.Point(Me.Left, Me.Top)
            Dim blend As New frm_api.BLENDFUNCTION
            blend.BlendOp = frm_api.AC_SRC_OVER
            blend.BlendFlags = 0
            ' A constant alpha of 255 leaves the per-pixel alpha of the bitmap as the only
            ' transparency.
            blend.SourceConstantAlpha = 255
            blend.AlphaFormat = frm_api.AC_SRC_ALPHA

            ' Places the window at its current Left and Top and sizes it to the bitmap, so the
            ' window takes the image size.
            frm_api.UpdateLayeredWindow(Handle, screenDc, topPos, size, memDc, pointSource, 0, blend, frm_api.ULW_ALPHA)

            backBitmap.Dispose()
            frm_api.ReleaseDC(System.IntPtr.Zero, screenDc)
            If topLoc <> System.IntPtr.Zero Then
                ' The original bitmap is selected back first, because a GDI object still selected
                ' into a DC should not be deleted.
                frm_api.SelectObject(memDc, oldBitMap)
                frm_api.DeleteObject(topLoc)
            End If
            frm_api.DeleteDC(memDc)
        Catch ex As Exception
        End Try
    End Sub

End Class

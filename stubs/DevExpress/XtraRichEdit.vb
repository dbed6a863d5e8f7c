' Stand-in for the UI library's rich text editor (DevExpress.XtraRichEdit), which no registry serves.
' RichEditControl is a RichTextBox; HtmlText is shown as readable text: block elements and <br>
' break lines, table cells are separated by tabs, list items get a bullet, <b>/<strong>/<th> and
' headings are bold (headings larger), <font color> colours the text.

Namespace DevExpress.XtraRichEdit
    ''' <summary>
    ''' This control derives from RichTextBox, so Windows Forms members such as Text, Select and
    ''' SelectionFont act on it directly; the library's RichEditControl does not derive from
    ''' RichTextBox.
    ''' </summary>
    Public Class RichEditControl
        Inherits RichTextBox
        Private _html As String = ""
        Public Sub New()
            Document = New Document(Me)
            BackColor = SystemColors.Window
        End Sub
        Public Property AcceptsEscape As Boolean
        Public Property AcceptsReturn As Boolean
        ''' <summary>
        ''' ActiveViewType is only stored and nothing here reads it, whereas the library switches
        ''' its layout view with it.
        ''' </summary>
        Public Property ActiveViewType As RichEditViewType
        Public ReadOnly Property Options As New RichEditControlOptions()
        Public ReadOnly Property Document As Document
        Public Shadows Property BorderStyle As XtraEditors.Controls.BorderStyles
            Get
                Return If(MyBase.BorderStyle = Windows.Forms.BorderStyle.None, XtraEditors.Controls.BorderStyles.NoBorder, XtraEditors.Controls.BorderStyles.Default)
            End Get
            Set(value As XtraEditors.Controls.BorderStyles)
                MyBase.BorderStyle = If(value = XtraEditors.Controls.BorderStyles.NoBorder, Windows.Forms.BorderStyle.None, Windows.Forms.BorderStyle.Fixed3D)
            End Set
        End Property
        ''' <summary>The document as HTML: what was set, as one block, so HTML appended to it starts a new line.</summary>
        Public Property HtmlText As String
            Get
                ' The getter returns the markup that was set, wrapped in one div, unlike the
                ' library, which exports the document it holds as a full HTML page.
                Return If(_html = "", "", "<div>" & _html & "</div>")
            End Get
            Set(value As String)
                _html = If(value, "")
                Render()
            End Set
        End Property

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            Render()
        End Sub
        Private Sub Render()
            Dim runs = HtmlRuns.Read(_html)
            Text = String.Concat(runs.Select(Function(r) r.Text)).TrimEnd(ChrW(10))
            ' Mono drops formats set before the window exists, so they are set again when it is created.
            If Not IsHandleCreated Then Return
            Dim pos = 0
            For Each r In runs
                ' Only visible text is formatted: Mono carries a line end's format onto the next line.
                If (r.Bold OrElse r.Grow > 0 OrElse Not r.Color.IsEmpty) AndAlso r.Text.Trim() <> "" AndAlso pos < TextLength Then
                    Dim lead = r.Text.Length - r.Text.TrimStart().Length
                    [Select](pos + lead, Math.Min(r.Text.Trim().Length, TextLength - pos - lead))
                    SelectionFont = New Font(Font.FontFamily, Font.Size + r.Grow, If(r.Bold, FontStyle.Bold, FontStyle.Regular))
                    If Not r.Color.IsEmpty Then SelectionColor = r.Color
                End If
                pos += r.Text.Length
            Next
            [Select](0, 0)
        End Sub
    End Class

    ''' <summary>HTML read as runs of text with their format.</summary>
    Friend Module HtmlRuns
        Friend Class Run
            Public Text As String, Bold As Boolean, Grow As Single, Color As Color
        End Class
        Function Read(html As String) As List(Of Run)
            Dim runs As New List(Of Run), sb As New Text.StringBuilder()
            Dim bold = 0, skip = 0, grow As Single = 0, colors As New Stack(Of Color)
            Dim add = Sub(s As String)
                          If s = "" Then Return
                          Dim r = New Run With {.Text = s, .Bold = bold > 0, .Grow = grow, .Color = If(colors.Count > 0, colors.Peek(), Color.Empty)}
                          ' Text of one format is one run: each format set lays out the whole text again in Mono.
                          Dim last = runs.LastOrDefault()
                          If last IsNot Nothing AndAlso last.Bold = r.Bold AndAlso last.Grow = r.Grow AndAlso last.Color = r.Color Then last.Text &= s Else runs.Add(r)
                          sb.Append(s)
                      End Sub
            Dim atLineStart = Function() sb.Length = 0 OrElse sb(sb.Length - 1) = vbLf
            Dim break = Sub() If Not atLineStart() Then add(vbLf)
            For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(html, "<!--.*?-->|<(/?)([a-zA-Z][a-zA-Z0-9]*)([^>]*)>|<[^>]*>|[^<]+", Text.RegularExpressions.RegexOptions.Singleline)
                Dim tag = m.Groups(2).Value.ToLowerInvariant(), closing = m.Groups(1).Value = "/"
                If tag = "" Then
                    If m.Value.StartsWith("<") OrElse skip > 0 Then Continue For
                    Dim s = Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Replace(m.Value, "\s+", " "))
                    add(If(atLineStart(), s.TrimStart(), s))
                    Continue For
                End If
                Select Case tag
                    Case "head", "style", "script", "title"
                        skip = Math.Max(0, skip + If(closing, -1, 1))
                    Case "br"
                        add(vbLf)
                    Case "b", "strong"
                        bold = Math.Max(0, bold + If(closing, -1, 1))
                    Case "h1", "h2", "h3", "h4", "h5", "h6"
                        break()
                        bold = Math.Max(0, bold + If(closing, -1, 1))
                        grow = If(closing, 0, Math.Max(0, 4 - CInt(tag.Substring(1))) * 2)
                    Case "td", "th"
                        If Not closing AndAlso Not atLineStart() Then add(vbTab)
                        If tag = "th" Then bold = Math.Max(0, bold + If(closing, -1, 1))
                    Case "li"
                        break()
                        If Not closing Then add(ChrW(&H2022) & " ")
                    Case "p", "div", "tr", "table", "ul", "ol", "body", "html", "hr"
                        break()
                    Case "font"
                        If closing Then
                            If colors.Count > 0 Then colors.Pop()
                        Else
                            Dim c = Text.RegularExpressions.Regex.Match(m.Groups(3).Value, "color\s*=\s*[""']?([#\w]+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
                            Dim col = If(colors.Count > 0, colors.Peek(), Color.Empty)
                            If c.Success Then
                                Try
                                    col = ColorTranslator.FromHtml(c.Groups(1).Value)
                                Catch ex As Exception
                                End Try
                            End If
                            colors.Push(col)
                        End If
                End Select
            Next
            Return runs
        End Function
    End Module

    Public Class Document
        Private ReadOnly owner As RichEditControl
        Friend Sub New(owner As RichEditControl)
            Me.owner = owner
        End Sub
        Public ReadOnly Property Range As DocumentRange
            Get
                Return New DocumentRange(New DocumentPosition(0), New DocumentPosition(owner.TextLength))
            End Get
        End Property
        Public Property CaretPosition As DocumentPosition
            Get
                Return New DocumentPosition(owner.SelectionStart)
            End Get
            Set(value As DocumentPosition)
                owner.Select(value.ToInt(), 0)
            End Set
        End Property
    End Class
    Public Class DocumentRange
        Friend Sub New(start As DocumentPosition, [end] As DocumentPosition)
            Me.Start = start
            Me.End = [end]
        End Sub
        Public ReadOnly Property Start As DocumentPosition
        Public ReadOnly Property [End] As DocumentPosition
    End Class
    Public Class DocumentPosition
        Private ReadOnly offset As Integer
        Friend Sub New(offset As Integer)
            Me.offset = offset
        End Sub
        Public Function ToInt() As Integer
            Return offset
        End Function
    End Class

    Public Class RichEditControlOptions
        Public ReadOnly Property HorizontalRuler As New RulerOptions()
        Public ReadOnly Property VerticalRuler As New RulerOptions()
    End Class
    Public Class RulerOptions
        Public Property Visibility As RichEditRulerVisibility
    End Class
    ''' <summary>
    ''' This enum has no Visible member, which the library's enum has, and ruler visibility set here
    ''' changes nothing because a RichTextBox shows no rulers.
    ''' </summary>
    Public Enum RichEditRulerVisibility
        [Auto]
        [Hidden]
    End Enum
    ''' <summary>
    ''' Only Simple exists here; the library also has Draft and PrintLayout.
    ''' </summary>
    Public Enum RichEditViewType
        [Simple]
    End Enum
End Namespace

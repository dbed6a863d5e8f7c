' Stand-in for the UI library's forms and editors (DevExpress.XtraEditors), which no registry serves.
' Each control derives from its Windows Forms counterpart (XtraForm from Form, SimpleButton from
' Button, LabelControl from Label, GroupControl from GroupBox, TextEdit from TextBox, CheckEdit from
' CheckBox, LookUpEdit from ComboBox ...) and applies its Properties object (a repository item)
' whenever that changes. Styling settings without a Windows Forms counterpart are plain values.

Namespace DevExpress.XtraEditors
    ''' <summary>An editor with an edit value (also the type of a grid's active editor).</summary>
    Public Interface BaseEdit
        Property EditValue As Object
    End Interface

    Friend Module EditorHelpers
        ''' <summary>Equal values, also across numeric types (a Short 3 matches an Integer 3).</summary>
        Function SameValue(a As Object, b As Object) As Boolean
            If a Is Nothing OrElse IsDBNull(a) Then Return b Is Nothing OrElse IsDBNull(b)
            If b Is Nothing OrElse IsDBNull(b) Then Return False
            If a.Equals(b) Then Return True
            Return IsNumber(a) AndAlso IsNumber(b) AndAlso Convert.ToDouble(a) = Convert.ToDouble(b)
        End Function
        Private Function IsNumber(x As Object) As Boolean
            Dim t = Type.GetTypeCode(x.GetType())
            Return t >= TypeCode.SByte AndAlso t <= TypeCode.Decimal
        End Function
        ''' <summary>NoBorder: none; Default: the control's usual border; any other style: a single line.</summary>
        Function WinBorder(b As Controls.BorderStyles, normal As BorderStyle) As BorderStyle
            Return If(b = Controls.BorderStyles.NoBorder, BorderStyle.None, If(b = Controls.BorderStyles.Default, normal, BorderStyle.FixedSingle))
        End Function
        Function DxBorder(b As BorderStyle) As Controls.BorderStyles
            Return If(b = BorderStyle.None, Controls.BorderStyles.NoBorder, Controls.BorderStyles.Default)
        End Function
    End Module

    Public Class XtraForm
        Inherits Form
    End Class

    Public Class XtraMessageBox
        Public Shared Function Show(text As String, Optional caption As String = "", Optional buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional icon As MessageBoxIcon = MessageBoxIcon.None) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function
    End Class

    Public Class XtraScrollableControl
        Inherits ScrollableControl
        Public Sub New()
            AutoScroll = True
        End Sub
    End Class

    Public Class SplitContainerControl
        Inherits SplitContainer
    End Class

    Public Class PanelControl
        Inherits Panel
        Implements ComponentModel.ISupportInitialize
        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
        End Sub
        Public ReadOnly Property Appearance As New Utils.AppearanceObject()
        Public ReadOnly Property LookAndFeel As New LookAndFeel.UserLookAndFeel()
        Public Sub New()
            MyBase.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            AddHandler Appearance.Changed, Sub() Appearance.ApplyTo(Me)
        End Sub
        Public Shadows Property BorderStyle As Controls.BorderStyles
            Get
                Return DxBorder(MyBase.BorderStyle)
            End Get
            Set(value As Controls.BorderStyles)
                MyBase.BorderStyle = WinBorder(value, Windows.Forms.BorderStyle.FixedSingle)
            End Set
        End Property
    End Class

    ''' <summary>A group box with a caption bar drawn with AppearanceCaption.</summary>
    Public Class GroupControl
        Inherits GroupBox
        Implements Utils.Drawing.IPanelControlOwner
        Implements ComponentModel.ISupportInitialize
        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
        End Sub
        Public ReadOnly Property AppearanceCaption As New Utils.AppearanceObject()
        Public ReadOnly Property LookAndFeel As New LookAndFeel.UserLookAndFeel()
        Public Sub New()
            Padding = New Padding(0)
            SetStyle(ControlStyles.ResizeRedraw, True)
            AddHandler AppearanceCaption.Changed, Sub()
                                                      Invalidate()
                                                      PerformLayout()
                                                  End Sub
        End Sub
        Protected Overridable Function CreatePainter() As Utils.Drawing.ObjectPainter
            Return New Utils.Drawing.GroupObjectPainter()
        End Function
        Private ReadOnly Property CaptionHeight As Integer
            Get
                Return AppearanceCaption.Font.Height + 8
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Dim h = CaptionHeight
                Return New Rectangle(2 + Padding.Left, h + Padding.Top, Math.Max(0, Width - 4 - Padding.Horizontal), Math.Max(0, Height - h - 2 - Padding.Vertical))
            End Get
        End Property
        ''' <summary>Mono centres a child anchored to no side as if the display area began at 0,0, moving it
        ''' up and left by half the offset each time it lays it out; the group puts it back.</summary>
        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            Dim r = DisplayRectangle
            Dim free = Controls.Cast(Of Control)().Where(Function(c) c.Anchor = AnchorStyles.None AndAlso c.Dock = DockStyle.None).ToList()
            Dim was = free.Select(Function(c) c.Location).ToList()
            MyBase.OnLayout(e)
            For i = 0 To free.Count - 1
                If free(i).Location <> was(i) Then free(i).Location += New Size(r.X \ 2, r.Y \ 2)
            Next
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim h = CaptionHeight, a = AppearanceCaption
            e.Graphics.FillRectangle(SystemBrushes.ControlLight, 0, 0, Width, h)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, h - 1, Width, h - 1)
            Using f = a.GetStringFormat(), b As New SolidBrush(If(Not Enabled, SystemColors.GrayText, If(a.ForeColor.IsEmpty, ForeColor, a.ForeColor)))
                e.Graphics.DrawString(Text, a.Font, b, New Rectangle(4, 0, Width - 8, h), f)
            End Using
        End Sub
    End Class

    Public Class LabelControl
        Inherits Label
        Private _sizeMode As LabelAutoSizeMode = LabelAutoSizeMode.Horizontal
        Public ReadOnly Property Appearance As New Utils.AppearanceObject()
        Public Sub New()
            AutoSize = True
            AddHandler Appearance.Changed, Sub()
                                               Appearance.ApplyTo(Me)
                                               TextAlign = Appearance.TextOptions.ContentAlignment()
                                           End Sub
        End Sub
        ''' <summary>Horizontal: sized to the text; Vertical: fixed width, height grows with the wrapped text.</summary>
        Public Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return _sizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                _sizeMode = value
                AutoSize = value = LabelAutoSizeMode.Horizontal
                FitHeight()
            End Set
        End Property
        Public Shadows Property BorderStyle As Controls.BorderStyles
            Get
                Return DxBorder(MyBase.BorderStyle)
            End Get
            Set(value As Controls.BorderStyles)
                MyBase.BorderStyle = WinBorder(value, Windows.Forms.BorderStyle.None)
            End Set
        End Property
        Private Sub FitHeight()
            If _sizeMode <> LabelAutoSizeMode.Vertical OrElse Width <= Padding.Horizontal Then Return
            Dim h = TextRenderer.MeasureText(Text, Font, New Size(Width - Padding.Horizontal, Integer.MaxValue), TextFormatFlags.WordBreak).Height + Padding.Vertical
            If h <> Height Then Height = h
        End Sub
        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            FitHeight()
        End Sub
        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            FitHeight()
        End Sub
        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            FitHeight()
        End Sub
    End Class

    Public Class SimpleButton
        Inherits Button
        Private Shared ReadOnly tips As New ToolTip()
        Private _location As ImageLocation
        Public ReadOnly Property ImageOptions As SimpleButtonImageOptions
        Public Sub New()
            ImageOptions = New SimpleButtonImageOptions(Me)
        End Sub
        Public Shadows Property Image As Image
            Get
                Return MyBase.Image
            End Get
            Set(value As Image)
                MyBase.Image = value
                ImageLocation = _location
            End Set
        End Property
        ''' <summary>Where the image sits: before the text (MiddleLeft) or after it (MiddleRight).</summary>
        Public Property ImageLocation As ImageLocation
            Get
                Return _location
            End Get
            Set(value As ImageLocation)
                _location = value
                Dim right = value = ImageLocation.MiddleRight
                ImageAlign = If(right, ContentAlignment.MiddleRight, ContentAlignment.MiddleLeft)
                TextImageRelation = If(right, TextImageRelation.TextBeforeImage, TextImageRelation.ImageBeforeText)
            End Set
        End Property
        Public Property ToolTip As String
            Get
                Return tips.GetToolTip(Me)
            End Get
            Set(value As String)
                tips.SetToolTip(Me, value)
            End Set
        End Property
    End Class

    Public Class SimpleButtonImageOptions
        Private ReadOnly owner As SimpleButton
        Friend Sub New(owner As SimpleButton)
            Me.owner = owner
        End Sub
        Public Property Image As Image
            Get
                Return owner.Image
            End Get
            Set(value As Image)
                owner.Image = value
            End Set
        End Property
        Public Property Location As ImageLocation
            Get
                Return owner.ImageLocation
            End Get
            Set(value As ImageLocation)
                owner.ImageLocation = value
            End Set
        End Property
    End Class

    ''' <summary>A button that opens its drop-down menu (the bars stand-in's PopupMenu) below itself when clicked.</summary>
    Public Class DropDownButton
        Inherits SimpleButton
        ''' <summary>
        ''' Only stored, and no drop-down arrow is ever drawn. The real DropDownButton shows or
        ''' hides its arrow according to this value.
        ''' </summary>
        Public Property DropDownArrowStyle As DropDownArrowStyle
        Public Property DropDownControl As Object
        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            ' Any click on the button opens the menu once the click has been handled. In the real
            ' DropDownButton, unless it is set to act as a drop-down, the button face raises Click
            ' and only the arrow part opens the menu.
            If DropDownControl IsNot Nothing Then DropDownControl.ShowPopup(PointToScreen(New Point(0, Height)))
        End Sub
    End Class

    ''' <summary>A button that stays pressed (drawn darker) until clicked again.</summary>
    Public Class CheckButton
        Inherits SimpleButton
        Private _checked As Boolean, _style As Controls.BorderStyles
        Public Event CheckedChanged(sender As Object, e As System.EventArgs)
        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                If value = _checked Then Return
                _checked = value
                If value Then BackColor = SystemColors.ControlDark Else ResetBackColor() : UseVisualStyleBackColor = True
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property ButtonStyle As Controls.BorderStyles
            Get
                Return _style
            End Get
            Set(value As Controls.BorderStyles)
                _style = value
                FlatStyle = If(value = XtraEditors.Controls.BorderStyles.HotFlat, FlatStyle.Flat, FlatStyle.Standard)
            End Set
        End Property
        Protected Overrides Sub OnClick(e As EventArgs)
            Checked = Not Checked
            MyBase.OnClick(e)
        End Sub
    End Class

    Public Class TextEdit
        Inherits TextBox
        Implements BaseEdit
        Private ReadOnly _properties As Repository.RepositoryItemTextEdit
        Public Sub New()
            Me.New(New Repository.RepositoryItemTextEdit())
        End Sub
        Protected Sub New(properties As Repository.RepositoryItemTextEdit)
            _properties = properties
            AddHandler properties.PropertiesChanged, Sub() ApplyProperties()
        End Sub
        Public ReadOnly Property Properties As Repository.RepositoryItemTextEdit
            Get
                Return _properties
            End Get
        End Property
        Protected Overridable Sub ApplyProperties()
            ' A MaxLength of 0 or less becomes the TextBox limit of 32767 characters here. In the
            ' real TextEdit, a MaxLength of 0 means no limit at all.
            MaxLength = If(_properties.MaxLength > 0, _properties.MaxLength, 32767)
            [ReadOnly] = _properties.ReadOnly
            BorderStyle = WinBorder(_properties.BorderStyle, BorderStyle.Fixed3D)
        End Sub
        Public Property EditValue As Object Implements BaseEdit.EditValue
            Get
                ' The edit value reads back as the text, so a number or date that was assigned
                ' comes back as a string, and Nothing comes back as an empty string. The real
                ' TextEdit returns the object that was assigned.
                Return Text
            End Get
            Set(value As Object)
                Text = If(value Is Nothing OrElse IsDBNull(value), "", value.ToString())
            End Set
        End Property
    End Class

    Public Class MemoEdit
        Inherits TextEdit
        Public Sub New()
            Multiline = True
            AcceptsReturn = True
            ScrollBars = ScrollBars.Vertical
        End Sub
    End Class

    ''' <summary>A text box with the buttons of Properties.Buttons at its right; clicking one raises Click.</summary>
    Public Class ButtonEdit
        Inherits TextEdit
        Public Sub New()
            MyBase.New(New Repository.RepositoryItemButtonEdit())
        End Sub
        Public Shadows ReadOnly Property Properties As Repository.RepositoryItemButtonEdit
            Get
                Return DirectCast(MyBase.Properties, Repository.RepositoryItemButtonEdit)
            End Get
        End Property
        Protected Overrides Sub ApplyProperties()
            MyBase.ApplyProperties()
            If Properties.TextEditStyle = XtraEditors.Controls.TextEditStyles.DisableTextEditor Then [ReadOnly] = True : BackColor = SystemColors.Window
            For Each old In Controls.OfType(Of Label)().ToList()
                old.Dispose()
            Next
            For Each eb In Properties.Buttons
                ' Buttons of kind Combo are skipped entirely, so the drop-down arrow that the real
                ' editor draws for them does not appear here.
                If eb.Kind = XtraEditors.Controls.ButtonPredefines.Combo OrElse Not eb.Visible Then Continue For
                ' A label drawn as a button: Mono does not paint Buttons placed inside a TextBox.
                Dim b As New Label With {.Text = If(eb.Caption = "", "...", eb.Caption), .Dock = DockStyle.Right, .Enabled = eb.Enabled, .Cursor = Cursors.Default,
                    .BorderStyle = Windows.Forms.BorderStyle.Fixed3D, .BackColor = SystemColors.Control, .TextAlign = ContentAlignment.MiddleCenter}
                b.Width = If(eb.Width > 0, eb.Width, TextRenderer.MeasureText(b.Text, Font).Width + 12)
                ' Clicking any of these buttons raises the editor's own Click, which gives no way
                ' to tell which button was pressed. The real ButtonEdit raises ButtonClick and
                ' passes the button that was pressed.
                AddHandler b.Click, Sub() OnClick(EventArgs.Empty)
                Controls.Add(b)
            Next
        End Sub
    End Class

    Public Class CheckEdit
        Inherits CheckBox
        Implements BaseEdit
        Public ReadOnly Property Properties As New Repository.RepositoryItemCheckEdit()
        Public Sub New()
            AddHandler Properties.PropertiesChanged, Sub() Text = Properties.Caption
        End Sub
        Public Property EditValue As Object Implements BaseEdit.EditValue
            Get
                Return Checked
            End Get
            Set(value As Object)
                ' Nothing and DBNull give unchecked, and any other value goes straight through
                ' CBool; the getter always returns a Boolean. The real CheckEdit maps edit values
                ' through its configured checked, unchecked and grayed values, and by default a
                ' null edit value shows the grayed state.
                Checked = Not (value Is Nothing OrElse IsDBNull(value)) AndAlso CBool(value)
            End Set
        End Property
        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            If Properties.IsLoading Then Return
            MyBase.OnCheckedChanged(e)
            Properties.RaiseEditValueChanged(Me)
        End Sub
    End Class

    ''' <summary>A check box that reads On/Off (Properties.OnText/OffText) and raises Toggled.</summary>
    Public Class ToggleSwitch
        Inherits CheckBox
        Implements BaseEdit
        Public ReadOnly Property Properties As New Repository.RepositoryItemToggleSwitch()
        Public Event Toggled(sender As Object, e As System.EventArgs)
        Public Property MenuManager As Object
        Public Sub New()
            AddHandler Properties.PropertiesChanged, Sub() ApplyProperties()
            ApplyProperties()
        End Sub
        Private Sub ApplyProperties()
            Text = If(Checked, Properties.OnText, Properties.OffText)
            Properties.Appearance.ApplyTo(Me)
        End Sub
        Public Property IsOn As Boolean
            Get
                Return Checked
            End Get
            Set(value As Boolean)
                Checked = value
            End Set
        End Property
        Public Property EditValue As Object Implements BaseEdit.EditValue
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = Not (value Is Nothing OrElse IsDBNull(value)) AndAlso CBool(value)
            End Set
        End Property
        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            ApplyProperties()
            If Properties.IsLoading Then Return
            MyBase.OnCheckedChanged(e)
            RaiseEvent Toggled(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>Radio buttons for Properties.Items, laid out in Properties.Columns columns; EditValue is the checked item's value.</summary>
    Public Class RadioGroup
        Inherits Panel
        Implements BaseEdit
        Private _value As Object, building As Boolean
        Public ReadOnly Property Properties As New Repository.RepositoryItemRadioGroup()
        Public Event SelectedIndexChanged(sender As Object, e As System.EventArgs)
        Public Sub New()
            AddHandler Properties.PropertiesChanged, Sub() Build()
        End Sub
        Private Sub Build()
            building = True
            For Each old In Controls.OfType(Of RadioButton)().ToList()
                old.Dispose()
            Next
            For i = 0 To Properties.Items.Count - 1
                Dim item = Properties.Items(i)
                Dim rb As New RadioButton With {.Text = item.Description, .Checked = i = SelectedIndex}
                AddHandler rb.CheckedChanged, Sub() If rb.Checked AndAlso Not building Then EditValue = item.Value
                Controls.Add(rb)
            Next
            Properties.Appearance.ApplyTo(Me)
            BorderStyle = WinBorder(Properties.BorderStyle, BorderStyle.FixedSingle)
            building = False
            PerformLayout()
        End Sub
        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Dim buttons = Controls.OfType(Of RadioButton)().ToList(), n = buttons.Count
            If n = 0 Then Return
            Dim cols = If(Properties.Columns > 0, Math.Min(Properties.Columns, n), n), rows = (n + cols - 1) \ cols
            Dim r = DisplayRectangle, w = r.Width \ cols, h = r.Height \ rows
            For i = 0 To n - 1
                buttons(i).SetBounds(r.X + (i Mod cols) * w + 2, r.Y + (i \ cols) * h, w - 2, h)
            Next
        End Sub
        Public ReadOnly Property SelectedIndex As Integer
            Get
                For i = 0 To Properties.Items.Count - 1
                    If SameValue(Properties.Items(i).Value, _value) Then Return i
                Next
                Return -1
            End Get
        End Property
        Public Property EditValue As Object Implements BaseEdit.EditValue
            Get
                Return _value
            End Get
            Set(value As Object)
                If SameValue(value, _value) Then Return
                _value = value
                building = True
                Dim buttons = Controls.OfType(Of RadioButton)().ToList(), i = SelectedIndex
                For j = 0 To buttons.Count - 1
                    buttons(j).Checked = j = i
                Next
                building = False
                If Not Properties.IsLoading Then RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    Public Class PictureEdit
        Inherits PictureBox
        Implements BaseEdit
        Public ReadOnly Property Properties As New Repository.RepositoryItemPictureEdit()
        Public Sub New()
            AddHandler Properties.PropertiesChanged, Sub()
                                                         Properties.Appearance.ApplyTo(Me)
                                                         BorderStyle = WinBorder(Properties.BorderStyle, BorderStyle.FixedSingle)
                                                     End Sub
        End Sub
        ''' <summary>The picture: an Image, or the bytes of an image file.</summary>
        Public Property EditValue As Object Implements BaseEdit.EditValue
            Get
                Return Image
            End Get
            Set(value As Object)
                If TypeOf value Is Byte() Then
                    Image = Drawing.Image.FromStream(New IO.MemoryStream(DirectCast(value, Byte())))
                Else
                    Image = TryCast(value, Image)
                End If
            End Set
        End Property
    End Class

    Public Class ProgressBarControl
        Inherits ProgressBar
        Implements BaseEdit
        Public ReadOnly Property Properties As New Repository.RepositoryItemProgressBar()
        ''' <summary>
        ''' Only stored, so nothing appears on the taskbar. The real ProgressBarControl mirrors its
        ''' progress on the taskbar button when this is set.
        ''' </summary>
        Public Property ShowProgressInTaskBar As Boolean
        Public Sub New()
            AddHandler Properties.PropertiesChanged, Sub()
                                                         Maximum = Math.Max(Properties.Maximum, Properties.Minimum)
                                                         Minimum = Properties.Minimum
                                                     End Sub
        End Sub
        Public Property EditValue As Object Implements BaseEdit.EditValue
            Get
                Return Value
            End Get
            Set(value As Object)
                Me.Value = Properties.Position(value)
            End Set
        End Property
    End Class

    ''' <summary>A checked list of CheckedListBoxItems; disabled items show grey and keep their state when clicked.</summary>
    Public Class CheckedListBoxControl
        Inherits CheckedListBox
        Implements ComponentModel.ISupportInitialize
        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
        End Sub
        Private programmatic As Boolean
        Public Shadows ReadOnly Property Items As Controls.CheckedListBoxItemCollection
        Public Sub New()
            Items = New XtraEditors.Controls.CheckedListBoxItemCollection(Me)
        End Sub
        Public Shadows Property BorderStyle As Controls.BorderStyles
            Get
                Return DxBorder(MyBase.BorderStyle)
            End Get
            Set(value As Controls.BorderStyles)
                MyBase.BorderStyle = WinBorder(value, Windows.Forms.BorderStyle.Fixed3D)
            End Set
        End Property
        Public Shadows ReadOnly Property CheckedItems As List(Of Controls.CheckedListBoxItem)
            Get
                Return Items.Where(Function(i) i.CheckState = CheckState.Checked).ToList()
            End Get
        End Property
        Public Sub CheckAll()
            For Each i In Items
                i.CheckState = CheckState.Checked
            Next
        End Sub
        Public Sub UnCheckAll()
            For Each i In Items
                i.CheckState = CheckState.Unchecked
            Next
        End Sub
        Friend Sub SetState(item As Controls.CheckedListBoxItem, state As CheckState)
            Dim i = MyBase.Items.IndexOf(item)
            If i < 0 Then Return
            programmatic = True
            SetItemCheckState(i, state)
            programmatic = False
        End Sub
        Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
            Dim item = If(e.Index >= 0 AndAlso e.Index < MyBase.Items.Count, TryCast(MyBase.Items(e.Index), XtraEditors.Controls.CheckedListBoxItem), Nothing)
            If item IsNot Nothing AndAlso Not item.Enabled Then e = New DrawItemEventArgs(e.Graphics, e.Font, e.Bounds, e.Index, e.State Or DrawItemState.Disabled, SystemColors.GrayText, e.BackColor)
            MyBase.OnDrawItem(e)
        End Sub
        ' Mono scrolls a partly shown column into view on mouse down and ticks, on mouse up, the item then
        ' under the pointer: a click ticks the item it went down on, and only that one.
        Private clicked As Integer = -1, clickTicked As Boolean
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            clicked = If(e.Button = MouseButtons.Left, IndexFromPoint(e.Location), -1)
            If clicked >= MyBase.Items.Count Then clicked = -1
            clickTicked = False
            MyBase.OnMouseDown(e)
        End Sub
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim i = clicked
            clicked = -1
            If i >= 0 AndAlso CheckOnClick AndAlso Not clickTicked Then SetItemChecked(i, Not GetItemChecked(i))
        End Sub
        Protected Overrides Sub OnItemCheck(e As ItemCheckEventArgs)
            Dim item = TryCast(MyBase.Items(e.Index), XtraEditors.Controls.CheckedListBoxItem)
            If clicked >= 0 AndAlso Not programmatic Then
                If e.Index = clicked Then clickTicked = True Else e.NewValue = e.CurrentValue
            End If
            If item IsNot Nothing Then
                If Not item.Enabled AndAlso Not programmatic Then e.NewValue = e.CurrentValue
                item.State = e.NewValue
            End If
            MyBase.OnItemCheck(e)
        End Sub
    End Class

    ''' <summary>A drop-down list of the rows of Properties.DataSource showing DisplayMember; EditValue is the chosen row's ValueMember.
    ''' The edit value is kept when the list no longer holds it (then nothing is shown).</summary>
    Public Class LookUpEditBase
        Inherits ComboBox
        Implements BaseEdit
        Protected ReadOnly Settings As Repository.RepositoryItemLookUpEditBase
        Private _value As Object, values As New List(Of Object), bound As ComponentModel.IBindingList, syncing As Boolean
        Public Event EditValueChanged(sender As Object, e As System.EventArgs)
        Protected Sub New(settings As Repository.RepositoryItemLookUpEditBase)
            Me.Settings = settings
            DropDownStyle = ComboBoxStyle.DropDownList
            AddHandler settings.PropertiesChanged, Sub() Sync()
        End Sub
        Public Property EditValue As Object Implements BaseEdit.EditValue
            Get
                Return _value
            End Get
            Set(value As Object)
                Dim changed = Not SameValue(value, _value)
                _value = value
                Sync()
                If changed AndAlso Not Settings.IsLoading Then OnEditValueChanged()
            End Set
        End Property
        Protected Overridable Sub OnEditValueChanged()
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub
        Public ReadOnly Property IsPopupOpen As Boolean
            Get
                Return DroppedDown
            End Get
        End Property
        Public Sub ShowPopup()
            DroppedDown = True
        End Sub
        Public Sub ClosePopup()
            DroppedDown = False
        End Sub
        ''' <summary>Reads the rows again (sorted by a column with a sort order) and shows the one holding the edit value.</summary>
        Private Sub Sync()
            If syncing Then Return
            syncing = True
            Dim source = Settings.DataSource
            Dim list = If(source Is Nothing, Nothing, TryCast(ListBindingHelper.GetList(source), IList))
            If TryCast(list, ComponentModel.IBindingList) IsNot bound Then
                If bound IsNot Nothing Then RemoveHandler bound.ListChanged, AddressOf OnListChanged
                bound = TryCast(list, ComponentModel.IBindingList)
                If bound IsNot Nothing Then AddHandler bound.ListChanged, AddressOf OnListChanged
            End If
            Dim rows = If(list Is Nothing, New List(Of Object), list.Cast(Of Object)().ToList())
            Dim props = If(source Is Nothing, Nothing, ListBindingHelper.GetListItemProperties(source))
            Dim field = Function(row As Object, name As String) As Object
                            Dim pd = If(String.IsNullOrEmpty(name), Nothing, props.Find(name, True))
                            Return If(pd Is Nothing, row, pd.GetValue(row))
                        End Function
            Dim lookup = TryCast(Settings, Repository.RepositoryItemLookUpEdit)
            If lookup IsNot Nothing Then
                MaxDropDownItems = Math.Max(1, lookup.DropDownRows)
                ' The lookup's columns are used only to pick the first sorted column, and each
                ' entry shows the DisplayMember text alone. The real LookUpEdit shows these
                ' columns side by side in its drop-down.
                Dim sortColumn = lookup.Columns.FirstOrDefault(Function(c) c.Sorted)
                If sortColumn IsNot Nothing Then
                    Dim cmp = Comparer(Of Object).Create(Function(x, y) Comparer.Default.Compare(If(IsDBNull(x), Nothing, x), If(IsDBNull(y), Nothing, y)))
                    rows = rows.OrderBy(Function(r) field(r, sortColumn.FieldName), cmp).ToList()
                End If
            End If
            BeginUpdate()
            Items.Clear()
            values.Clear()
            For Each r In rows
                values.Add(field(r, Settings.ValueMember))
                Items.Add(If(field(r, Settings.DisplayMember), "").ToString())
            Next
            SelectedIndex = values.FindIndex(Function(v) SameValue(v, _value))
            EndUpdate()
            syncing = False
        End Sub
        ''' <summary>A change made on another thread (a background worker) is shown on the editor's own thread.</summary>
        Private Sub OnListChanged(sender As Object, e As ComponentModel.ListChangedEventArgs)
            If InvokeRequired Then BeginInvoke(New MethodInvoker(AddressOf Sync)) Else Sync()
        End Sub
        Protected Overrides Sub OnDropDown(e As EventArgs)
            Sync()
            MyBase.OnDropDown(e)
        End Sub
        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            If syncing OrElse SelectedIndex < 0 OrElse SameValue(values(SelectedIndex), _value) Then Return
            _value = values(SelectedIndex)
            OnEditValueChanged()
        End Sub
    End Class

    Public Class LookUpEdit
        Inherits LookUpEditBase
        Public Sub New()
            MyBase.New(New Repository.RepositoryItemLookUpEdit())
        End Sub
        Public ReadOnly Property Properties As Repository.RepositoryItemLookUpEdit
            Get
                Return DirectCast(Settings, Repository.RepositoryItemLookUpEdit)
            End Get
        End Property
    End Class

    ''' <summary>A lookup editor whose settings can be a grid column's repository item; it raises that item's events.</summary>
    Public Class GridLookUpEdit
        Inherits LookUpEditBase
        Public Sub New(Optional item As Repository.RepositoryItemGridLookUpEdit = Nothing)
            MyBase.New(If(item, New Repository.RepositoryItemGridLookUpEdit()))
        End Sub
        Public ReadOnly Property Properties As Repository.RepositoryItemGridLookUpEdit
            Get
                Return DirectCast(Settings, Repository.RepositoryItemGridLookUpEdit)
            End Get
        End Property
        Protected Overrides Sub OnEditValueChanged()
            MyBase.OnEditValueChanged()
            Properties.RaiseEditValueChanged(Me)
        End Sub
        Protected Overrides Sub OnDropDown(e As EventArgs)
            Dim query As New ComponentModel.CancelEventArgs()
            Properties.RaiseQueryPopUp(Me, query)
            If query.Cancel Then BeginInvoke(Sub() DroppedDown = False)
            MyBase.OnDropDown(e)
        End Sub
    End Class

    Public Enum DropDownArrowStyle
        [Hide]
        [Show]
    End Enum
    Public Enum ImageLocation
        [MiddleLeft]
        [MiddleRight]
    End Enum
    Public Enum LabelAutoSizeMode
        [Horizontal]
        [None]
        [Vertical]
    End Enum
End Namespace

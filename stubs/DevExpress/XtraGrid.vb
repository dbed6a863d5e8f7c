' Stand-in for the UI library's data grid (DevExpress.XtraGrid), which no registry serves.
' GridControl hosts a DataGridView that does the real work: it binds the data source, edits,
' sorts, selects and paints the cells. The main view (XtraGrid.Views.vb: GridView, BandedGridView)
' maps the columns, bands, row handles (the row's index in the bound list, which is already
' filtered and sorted), selection, focus, editors and events of the program onto it.

Namespace DevExpress.XtraGrid
    Public Class GridControl
        Inherits Global.System.Windows.Forms.Control
        Implements Global.System.ComponentModel.ISupportInitialize, Global.DevExpress.XtraGrid.Helpers.IViewController
        Public Const InvalidRowHandle As Integer = Integer.MinValue
        Friend ReadOnly Dgv As GridDataView
        Private view As Views.Base.BaseView, source As Object
        Public ReadOnly Property ViewCollection As New List(Of Views.Base.BaseView)()
        Public ReadOnly Property RepositoryItems As New List(Of Global.DevExpress.XtraEditors.Repository.RepositoryItem)()
        Public ReadOnly Property EditorHelper As New Helpers.GridEditorHelper() Implements Helpers.IViewController.EditorHelper
        ''' <summary>Raised for each key the grid gets, before KeyDown.</summary>
        Public Event ProcessGridKey(sender As Object, e As KeyEventArgs)

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
            Dgv = New GridDataView(Me)
            Controls.Add(Dgv)
        End Sub
        Public Property MainView As Views.Base.BaseView
            Get
                Return view
            End Get
            Set(value As Views.Base.BaseView)
                If view Is value Then Return
                view = value
                If value IsNot Nothing Then value.GridControl = Me
            End Set
        End Property
        ''' <summary>A DataTable, DataView or BindingSource; the view builds its columns from it when it has none.</summary>
        Public Property DataSource As Object
            Get
                Return source
            End Get
            Set(value As Object)
                source = value
                If GView IsNot Nothing Then GView.OnDataSourceChanged()
            End Set
        End Property
        Friend ReadOnly Property GView As Views.Grid.GridView
            Get
                Return TryCast(view, Views.Grid.GridView)
            End Get
        End Property
        Friend Rows As GridRows
        ''' <summary>Shows the rows of src (Nothing: none) in the DataGridView, through GridRows.</summary>
        Friend Sub Bind(src As Object)
            If Rows IsNot Nothing Then Rows.Release()
            Rows = If(src Is Nothing, Nothing, New GridRows(Me, src))
            Dgv.DataSource = Rows
        End Sub
        ''' <summary>A closed grid drops an open editor (a refused value is not written) and lets go of its rows, so changes to the table no longer reach it.</summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                If GView IsNot Nothing Then GView.HideEditor()
                Bind(Nothing)
            End If
            MyBase.Dispose(disposing)
        End Sub
        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Dim top = If(GView Is Nothing, 0, GView.GroupPanelHeight), bottom = If(GView Is Nothing, 0, GView.FooterHeight)
            Dgv.SetBounds(0, top, Width, Math.Max(0, Height - top - bottom))
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If panels IsNot Nothing Then
                e.Graphics.DrawImage(panels, 0, 0)
            ElseIf GView IsNot Nothing Then
                GView.PaintPanels(e.Graphics)
            End If
        End Sub
        Private panels As Bitmap
        ''' <summary>During a data update (a background worker may be changing the rows) the grid shows pictures of its
        ''' panels and rows taken when the update began and reads no data; afterwards it paints them anew.</summary>
        Friend Sub Freeze(frozen As Boolean)
            panels?.Dispose()
            panels = Nothing
            If frozen Then
                panels = New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
                Using g = Graphics.FromImage(panels)
                    g.Clear(BackColor)
                    If GView IsNot Nothing Then GView.PaintPanels(g)
                End Using
            End If
            Dgv.Freeze(frozen)
            If Not frozen AndAlso Rows IsNot Nothing Then Rows.CatchUp()
            Invalidate(True)
        End Sub
        Friend ReadOnly Property Frozen As Boolean
            Get
                Return panels IsNot Nothing
            End Get
        End Property
        ''' <summary>The DataGridView takes the focus (Mono gives it to its parent when an edit is cancelled).</summary>
        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            Dgv.Focus()
            If GView IsNot Nothing Then GView.EditEnded()
        End Sub
        Friend Sub GridKeyDown(e As KeyEventArgs)
            OnKeyDown(e)
        End Sub
        Friend Function RaiseProcessGridKey(keyData As Keys) As Boolean
            Dim e As New KeyEventArgs(keyData)
            RaiseEvent ProcessGridKey(Me, e)
            Return e.Handled
        End Function
        Public Sub BeginInit() Implements Global.System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements Global.System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The rows the DataGridView shows: the list of the grid's data source, whose changes reach the
    ''' DataGridView only on the grid's own thread. A change made on another thread (a background worker rewriting
    ''' the table) makes the rows be read again there, once any data update has ended; until then the grid's own
    ''' changes wait too. (A BindingSource over the program's one would clear its filter under Mono.)</summary>
    Friend Class GridRows
        Implements ComponentModel.IBindingList, ComponentModel.ITypedList
        Private ReadOnly grid As GridControl, list As IList, bound As ComponentModel.IBindingList
        Private missed As Integer
        Public Event ListChanged As ComponentModel.ListChangedEventHandler Implements ComponentModel.IBindingList.ListChanged

        Public Sub New(owner As GridControl, source As Object)
            grid = owner
            Me.Source = source
            list = DirectCast(ListBindingHelper.GetList(source), IList)
            bound = TryCast(list, ComponentModel.IBindingList)
            If bound IsNot Nothing Then AddHandler bound.ListChanged, AddressOf Changed
        End Sub
        Friend ReadOnly Property Source As Object
        Friend Sub Release()
            If bound IsNot Nothing Then RemoveHandler bound.ListChanged, AddressOf Changed
        End Sub
        Private Sub Changed(sender As Object, e As ComponentModel.ListChangedEventArgs)
            If missed = 0 AndAlso Not grid.InvokeRequired Then
                RaiseEvent ListChanged(Me, e)
            ElseIf Not grid.InvokeRequired Then
                CatchUp()
            ElseIf Threading.Interlocked.Exchange(missed, 1) = 0 AndAlso grid.IsHandleCreated Then
                grid.BeginInvoke(New MethodInvoker(AddressOf CatchUp))
            End If
        End Sub
        ''' <summary>Reads the rows again if a change was missed, unless a data update is open (its end calls this).</summary>
        Friend Sub CatchUp()
            If Not grid.Frozen AndAlso Threading.Interlocked.Exchange(missed, 0) = 1 Then RaiseEvent ListChanged(Me, New ComponentModel.ListChangedEventArgs(ComponentModel.ListChangedType.Reset, -1))
        End Sub

        Public Function GetItemProperties(listAccessors() As ComponentModel.PropertyDescriptor) As ComponentModel.PropertyDescriptorCollection Implements ComponentModel.ITypedList.GetItemProperties
            Return ListBindingHelper.GetListItemProperties(list, listAccessors)
        End Function
        Public Function GetListName(listAccessors() As ComponentModel.PropertyDescriptor) As String Implements ComponentModel.ITypedList.GetListName
            Return ListBindingHelper.GetListName(list, listAccessors)
        End Function
        Default Public Property Item(index As Integer) As Object Implements IList.Item
            Get
                Return list(index)
            End Get
            Set(value As Object)
                list(index) = value
            End Set
        End Property
        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                Return list.Count
            End Get
        End Property
        Public ReadOnly Property IsReadOnly As Boolean Implements IList.IsReadOnly
            Get
                Return list.IsReadOnly
            End Get
        End Property
        Public ReadOnly Property IsFixedSize As Boolean Implements IList.IsFixedSize
            Get
                Return list.IsFixedSize
            End Get
        End Property
        Public ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Return list.SyncRoot
            End Get
        End Property
        Public ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property
        Public Function Add(value As Object) As Integer Implements IList.Add
            Return list.Add(value)
        End Function
        Public Sub Clear() Implements IList.Clear
            list.Clear()
        End Sub
        Public Function Contains(value As Object) As Boolean Implements IList.Contains
            Return list.Contains(value)
        End Function
        Public Function IndexOf(value As Object) As Integer Implements IList.IndexOf
            Return list.IndexOf(value)
        End Function
        Public Sub Insert(index As Integer, value As Object) Implements IList.Insert
            list.Insert(index, value)
        End Sub
        Public Sub Remove(value As Object) Implements IList.Remove
            list.Remove(value)
        End Sub
        Public Sub RemoveAt(index As Integer) Implements IList.RemoveAt
            list.RemoveAt(index)
        End Sub
        Public Sub CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
            list.CopyTo(array, index)
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator()
        End Function
        Public Function AddNew() As Object Implements ComponentModel.IBindingList.AddNew
            Return bound.AddNew()
        End Function
        Public ReadOnly Property AllowNew As Boolean Implements ComponentModel.IBindingList.AllowNew
            Get
                Return bound IsNot Nothing AndAlso bound.AllowNew
            End Get
        End Property
        Public ReadOnly Property AllowEdit As Boolean Implements ComponentModel.IBindingList.AllowEdit
            Get
                Return bound Is Nothing OrElse bound.AllowEdit
            End Get
        End Property
        Public ReadOnly Property AllowRemove As Boolean Implements ComponentModel.IBindingList.AllowRemove
            Get
                Return bound IsNot Nothing AndAlso bound.AllowRemove
            End Get
        End Property
        Public ReadOnly Property SupportsChangeNotification As Boolean Implements ComponentModel.IBindingList.SupportsChangeNotification
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property SupportsSearching As Boolean Implements ComponentModel.IBindingList.SupportsSearching
            Get
                Return bound IsNot Nothing AndAlso bound.SupportsSearching
            End Get
        End Property
        Public ReadOnly Property SupportsSorting As Boolean Implements ComponentModel.IBindingList.SupportsSorting
            Get
                Return bound IsNot Nothing AndAlso bound.SupportsSorting
            End Get
        End Property
        Public ReadOnly Property IsSorted As Boolean Implements ComponentModel.IBindingList.IsSorted
            Get
                Return bound IsNot Nothing AndAlso bound.IsSorted
            End Get
        End Property
        Public ReadOnly Property SortProperty As ComponentModel.PropertyDescriptor Implements ComponentModel.IBindingList.SortProperty
            Get
                Return If(bound Is Nothing, Nothing, bound.SortProperty)
            End Get
        End Property
        Public ReadOnly Property SortDirection As ComponentModel.ListSortDirection Implements ComponentModel.IBindingList.SortDirection
            Get
                Return If(bound Is Nothing, ComponentModel.ListSortDirection.Ascending, bound.SortDirection)
            End Get
        End Property
        Public Sub ApplySort([property] As ComponentModel.PropertyDescriptor, direction As ComponentModel.ListSortDirection) Implements ComponentModel.IBindingList.ApplySort
            bound.ApplySort([property], direction)
        End Sub
        Public Sub RemoveSort() Implements ComponentModel.IBindingList.RemoveSort
            bound.RemoveSort()
        End Sub
        Public Function Find([property] As ComponentModel.PropertyDescriptor, key As Object) As Integer Implements ComponentModel.IBindingList.Find
            Return bound.Find([property], key)
        End Function
        Public Sub AddIndex([property] As ComponentModel.PropertyDescriptor) Implements ComponentModel.IBindingList.AddIndex
            bound.AddIndex([property])
        End Sub
        Public Sub RemoveIndex([property] As ComponentModel.PropertyDescriptor) Implements ComponentModel.IBindingList.RemoveIndex
            bound.RemoveIndex([property])
        End Sub
    End Class

    ''' <summary>The DataGridView inside a GridControl: passes mouse, key and paint events to the view first.</summary>
    Friend Class GridDataView
        Inherits DataGridView
        Private ReadOnly grid As GridControl
        Private keyRaised, charSuppressed, taken As Boolean
        Public Sub New(owner As GridControl)
            grid = owner
            DoubleBuffered = True
            AutoGenerateColumns = False
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToOrderColumns = False
            AllowUserToResizeRows = False
            BorderStyle = BorderStyle.None
            BackgroundColor = SystemColors.Window
            ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            RowHeadersWidth = 24
            SelectionMode = DataGridViewSelectionMode.CellSelect
            EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        End Sub
        ''' <summary>Raises the view's mouse event in grid control coordinates; True when the DataGridView must not handle it.</summary>
        Private Function Mouse(kind As Integer, e As MouseEventArgs) As Boolean
            Return grid.GView IsNot Nothing AndAlso grid.GView.RaiseMouse(kind, New MouseEventArgs(e.Button, e.Clicks, e.X + Left, e.Y + Top, e.Delta))
        End Function
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            If Mouse(0, e) Then Return
            If Not ContainsFocus Then Focus() ' a click takes the focus (Mono leaves it where it was)
            Dim focused = CurrentCell
            MyBase.OnMouseDown(e)
            If grid.GView IsNot Nothing Then grid.GView.AfterMouseDown(New MouseEventArgs(e.Button, e.Clicks, e.X + Left, e.Y + Top, e.Delta), focused)
        End Sub
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If Not Mouse(1, e) Then MyBase.OnMouseUp(e)
        End Sub
        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            If Not Mouse(2, e) Then MyBase.OnMouseMove(e)
        End Sub
        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            If Not Mouse(3, e) Then MyBase.OnMouseDoubleClick(e)
        End Sub
        ''' <summary>Every key first raises ProcessGridKey, then (while no cell is edited) the control's KeyDown; either can
        ''' handle it. This is done here because Mono's DataGridView consumes Delete and the arrows before OnKeyDown.</summary>
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            If msg.Msg = &H100 OrElse msg.Msg = &H104 Then
                Dim done = taken
                taken = False
                If Not done AndAlso TakeKey(keyData) Then Return True
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function
        ''' <summary>The grid's own handling of a key going down; True when it took the key.</summary>
        Private Function TakeKey(keyData As Keys) As Boolean
            If grid.RaiseProcessGridKey(keyData) Then Return True
            ' Escape closes an open editor and goes no further (the form would take it as its own Escape).
            If IsCurrentCellInEditMode AndAlso keyData = Keys.Escape AndAlso grid.GView IsNot Nothing Then
                grid.GView.HideEditor()
                Focus()
                Return True
            End If
            ' Mono commits on Enter and Tab without validating first: the value is validated here.
            If IsCurrentCellInEditMode AndAlso ((keyData And Keys.KeyCode) = Keys.Enter OrElse (keyData And Keys.KeyCode) = Keys.Tab) Then
                If grid.GView IsNot Nothing AndAlso Not grid.GView.ValidateEditor() Then Return True
            End If
            If IsCurrentCellInEditMode Then Return False
            Dim e As New KeyEventArgs(keyData)
            grid.GridKeyDown(e)
            charSuppressed = e.Handled OrElse e.SuppressKeyPress
            keyRaised = Not e.Handled
            Return e.Handled
        End Function
        ''' <summary>A focused grid takes its keys before the shortcuts of the bar managers (their message filters ask
        ''' here first); True when it took the key.</summary>
        Friend Shared Function TakesKey(ByRef m As Message) As Boolean
            Dim d = TryCast(Control.FromHandle(m.HWnd), GridDataView)
            If d Is Nothing OrElse d.taken Then Return False
            Dim r = d.TakeKey(CType(m.WParam.ToInt32(), Keys) Or Control.ModifierKeys)
            d.taken = Not r
            Return r
        End Function
        ''' <summary>The character and key-up of a key a handler took do not reach the grid (Mono would start editing).</summary>
        Protected Overrides Function ProcessKeyEventArgs(ByRef m As Message) As Boolean
            If charSuppressed AndAlso (m.Msg = &H101 OrElse m.Msg = &H102) Then Return True
            Return MyBase.ProcessKeyEventArgs(m)
        End Function
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If Not keyRaised Then grid.GridKeyDown(e)
            keyRaised = False
            If Not e.Handled Then MyBase.OnKeyDown(e)
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            If Picture IsNot Nothing Then
                e.Graphics.DrawImage(Picture, 0, 0)
                Return
            End If
            MyBase.OnPaint(e)
            If grid.GView IsNot Nothing Then grid.GView.PaintOver(e.Graphics)
        End Sub
        ''' <summary>The picture shown during a data update (see GridControl.Freeze).</summary>
        Friend Picture As Bitmap
        Friend Sub Freeze(frozen As Boolean)
            Picture?.Dispose()
            Picture = Nothing
            If Not frozen Then Return
            Dim pic As New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
            Using g = Graphics.FromImage(pic)
                g.Clear(BackgroundColor)
                If IsHandleCreated Then OnPaint(New PaintEventArgs(g, ClientRectangle))
            End Using
            Picture = pic
        End Sub
    End Class

    ''' <summary>Cell of a text column: a percent edit mask parses the typed percent (see GridView.PercentMask).</summary>
    Friend Class TextCell
        Inherits DataGridViewTextBoxCell
        Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As System.ComponentModel.TypeConverter, valueTypeConverter As System.ComponentModel.TypeConverter) As Object
            Dim col = TryCast(OwningColumn?.Tag, Columns.GridColumn)
            If Views.Grid.GridView.PercentMask(col) AndAlso Views.Grid.GridView.PercentValue(formattedValue) IsNot Nothing Then Return Views.Grid.GridView.PercentValue(formattedValue)
            Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
        End Function
    End Class

    ''' <summary>Cell of a lookup column: its editor is a drop-down list, whose picked item gives the value (Mono's
    ''' combo box cell would parse the shown text as the value).</summary>
    Friend Class LookupCell
        Inherits DataGridViewComboBoxCell
        Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As System.ComponentModel.TypeConverter, valueTypeConverter As System.ComponentModel.TypeConverter) As Object
            Return PickedValue(DataGridView)
        End Function
        Friend Shared Function PickedValue(d As DataGridView) As Object
            Dim cb = TryCast(If(d Is Nothing, Nothing, d.EditingControl), ComboBox)
            Return If(If(cb Is Nothing, Nothing, cb.SelectedValue), DBNull.Value)
        End Function
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Columns
    Public Enum FixedStyle
        [None]
        [Left]
        [Right]
    End Enum
    Public Class FormatInfo
        Public Property FormatType As Global.DevExpress.Utils.FormatType
        Public Property FormatString As String = ""
        ''' <summary>Text of a value: numeric formats apply to numbers ("#,##0.##" or "{0:0.0%}" style).</summary>
        Public Function GetDisplayText(value As Object) As String
            If value Is Nothing OrElse value Is DBNull.Value Then Return ""
            If FormatType <> Global.DevExpress.Utils.FormatType.None AndAlso FormatString <> "" AndAlso TypeOf value Is IFormattable AndAlso Not TypeOf value Is Boolean Then
                If FormatString.Contains("{") Then Return String.Format(FormatString, value)
                Return DirectCast(value, IFormattable).ToString(FormatString, Nothing)
            End If
            Return Convert.ToString(value)
        End Function
    End Class
    Public Class OptionsColumn
        Public Property AllowEdit As Boolean = True
        Public Property [ReadOnly] As Boolean
    End Class

    Public Class GridColumn
        Friend View As Views.Grid.GridView
        Friend DgvColumn As DataGridViewColumn, DgvKind As Integer = -1, BoundType As Type
        Private fCaption As String = "", fVisible As Boolean, fWidth As Integer = 75, fEdit As Global.DevExpress.XtraEditors.Repository.RepositoryItem
        Public Property FieldName As String = ""
        Public Property Tag As Object
        Public Property UnboundType As Global.DevExpress.Data.UnboundColumnType
        Public Property Fixed As FixedStyle
        Public ReadOnly Property DisplayFormat As New FormatInfo()
        Public ReadOnly Property AppearanceCell As New Global.DevExpress.Utils.AppearanceObject()
        Public ReadOnly Property OptionsColumn As New OptionsColumn()
        Public Property Caption As String
            Get
                Return fCaption
            End Get
            Set(value As String)
                fCaption = If(value, "")
                If DgvColumn IsNot Nothing Then DgvColumn.HeaderText = HeaderText
            End Set
        End Property
        Friend ReadOnly Property HeaderText As String
            Get
                Return If(fCaption = "", FieldName, fCaption)
            End Get
        End Property
        Public Property Visible As Boolean
            Get
                Return fVisible
            End Get
            Set(value As Boolean)
                If fVisible = value Then Return
                fVisible = value
                If View IsNot Nothing Then View.LayoutDirty()
            End Set
        End Property
        Friend Sub SetVisibleQuiet(value As Boolean)
            fVisible = value
        End Sub
        ''' <summary>Position among the visible columns, -1 when hidden; setting it moves or hides the column.</summary>
        Public Property VisibleIndex As Integer
            Get
                Return If(View Is Nothing, -1, View.VisibleColumns.IndexOf(Me))
            End Get
            Set(value As Integer)
                If View Is Nothing Then fVisible = value >= 0 Else View.SetVisibleIndex(Me, value)
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return If(DgvColumn Is Nothing, fWidth, DgvColumn.Width)
            End Get
            Set(value As Integer)
                fWidth = Math.Max(2, value)
                If DgvColumn IsNot Nothing Then DgvColumn.Width = fWidth
            End Set
        End Property
        Public ReadOnly Property VisibleWidth As Integer
            Get
                Return If(VisibleIndex >= 0, Width, 0)
            End Get
        End Property
        Public Property ColumnEdit As Global.DevExpress.XtraEditors.Repository.RepositoryItem
            Get
                Return fEdit
            End Get
            Set(value As Global.DevExpress.XtraEditors.Repository.RepositoryItem)
                fEdit = value
                If View IsNot Nothing Then View.SyncColumns()
            End Set
        End Property
        Public ReadOnly Property [ReadOnly] As Boolean
            Get
                Return OptionsColumn.ReadOnly OrElse (View IsNot Nothing AndAlso View.OptionsBehavior.ReadOnly)
            End Get
        End Property
        Public ReadOnly Property ColumnType As Type
            Get
                Select Case UnboundType
                    Case Global.DevExpress.Data.UnboundColumnType.Bound : Return If(BoundType, GetType(Object))
                    Case Global.DevExpress.Data.UnboundColumnType.Integer : Return GetType(Integer)
                    Case Global.DevExpress.Data.UnboundColumnType.Decimal : Return GetType(Decimal)
                    Case Global.DevExpress.Data.UnboundColumnType.String : Return GetType(String)
                    Case Global.DevExpress.Data.UnboundColumnType.Boolean : Return GetType(Boolean)
                End Select
                Return GetType(Object)
            End Get
        End Property
        Public Sub BestFit()
            If View IsNot Nothing Then View.BestFit(Me)
        End Sub
        ''' <summary>Text shown for a value: a lookup column shows the display member of the matching list row.</summary>
        Friend Function FormatValue(value As Object) As String
            Dim ri = TryCast(fEdit, Global.DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit)
            Return If(ri Is Nothing, DisplayFormat.GetDisplayText(value), LookupText(ri, value))
        End Function
        ''' <summary>The display member of the lookup list's item whose value member is the key ("" when there is none).</summary>
        Private Shared Function LookupText(ri As Global.DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit, key As Object) As String
            If ri.DataSource Is Nothing OrElse key Is Nothing OrElse key Is DBNull.Value Then Return ""
            Dim props = ListBindingHelper.GetListItemProperties(ri.DataSource)
            Dim vp = props.Find(If(ri.ValueMember, ""), True), dp = If(props.Find(If(ri.DisplayMember, ""), True), vp)
            If vp Is Nothing Then Return ""
            For Each item In DirectCast(ListBindingHelper.GetList(ri.DataSource), IEnumerable)
                If Convert.ToString(vp.GetValue(item)) = Convert.ToString(key) Then Return Convert.ToString(dp.GetValue(item))
            Next
            Return ""
        End Function
    End Class

    ''' <summary>The view's columns; Item(fieldName) gives Nothing for an unknown field.</summary>
    Public Class GridColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumn)
        Private ReadOnly view As Views.Grid.GridView
        Friend Sub New(owner As Views.Grid.GridView)
            view = owner
        End Sub
        Default Public Overloads ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
        ''' <summary>Adds a hidden column bound to the field (or unbound, once UnboundType is set).</summary>
        Public Function AddField(fieldName As String) As GridColumn
            Dim c = view.CreateColumn()
            c.FieldName = fieldName
            Add(c)
            Return c
        End Function
        Protected Overrides Sub InsertItem(index As Integer, item As GridColumn)
            MyBase.InsertItem(index, item)
            item.View = view
            view.order.Add(item)
            view.LayoutDirty()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Dim c = Me(index)
            MyBase.RemoveItem(index)
            view.order.Remove(c)
            c.View = Nothing
            view.LayoutDirty()
        End Sub
        Protected Overrides Sub ClearItems()
            For Each c In Me
                c.View = Nothing
            Next
            MyBase.ClearItems()
            view.order.Clear()
            view.LayoutDirty()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Helpers
    Public Interface IViewController
        ReadOnly Property EditorHelper As GridEditorHelper
    End Interface
    Public Class GridEditorHelper
        ''' <summary>Draws a cell's text (viewInfo) at location within the cell bounds.</summary>
        Public Sub DrawCellEdit(args As Global.DevExpress.XtraGrid.Views.Grid.Drawing.GridViewDrawArgs, editor As Object, viewInfo As Object, appearance As Global.DevExpress.Utils.AppearanceObject, location As Point)
            appearance.DrawString(args.Cache, Convert.ToString(viewInfo), New Rectangle(location, args.Bounds.Size), appearance.Font, appearance.GetStringFormat())
        End Sub
    End Class
End Namespace

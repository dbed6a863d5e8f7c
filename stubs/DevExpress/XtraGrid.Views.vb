' Stand-in for the UI library's grid views (DevExpress.XtraGrid.Views.*), which no registry serves.
' GridView drives the DataGridView of its GridControl (see XtraGrid.vb): columns in a display
' order, row handles = indexes in the bound list, cell selection and focus, in-place editing with
' the program's validation events, unbound columns, display text and cell style events, and the
' custom-drawn group panel, footer and headers. BandedGridView adds bands drawn above the headers.

Namespace DevExpress.XtraGrid.Views.Base
    Public Class BaseView
        Inherits Global.System.ComponentModel.Component
        Implements Global.System.ComponentModel.ISupportInitialize
        Private ctl As Global.DevExpress.XtraGrid.GridControl
        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property GridControl As Global.DevExpress.XtraGrid.GridControl
            Get
                Return ctl
            End Get
            Set(value As Global.DevExpress.XtraGrid.GridControl)
                If ctl Is value Then Return
                ctl = value
                If value IsNot Nothing Then
                    value.MainView = Me
                    Attach()
                End If
            End Set
        End Property
        Friend Overridable Sub Attach()
        End Sub
        Public Sub BeginInit() Implements Global.System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements Global.System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class
    Public Class ColumnView
        Inherits BaseView
    End Class
    Public Enum ScrollVisibility
        [Auto]
        [Always]
        [Never]
    End Enum
    Public Enum ShowFilterPanelMode
        [Default]
        [ShowAlways]
        [Never]
    End Enum
    ''' <summary>The view's own filter. Rows are filtered by the data source (BindingSource.Filter, DataView.RowFilter) and the view keeps no criteria of its own, so there is nothing to clear.</summary>
    Public Class ViewFilter
        ''' <summary>
        ''' This does nothing in this stub. DevExpress clears the view's own filter criteria. A
        ''' filter set on the data source therefore stays in force after this call.
        ''' </summary>
        Public Sub Clear()
        End Sub
    End Class

    Public Class GridCell
        Public Sub New(rowHandle As Integer, column As Global.DevExpress.XtraGrid.Columns.GridColumn)
            Me.RowHandle = rowHandle
            Me.Column = column
        End Sub
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As Global.DevExpress.XtraGrid.Columns.GridColumn
    End Class
    Public Class CellValueChangedEventArgs
        Inherits Global.System.EventArgs
        Public Sub New(rowHandle As Integer, column As Global.DevExpress.XtraGrid.Columns.GridColumn, value As Object)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.Value = value
        End Sub
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As Global.DevExpress.XtraGrid.Columns.GridColumn
        Public ReadOnly Property Value As Object
    End Class
    Public Class ColumnEventArgs
        Inherits Global.System.EventArgs
        Public Sub New(column As Global.DevExpress.XtraGrid.Columns.GridColumn)
            Me.Column = column
        End Sub
        Public ReadOnly Property Column As Global.DevExpress.XtraGrid.Columns.GridColumn
    End Class
    Public Class CustomColumnDataEventArgs
        Inherits Global.System.EventArgs
        Public Sub New(column As Global.DevExpress.XtraGrid.Columns.GridColumn, listSourceRowIndex As Integer, row As Object, isGetData As Boolean, value As Object)
            Me.Column = column
            Me.ListSourceRowIndex = listSourceRowIndex
            Me.Row = row
            Me.IsGetData = isGetData
            Me.Value = value
        End Sub
        Public ReadOnly Property Column As Global.DevExpress.XtraGrid.Columns.GridColumn
        Public ReadOnly Property ListSourceRowIndex As Integer
        ''' <summary>The list item of the row (a DataRowView for table sources).</summary>
        Public ReadOnly Property Row As Object
        Public ReadOnly Property IsGetData As Boolean
        Public ReadOnly Property IsSetData As Boolean
            Get
                Return Not IsGetData
            End Get
        End Property
        Public Property Value As Object
    End Class
    Public Class CustomColumnDisplayTextEventArgs
        Inherits Global.System.EventArgs
        Public Sub New(column As Global.DevExpress.XtraGrid.Columns.GridColumn, value As Object, displayText As String, listSourceRowIndex As Integer)
            Me.Column = column
            Me.Value = value
            Me.DisplayText = displayText
            Me.ListSourceRowIndex = listSourceRowIndex
        End Sub
        Public ReadOnly Property Column As Global.DevExpress.XtraGrid.Columns.GridColumn
        Public ReadOnly Property Value As Object
        Public Property DisplayText As String
        Public ReadOnly Property ListSourceRowIndex As Integer
    End Class
    Public Class CustomDrawEventArgs
        Inherits Global.System.EventArgs
        Public Sub New(graphics As Graphics, bounds As Rectangle, appearance As Global.DevExpress.Utils.AppearanceObject)
            Me.Graphics = graphics
            Me.Bounds = bounds
            Me.Appearance = appearance
            Cache = New Global.DevExpress.Utils.Drawing.GraphicsCache(graphics)
        End Sub
        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Cache As Global.DevExpress.Utils.Drawing.GraphicsCache
        Public ReadOnly Property Bounds As Rectangle
        Public ReadOnly Property Appearance As Global.DevExpress.Utils.AppearanceObject
        ''' <summary>Set by a handler that drew the element itself.</summary>
        Public Property Handled As Boolean
    End Class
    Public Class RowObjectCustomDrawEventArgs
        Inherits CustomDrawEventArgs
        Public Sub New(graphics As Graphics, bounds As Rectangle, appearance As Global.DevExpress.Utils.AppearanceObject)
            MyBase.New(graphics, bounds, appearance)
        End Sub
    End Class
    Public Class RowCellCustomDrawEventArgs
        Inherits CustomDrawEventArgs
        Public Sub New(graphics As Graphics, bounds As Rectangle, appearance As Global.DevExpress.Utils.AppearanceObject, rowHandle As Integer, column As Global.DevExpress.XtraGrid.Columns.GridColumn, cell As Object)
            MyBase.New(graphics, bounds, appearance)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.Cell = cell
        End Sub
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As Global.DevExpress.XtraGrid.Columns.GridColumn
        Public ReadOnly Property Cell As Object
    End Class
    ''' <summary>
    ''' In this stub the arguments carry no row handles. DevExpress gives FocusedRowHandle and
    ''' PrevFocusedRowHandle here.
    ''' </summary>
    Public Class FocusedRowChangedEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class InvalidRowExceptionEventArgs
        Inherits Global.System.EventArgs
        Public Sub New(errorText As String, row As Object)
            Me.ErrorText = errorText
            Me.Row = row
        End Sub
        Public ReadOnly Property ErrorText As String
        Public ReadOnly Property Row As Object
        Public Property ExceptionMode As Global.DevExpress.XtraEditors.Controls.ExceptionMode = Global.DevExpress.XtraEditors.Controls.ExceptionMode.DisplayError
    End Class
    Public Class ValidateRowEventArgs
        Inherits Global.System.EventArgs
        Public Sub New(rowHandle As Integer, row As Object)
            Me.RowHandle = rowHandle
            Me.Row = row
        End Sub
        Public ReadOnly Property RowHandle As Integer
        ''' <summary>The list item of the row (a DataRowView for table sources).</summary>
        Public ReadOnly Property Row As Object
        Public Property Valid As Boolean = True
        Public Property ErrorText As String = ""
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid
    Public Enum GridMultiSelectMode
        [RowSelect]
        [CellSelect]
    End Enum
    Public Class ColumnHeaderCustomDrawEventArgs
        Inherits Global.DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs
        Public Sub New(graphics As Graphics, bounds As Rectangle, appearance As Global.DevExpress.Utils.AppearanceObject, column As Global.DevExpress.XtraGrid.Columns.GridColumn)
            MyBase.New(graphics, bounds, appearance)
            Me.Column = column
        End Sub
        Public ReadOnly Property Column As Global.DevExpress.XtraGrid.Columns.GridColumn
    End Class
    Public Class RowCellStyleEventArgs
        Inherits Global.System.EventArgs
        Public Sub New(rowHandle As Integer, column As Global.DevExpress.XtraGrid.Columns.GridColumn, cellValue As Object, appearance As Global.DevExpress.Utils.AppearanceObject)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.CellValue = cellValue
            Me.Appearance = appearance
        End Sub
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As Global.DevExpress.XtraGrid.Columns.GridColumn
        Public ReadOnly Property CellValue As Object
        ''' <summary>The colours set here paint the cell, selected or not.</summary>
        Public ReadOnly Property Appearance As Global.DevExpress.Utils.AppearanceObject
    End Class

    ' Options: those the DataGridView can honour are applied by GridView.ApplyOptions (on layout,
    ' data source and update changes); the others only style the original and are kept as set.
    Public Class GridOptionsBehavior
        Public Property Editable As Boolean = True
        Public Property [ReadOnly] As Boolean
        Public Property AllowAddRows As Global.DevExpress.Utils.DefaultBoolean
        Public Property AllowDeleteRows As Global.DevExpress.Utils.DefaultBoolean
        Public Property AllowPartialRedrawOnScrolling As Boolean = True
        Public Property AllowPixelScrolling As Global.DevExpress.Utils.DefaultBoolean
        Public Property AutoPopulateColumns As Boolean = True
        Public Property CacheValuesOnRowUpdating As Global.DevExpress.Data.CacheRowValuesMode
        Public Property EditorShowMode As Global.DevExpress.Utils.EditorShowMode
        Public Property FocusLeaveOnTab As Boolean
        Public Property KeepFocusedRowOnUpdate As Boolean = True
    End Class
    Public Class GridOptionsCustomization
        Public Property AllowBandMoving As Boolean = True
        Public Property AllowBandResizing As Boolean = True
        Public Property AllowChangeBandParent As Boolean
        Public Property AllowChangeColumnParent As Boolean
        Public Property AllowColumnMoving As Boolean = True
        Public Property AllowColumnResizing As Boolean = True
        Public Property AllowFilter As Boolean = True
        Public Property AllowGroup As Boolean = True
        Public Property AllowQuickHideColumns As Boolean = True
        Public Property AllowRowSizing As Boolean
        Public Property AllowSort As Boolean = True
        Public Property ShowBandsInCustomizationForm As Boolean = True
    End Class
    Public Class GridOptionsMenu
        Public Property EnableColumnMenu As Boolean = True
        Public Property EnableGroupPanelMenu As Boolean = True
    End Class
    Public Class GridOptionsNavigation
        Public Property EnterMoveNextColumn As Boolean
    End Class
    Public Class GridOptionsSelection
        Public Property MultiSelect As Boolean
        Public Property MultiSelectMode As GridMultiSelectMode
    End Class
    Public Class GridOptionsView
        Public Property AllowHtmlDrawHeaders As Boolean
        Public Property ColumnAutoWidth As Boolean = True
        Public Property EnableAppearanceEvenRow As Boolean
        Public Property EnableAppearanceOddRow As Boolean
        Public Property ShowAutoFilterRow As Boolean
        Public Property ShowBands As Boolean = True
        Public Property ShowColumnHeaders As Boolean = True
        Public Property ShowDetailButtons As Boolean = True
        Public Property ShowFilterPanelMode As Global.DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode
        Public Property ShowFooter As Boolean
        Public Property ShowGroupExpandCollapseButtons As Boolean = True
        Public Property ShowGroupPanel As Boolean = True
        Public Property ShowIndicator As Boolean = True
        Public Property ShowPreviewRowLines As Global.DevExpress.Utils.DefaultBoolean
    End Class
    Public Class GridViewAppearances
        Public ReadOnly Property BandPanel As New Global.DevExpress.Utils.AppearanceObject()
        Public ReadOnly Property HeaderPanel As New Global.DevExpress.Utils.AppearanceObject()
        Public ReadOnly Property HeaderPanelBackground As New Global.DevExpress.Utils.AppearanceObject()
        Public ReadOnly Property GroupPanel As New Global.DevExpress.Utils.AppearanceObject()
        Public ReadOnly Property FooterPanel As New Global.DevExpress.Utils.AppearanceObject()
    End Class

    Public Class GridView
        Inherits Global.DevExpress.XtraGrid.Views.Base.ColumnView
        Public Event CellValueChanged(sender As Object, e As Global.DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        Public Event CellValueChanging(sender As Object, e As Global.DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        Public Event ColumnWidthChanged(sender As Object, e As Global.DevExpress.XtraGrid.Views.Base.ColumnEventArgs)
        Public Event CustomColumnDisplayText(sender As Object, e As Global.DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs)
        Public Event CustomDrawColumnHeader(sender As Object, e As ColumnHeaderCustomDrawEventArgs)
        Public Event CustomDrawEmptyForeground(sender As Object, e As Global.DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs)
        Public Event CustomDrawFooter(sender As Object, e As Global.DevExpress.XtraGrid.Views.Base.RowObjectCustomDrawEventArgs)
        Public Event CustomDrawGroupPanel(sender As Object, e As Global.DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs)
        Public Event CustomUnboundColumnData(sender As Object, e As Global.DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs)
        Public Event DoubleClick(sender As Object, e As System.EventArgs)
        Public Event InvalidRowException(sender As Object, e As Global.DevExpress.XtraGrid.Views.Base.InvalidRowExceptionEventArgs)
        Public Event InvalidValueException(sender As Object, e As Global.DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs)
        Public Event MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Public Event MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Public Event MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Public Event RowCellStyle(sender As Object, e As RowCellStyleEventArgs)
        Public Event SelectionChanged(sender As Object, e As Global.DevExpress.Data.SelectionChangedEventArgs)
        Public Event ShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Public Event ValidateRow(sender As Object, e As Global.DevExpress.XtraGrid.Views.Base.ValidateRowEventArgs)
        Public Event ValidatingEditor(sender As Object, e As Global.DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs)

        Public ReadOnly Property Columns As Global.DevExpress.XtraGrid.Columns.GridColumnCollection
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior()
        Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization()
        Public ReadOnly Property OptionsMenu As New GridOptionsMenu()
        Public ReadOnly Property OptionsNavigation As New GridOptionsNavigation()
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection()
        Public ReadOnly Property OptionsView As New GridOptionsView()
        Public ReadOnly Property Appearance As New GridViewAppearances()
        Public ReadOnly Property ActiveFilter As New Global.DevExpress.XtraGrid.Views.Base.ViewFilter()
        Public Property ActiveFilterEnabled As Boolean = True
        Public Property GroupPanelText As String = ""
        Public Property BestFitMaxRowCount As Integer = -1
        Public Property ColumnPanelRowHeight As Integer = -1
        Public Property VertScrollVisibility As Global.DevExpress.XtraGrid.Views.Base.ScrollVisibility
        Public Property HorzScrollVisibility As Global.DevExpress.XtraGrid.Views.Base.ScrollVisibility

        Friend ReadOnly order As New List(Of Global.DevExpress.XtraGrid.Columns.GridColumn)() ' columns in display order
        Friend LookupOwner As Global.DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit ' set for a lookup's popup view
        Private visCache As List(Of Global.DevExpress.XtraGrid.Columns.GridColumn)
        Private fRow As Integer, fCol As Global.DevExpress.XtraGrid.Columns.GridColumn
        Private updating, selLock, selBatch, dirtyRow, dataLock As Integer, syncing, attached As Boolean
        Private lastCell As DataGridViewCell, lastValue As Object, editStart As String, listArmed As Boolean
        Private ReadOnly errCells As New List(Of DataGridViewCell)(), errorTip As New ToolTip()
        Private editError As DataGridViewCell

        Public Sub New()
            Columns = New Global.DevExpress.XtraGrid.Columns.GridColumnCollection(Me)
            dirtyRow = -1
        End Sub
        Friend Overridable Function CreateColumn() As Global.DevExpress.XtraGrid.Columns.GridColumn
            Return New Global.DevExpress.XtraGrid.Columns.GridColumn()
        End Function
        Friend ReadOnly Property Dgv As DataGridView
            Get
                Return If(GridControl Is Nothing, Nothing, GridControl.Dgv)
            End Get
        End Property

#Region "Columns and layout"
        ''' <summary>Visible columns in display order (a banded view orders them by band).</summary>
        Public ReadOnly Property VisibleColumns As List(Of Global.DevExpress.XtraGrid.Columns.GridColumn)
            Get
                If visCache Is Nothing Then visCache = ComputeVisible()
                Return visCache
            End Get
        End Property
        Friend Overridable Function ComputeVisible() As List(Of Global.DevExpress.XtraGrid.Columns.GridColumn)
            Return order.Where(Function(c) c.Visible).ToList()
        End Function
        Public Function GetVisibleColumn(index As Integer) As Global.DevExpress.XtraGrid.Columns.GridColumn
            Return If(index >= 0 AndAlso index < VisibleColumns.Count, VisibleColumns(index), Nothing)
        End Function
        ''' <summary>Moves the column to the index among its peers (a banded view: the visible columns of its band).</summary>
        Friend Sub SetVisibleIndex(col As Global.DevExpress.XtraGrid.Columns.GridColumn, index As Integer)
            If index < 0 Then
                col.Visible = False
                Return
            End If
            Dim peers = VisibleColumns.Where(Function(c) c IsNot col AndAlso SamePeers(c, col)).ToList()
            order.Remove(col)
            If peers.Count = 0 Then
                order.Add(col)
            ElseIf index >= peers.Count Then
                order.Insert(order.IndexOf(peers(peers.Count - 1)) + 1, col)
            Else
                order.Insert(order.IndexOf(peers(index)), col)
            End If
            col.SetVisibleQuiet(True)
            LayoutDirty()
        End Sub
        Friend Overridable Function SamePeers(a As Global.DevExpress.XtraGrid.Columns.GridColumn, b As Global.DevExpress.XtraGrid.Columns.GridColumn) As Boolean
            Return True
        End Function
        Friend Sub LayoutDirty()
            visCache = Nothing
            SyncColumns()
        End Sub
        Friend Function ColumnOf(dgvIndex As Integer) As Global.DevExpress.XtraGrid.Columns.GridColumn
            If Dgv Is Nothing OrElse dgvIndex < 0 OrElse dgvIndex >= Dgv.Columns.Count Then Return Nothing
            Return TryCast(Dgv.Columns(dgvIndex).Tag, Global.DevExpress.XtraGrid.Columns.GridColumn)
        End Function
        ''' <summary>Makes one column per field of the data source (the view's own, or the one given).</summary>
        Public Sub PopulateColumns(Optional dataSource As Object = Nothing)
            If dataSource Is Nothing Then dataSource = If(If(GridControl Is Nothing, Nothing, GridControl.DataSource), If(LookupOwner Is Nothing, Nothing, LookupOwner.DataSource))
            updating += 1
            Columns.Clear()
            If dataSource IsNot Nothing Then
                For Each pd As System.ComponentModel.PropertyDescriptor In ListBindingHelper.GetListItemProperties(dataSource)
                    Dim c = Columns.AddField(pd.Name)
                    c.BoundType = pd.PropertyType
                    c.Visible = True
                Next
            End If
            updating -= 1
            LayoutDirty()
        End Sub
        Friend Sub OnDataSourceChanged()
            Dim src = GridControl.DataSource
            If Columns.Count = 0 AndAlso src IsNot Nothing Then PopulateColumns(src)
            SyncColumns()
            If If(GridControl.Rows Is Nothing, Nothing, GridControl.Rows.Source) IsNot src Then GridControl.Bind(src)
            ApplyOptions()
        End Sub
        ''' <summary>Gives each column a DataGridView column of its editor's kind, in display order, and applies visibility,
        ''' captions and read-only. The columns are made anew when the order of the visible ones or a kind changes:
        ''' Mono's DataGridView does not reorder columns by DisplayIndex.</summary>
        Friend Sub SyncColumns()
            Dim d = Dgv
            If d Is Nothing OrElse updating > 0 OrElse syncing Then Return
            syncing = True
            Try
                Dim vis = VisibleColumns, want = vis.Concat(Columns.Except(vis)).ToList()
                Dim shown = d.Columns.Cast(Of DataGridViewColumn)().Select(Function(x) x.Tag).Where(Function(c) vis.Contains(c))
                If d.Columns.Count <> want.Count OrElse want.Any(Function(c) c.DgvColumn Is Nothing OrElse c.DgvColumn.DataGridView IsNot d OrElse c.DgvKind <> KindOf(c)) OrElse Not shown.SequenceEqual(vis) Then
                    For Each c In want
                        c.Width = c.Width
                    Next
                    d.Columns.Clear()
                    For Each c In want
                        d.Columns.Add(NewDgvColumn(c))
                    Next
                End If
                For Each c In want
                    Dim dc = c.DgvColumn
                    dc.Visible = vis.Contains(c)
                    dc.HeaderText = c.HeaderText
                    dc.ReadOnly = c.ReadOnly OrElse Not c.OptionsColumn.AllowEdit OrElse c.DgvKind = 1
                    dc.SortMode = If(OptionsCustomization.AllowSort, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
                Next
            Finally
                syncing = False
            End Try
            d.Invalidate()
        End Sub
        ''' <summary>0 text, 1 check box, 2 lookup list.</summary>
        Private Shared Function KindOf(c As Global.DevExpress.XtraGrid.Columns.GridColumn) As Integer
            If TypeOf c.ColumnEdit Is Global.DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit Then Return 2
            ' Any other repository item gets a plain text column in this stub. DevExpress would
            ' use that item's own in-place editor.
            Return If(TypeOf c.ColumnEdit Is Global.DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit OrElse (c.ColumnEdit Is Nothing AndAlso c.ColumnType Is GetType(Boolean)), 1, 0)
        End Function
        Private Shared Function NewDgvColumn(c As Global.DevExpress.XtraGrid.Columns.GridColumn) As DataGridViewColumn
            Dim kind = KindOf(c), dc As DataGridViewColumn
            If kind = 2 Then
                Dim lookup = DirectCast(c.ColumnEdit, Global.DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit)
                dc = New DataGridViewComboBoxColumn() With {.CellTemplate = New Global.DevExpress.XtraGrid.LookupCell(), .DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing,
                    .DataSource = lookup.DataSource, .ValueMember = If(lookup.ValueMember, ""), .DisplayMember = If(lookup.DisplayMember, "")}
            Else
                dc = New DataGridViewColumn(If(kind = 1, CType(New DataGridViewCheckBoxCell(), DataGridViewCell), New Global.DevExpress.XtraGrid.TextCell()))
            End If
            dc.Tag = c
            dc.Name = c.FieldName
            dc.Width = c.Width
            If c.UnboundType = Global.DevExpress.Data.UnboundColumnType.Bound Then dc.DataPropertyName = c.FieldName
            c.DgvColumn = dc
            c.DgvKind = kind
            Return dc
        End Function
        ''' <summary>Applies the options the DataGridView can honour.</summary>
        Friend Sub ApplyOptions()
            Dim d = Dgv
            If d Is Nothing OrElse updating > 0 Then Return
            d.ReadOnly = Not OptionsBehavior.Editable OrElse OptionsBehavior.ReadOnly
            d.MultiSelect = OptionsSelection.MultiSelect
            Dim mode = If(OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect, DataGridViewSelectionMode.CellSelect, DataGridViewSelectionMode.FullRowSelect)
            If d.SelectionMode <> mode Then d.SelectionMode = mode
            d.RowHeadersVisible = OptionsView.ShowIndicator
            d.ColumnHeadersVisible = OptionsView.ShowColumnHeaders
            d.AllowUserToResizeColumns = OptionsCustomization.AllowColumnResizing
            d.AllowUserToResizeRows = OptionsCustomization.AllowRowSizing
            d.AutoSizeColumnsMode = If(OptionsView.ColumnAutoWidth, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
            ' The DataGridView shows an allowed bar only when the content overflows. So Always
            ' acts like Auto in this stub, unlike DevExpress, where Always keeps the bar shown.
            ' Only Never hides a bar here.
            Dim h = HorzScrollVisibility <> Global.DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never, v = VertScrollVisibility <> Global.DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
            d.ScrollBars = If(h, If(v, ScrollBars.Both, ScrollBars.Horizontal), If(v, ScrollBars.Vertical, ScrollBars.None))
            ' In this stub the column panel is 24 pixels unless ColumnPanelRowHeight is positive.
            ' DevExpress measures it from the header appearance when the height is left at -1.
            d.ColumnHeadersHeight = BandHeight + If(ColumnPanelRowHeight > 0, ColumnPanelRowHeight, 24)
            GridControl.PerformLayout()
            GridControl.Invalidate(True)
        End Sub
        Public Sub LayoutChanged()
            visCache = Nothing
            SyncColumns()
            ApplyOptions()
        End Sub
        Public Sub BeginUpdate()
            updating += 1
        End Sub
        Public Sub EndUpdate()
            updating = Math.Max(0, updating - 1)
            If updating = 0 Then LayoutChanged()
        End Sub
        Public Sub BeginDataUpdate()
            If dataLock = 0 AndAlso GridControl IsNot Nothing Then GridControl.Freeze(True)
            dataLock += 1
            BeginUpdate()
        End Sub
        Public Sub EndDataUpdate()
            dataLock = Math.Max(0, dataLock - 1)
            If dataLock = 0 AndAlso GridControl IsNot Nothing Then GridControl.Freeze(False)
            EndUpdate()
        End Sub
        ''' <summary>
        ''' This only repaints in this stub. DevExpress's RefreshData also reloads values from the
        ''' data source and reapplies sorting, grouping and filtering.
        ''' </summary>
        Public Sub RefreshData()
            If Dgv IsNot Nothing Then Dgv.Invalidate()
            If GridControl IsNot Nothing Then GridControl.Invalidate()
        End Sub
        Public Sub BestFitColumns()
            For Each c In VisibleColumns.ToList()
                BestFit(c)
            Next
        End Sub
        ''' <summary>Width of the widest of the caption and the display texts of the first BestFitMaxRowCount rows.</summary>
        Friend Sub BestFit(c As Global.DevExpress.XtraGrid.Columns.GridColumn)
            Dim d = Dgv
            If d Is Nothing Then Return
            Dim hf = If(Appearance.HeaderPanel.Options.UseFont, Appearance.HeaderPanel.Font, d.ColumnHeadersDefaultCellStyle.Font)
            Dim w = TextRenderer.MeasureText(c.HeaderText, If(hf, d.Font)).Width + 12
            Dim n = If(BestFitMaxRowCount > 0, Math.Min(RowCount, BestFitMaxRowCount), RowCount)
            For h = 0 To n - 1
                w = Math.Max(w, TextRenderer.MeasureText(GetRowCellDisplayText(h, c), d.Font).Width + 10)
            Next
            c.Width = w
        End Sub
        Public ReadOnly Property ViewRect As Rectangle
            Get
                Return If(GridControl Is Nothing, Rectangle.Empty, GridControl.ClientRectangle)
            End Get
        End Property
        Public Function GetViewInfo() As Global.DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo
            ' This stub returns a new object holding only the column panel height. DevExpress
            ' returns the view's calculated layout, with the bounds of its rows, cells and panels.
            Return New Global.DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo() With {.ColumnRowHeight = If(ColumnPanelRowHeight > 0, ColumnPanelRowHeight, 24)}
        End Function
#End Region

#Region "Rows and values"
        Private ReadOnly Property List As IList
            Get
                If GridControl Is Nothing OrElse GridControl.DataSource Is Nothing Then Return Nothing
                Return TryCast(ListBindingHelper.GetList(GridControl.DataSource), IList)
            End Get
        End Property
        Public ReadOnly Property RowCount As Integer
            Get
                Return If(List Is Nothing, 0, List.Count)
            End Get
        End Property
        ''' <summary>The list item (a DataRowView for table sources) at the row handle, Nothing for an invalid handle.</summary>
        Public Function GetRow(rowHandle As Integer) As Object
            Return If(rowHandle >= 0 AndAlso rowHandle < RowCount, List(rowHandle), Nothing)
        End Function
        Public Function GetDataRow(rowHandle As Integer) As DataRow
            Dim v = TryCast(GetRow(rowHandle), DataRowView)
            Return If(v Is Nothing, Nothing, v.Row)
        End Function
        ''' <summary>
        ''' In this stub, handles are list indexes, because the view has no sorting or grouping
        ''' between them. In DevExpress a sorted or grouped view maps handles to list rows, and
        ''' group rows have negative handles.
        ''' </summary>
        Public Function GetRowHandle(listSourceRowIndex As Integer) As Integer
            Return If(listSourceRowIndex >= 0 AndAlso listSourceRowIndex < RowCount, listSourceRowIndex, Global.DevExpress.XtraGrid.GridControl.InvalidRowHandle)
        End Function
        ''' <summary>
        ''' This returns the handle unchanged, since handles equal list indexes in this stub.
        ''' DevExpress maps the handle through the view's sort order.
        ''' </summary>
        Public Function ViewRowHandleToDataSourceIndex(rowHandle As Integer) As Integer
            Return rowHandle
        End Function
        Private Function UnboundData(rowHandle As Integer, col As Global.DevExpress.XtraGrid.Columns.GridColumn, isGet As Boolean, value As Object) As Object
            Dim e As New Global.DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs(col, rowHandle, GetRow(rowHandle), isGet, value)
            RaiseEvent CustomUnboundColumnData(Me, e)
            Return e.Value
        End Function
        Public Function GetRowCellValue(rowHandle As Integer, col As Global.DevExpress.XtraGrid.Columns.GridColumn) As Object
            If col Is Nothing OrElse GetRow(rowHandle) Is Nothing Then Return Nothing
            If col.UnboundType <> Global.DevExpress.Data.UnboundColumnType.Bound Then Return UnboundData(rowHandle, col, True, Nothing)
            Return GetRowCellValue(rowHandle, col.FieldName)
        End Function
        Public Function GetRowCellValue(rowHandle As Integer, fieldName As String) As Object
            Dim col = Columns(fieldName)
            If col IsNot Nothing AndAlso col.UnboundType <> Global.DevExpress.Data.UnboundColumnType.Bound Then Return GetRowCellValue(rowHandle, col)
            ' Bound values are read only from a DataRow in this stub, so a list of plain objects
            ' gives Nothing. DevExpress reads the field from any list item.
            Dim r = GetDataRow(rowHandle)
            Return If(r IsNot Nothing AndAlso r.Table.Columns.Contains(fieldName), r(fieldName), Nothing)
        End Function
        ''' <summary>The value's text (display format or lookup text), as CustomColumnDisplayText leaves it.</summary>
        Public Function GetRowCellDisplayText(rowHandle As Integer, col As Global.DevExpress.XtraGrid.Columns.GridColumn) As String
            Return If(col Is Nothing, "", DisplayText(rowHandle, col, GetRowCellValue(rowHandle, col)))
        End Function
        Public Function GetRowCellDisplayText(rowHandle As Integer, fieldName As String) As String
            Return GetRowCellDisplayText(rowHandle, Columns(fieldName))
        End Function
        Private Function DisplayText(rowHandle As Integer, col As Global.DevExpress.XtraGrid.Columns.GridColumn, value As Object) As String
            Dim e As New Global.DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs(col, value, col.FormatValue(value), rowHandle)
            RaiseEvent CustomColumnDisplayText(Me, e)
            Return If(e.DisplayText, "")
        End Function
        ''' <summary>Writes the value (to the data row, or through CustomUnboundColumnData) and raises CellValueChanged.</summary>
        Public Sub SetRowCellValue(rowHandle As Integer, col As Global.DevExpress.XtraGrid.Columns.GridColumn, value As Object)
            If col Is Nothing OrElse GetRow(rowHandle) Is Nothing Then Return
            If col.UnboundType <> Global.DevExpress.Data.UnboundColumnType.Bound Then
                UnboundData(rowHandle, col, False, value)
            Else
                ' In this stub a bound value is written only into a DataRow, so the row's list
                ' item must be a DataRowView. DevExpress sets the field on any list item.
                Dim r = GetDataRow(rowHandle), v = If(value, DBNull.Value)
                ' An equal value is not written again, so a ListChanged handler that sets values stops.
                If Not Equals(r(col.FieldName), v) Then r(col.FieldName) = v
            End If
            If rowHandle < Dgv.Rows.Count Then Dgv.InvalidateRow(rowHandle)
            RaiseEvent CellValueChanged(Me, New Global.DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs(rowHandle, col, value))
        End Sub
        Public Sub SetRowCellValue(rowHandle As Integer, fieldName As String, value As Object)
            SetRowCellValue(rowHandle, Columns(fieldName), value)
        End Sub
#End Region

#Region "Focus and selection"
        Public Property FocusedRowHandle As Integer
            Get
                If Dgv IsNot Nothing AndAlso Dgv.CurrentCell IsNot Nothing Then Return Dgv.CurrentCell.RowIndex
                Return If(RowCount = 0, Global.DevExpress.XtraGrid.GridControl.InvalidRowHandle, Math.Min(fRow, RowCount - 1))
            End Get
            Set(value As Integer)
                If RowCount = 0 Then Return
                fRow = Math.Max(0, Math.Min(value, RowCount - 1))
                SetCurrent(fRow, If(FocusedColumn, GetVisibleColumn(0)))
            End Set
        End Property
        Public Property FocusedColumn As Global.DevExpress.XtraGrid.Columns.GridColumn
            Get
                If Dgv IsNot Nothing AndAlso Dgv.CurrentCell IsNot Nothing Then Return ColumnOf(Dgv.CurrentCell.ColumnIndex)
                Return fCol
            End Get
            Set(value As Global.DevExpress.XtraGrid.Columns.GridColumn)
                fCol = value
                If RowCount > 0 Then SetCurrent(Math.Max(0, FocusedRowHandle), value)
            End Set
        End Property
        ''' <summary>Moves the current cell, keeping the cell selection as it was.</summary>
        Private Sub SetCurrent(rowHandle As Integer, col As Global.DevExpress.XtraGrid.Columns.GridColumn)
            Dim d = Dgv
            If d Is Nothing OrElse col Is Nothing OrElse col.DgvColumn Is Nothing OrElse Not col.DgvColumn.Visible OrElse rowHandle < 0 OrElse rowHandle >= d.Rows.Count Then Return
            If d.CurrentCell IsNot Nothing AndAlso d.CurrentCell.RowIndex = rowHandle AndAlso d.CurrentCell.ColumnIndex = col.DgvColumn.Index Then Return
            Dim kept = d.SelectedCells.Cast(Of DataGridViewCell)().ToList()
            selLock += 1
            Try
                d.CurrentCell = d(col.DgvColumn.Index, rowHandle)
                d.ClearSelection()
                For Each c In kept
                    c.Selected = True
                Next
            Catch ex As InvalidOperationException
                ' The DataGridView refuses to move while it commits or validates a cell.
            Finally
                selLock -= 1
            End Try
        End Sub
        Private Function Cell(rowHandle As Integer, col As Global.DevExpress.XtraGrid.Columns.GridColumn) As DataGridViewCell
            Dim d = Dgv
            If d Is Nothing OrElse col Is Nothing OrElse col.DgvColumn Is Nothing OrElse rowHandle < 0 OrElse rowHandle >= d.Rows.Count Then Return Nothing
            Return d.Rows(rowHandle).Cells(col.DgvColumn.Index)
        End Function
        Public Function IsCellSelected(rowHandle As Integer, col As Global.DevExpress.XtraGrid.Columns.GridColumn) As Boolean
            Dim c = Cell(rowHandle, col)
            Return c IsNot Nothing AndAlso c.Selected
        End Function
        ''' <summary>Selected cells ordered by row, then by visible column.</summary>
        Public Function GetSelectedCells() As Global.DevExpress.XtraGrid.Views.Base.GridCell()
            If Dgv Is Nothing Then Return New Global.DevExpress.XtraGrid.Views.Base.GridCell() {}
            Return (From c In Dgv.SelectedCells.Cast(Of DataGridViewCell)() Let col = ColumnOf(c.ColumnIndex) Where col IsNot Nothing AndAlso c.RowIndex >= 0
                    Order By c.RowIndex, c.OwningColumn.DisplayIndex Select New Global.DevExpress.XtraGrid.Views.Base.GridCell(c.RowIndex, col)).ToArray()
        End Function
        ''' <summary>Handles of the rows that hold selected cells.</summary>
        Public Function GetSelectedRows() As Integer()
            Return GetSelectedCells().Select(Function(c) c.RowHandle).Distinct().ToArray()
        End Function
        Public ReadOnly Property SelectedRowsCount As Integer
            Get
                Return GetSelectedRows().Length
            End Get
        End Property
        Public Sub SelectCell(rowHandle As Integer, col As Global.DevExpress.XtraGrid.Columns.GridColumn)
            SetSelected(rowHandle, col, rowHandle, col, True)
        End Sub
        ''' <summary>Selects the block between the two cells (rows and visible columns, either order).</summary>
        Public Sub SelectCells(startRow As Integer, startColumn As Global.DevExpress.XtraGrid.Columns.GridColumn, endRow As Integer, endColumn As Global.DevExpress.XtraGrid.Columns.GridColumn)
            SetSelected(startRow, startColumn, endRow, endColumn, True)
        End Sub
        Public Sub UnSelectCells(startRow As Integer, startColumn As Global.DevExpress.XtraGrid.Columns.GridColumn, endRow As Integer, endColumn As Global.DevExpress.XtraGrid.Columns.GridColumn)
            SetSelected(startRow, startColumn, endRow, endColumn, False)
        End Sub
        Private Sub SetSelected(r1 As Integer, c1 As Global.DevExpress.XtraGrid.Columns.GridColumn, r2 As Integer, c2 As Global.DevExpress.XtraGrid.Columns.GridColumn, value As Boolean)
            Dim vis = VisibleColumns, a = vis.IndexOf(c1), b = vis.IndexOf(c2)
            If Dgv Is Nothing OrElse a < 0 OrElse b < 0 Then Return
            selLock += 1
            Try
                For r = Math.Max(0, Math.Min(r1, r2)) To Math.Min(Dgv.Rows.Count - 1, Math.Max(r1, r2))
                    For i = Math.Min(a, b) To Math.Max(a, b)
                        Cell(r, vis(i)).Selected = value
                    Next
                Next
            Finally
                selLock -= 1
            End Try
            OnSelectionChanged()
        End Sub
        Public Sub SelectAll()
            If Dgv IsNot Nothing Then Dgv.SelectAll()
        End Sub
        Public Sub ClearSelection()
            If Dgv IsNot Nothing Then Dgv.ClearSelection()
        End Sub
        ''' <summary>Between BeginSelection and EndSelection, SelectionChanged is raised once at the end.</summary>
        Public Sub BeginSelection()
            selBatch += 1
        End Sub
        Public Sub EndSelection()
            selBatch = Math.Max(0, selBatch - 1)
            OnSelectionChanged()
        End Sub
        Private Sub OnSelectionChanged()
            If selLock = 0 AndAlso selBatch = 0 Then RaiseEvent SelectionChanged(Me, New Global.DevExpress.Data.SelectionChangedEventArgs())
        End Sub
#End Region

#Region "Editing"
        ''' <summary>The in-place editors are the DataGridView's own editing controls, which are not library editors, so there is none to return; IsEditing tells whether a cell is being edited.</summary>
        Public ReadOnly Property ActiveEditor As Global.DevExpress.XtraEditors.BaseEdit
            Get
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property IsEditing As Boolean
            Get
                Return Dgv IsNot Nothing AndAlso Dgv.IsCurrentCellInEditMode
            End Get
        End Property
        Public Sub ShowEditor()
            ' In this stub a lookup cell's list also drops down at once. DevExpress's ShowEditor
            ' only opens the editor and leaves its popup closed.
            If Dgv Is Nothing OrElse Not Dgv.BeginEdit(True) Then Return
            Dim cb = TryCast(Dgv.EditingControl, ComboBox)
            If cb IsNot Nothing Then cb.DroppedDown = True
        End Sub
        ''' <summary>Closes the editor, dropping its value.</summary>
        Public Sub HideEditor()
            If Not IsEditing Then Return
            Dgv.CancelEdit()
            Dgv.EndEdit()
        End Sub
        Public Sub CloseEditor()
            If IsEditing AndAlso PostEditor() Then Dgv.EndEdit()
        End Sub
        ''' <summary>Validates the editor's value and writes it to the cell; False when it is refused.</summary>
        Public Function PostEditor() As Boolean
            If Not IsEditing Then Return True
            Return ValidateEditor() AndAlso Dgv.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Function
        Public Function ValidateEditor() As Boolean
            If Not EditorModified() Then Return True
            Return ValidateValue(EditorValue(Dgv.CurrentCell.EditedFormattedValue))
        End Function
        Private Function EditorModified() As Boolean
            Return IsEditing AndAlso (Dgv.IsCurrentCellDirty OrElse (Dgv.EditingControl IsNot Nothing AndAlso Dgv.EditingControl.Text <> editStart))
        End Function
        ''' <summary>The editor's value: for a lookup, the key of the item picked.</summary>
        Private Function EditorValue(formatted As Object) As Object
            If TypeOf Dgv.CurrentCell Is Global.DevExpress.XtraGrid.LookupCell Then Return Global.DevExpress.XtraGrid.LookupCell.PickedValue(Dgv)
            Return If(PercentMask(ColumnOf(Dgv.CurrentCell.ColumnIndex)) AndAlso PercentValue(formatted) IsNot Nothing, PercentValue(formatted), formatted)
        End Function
        ''' <summary>A numeric edit mask ending in % edits a share as percent: 0.65 is edited as "65%", and "50" or "50%" gives 0.5.</summary>
        Friend Shared Function PercentMask(col As Global.DevExpress.XtraGrid.Columns.GridColumn) As Boolean
            Dim ri = If(col Is Nothing, Nothing, TryCast(col.ColumnEdit, Global.DevExpress.XtraEditors.Repository.RepositoryItemTextEdit))
            Return ri IsNot Nothing AndAlso ri.Mask.MaskType = Global.DevExpress.XtraEditors.Mask.MaskType.Numeric AndAlso ri.Mask.EditMask.EndsWith("%")
        End Function
        Friend Shared Function PercentValue(text As Object) As Object
            Dim d As Double
            Return If(Double.TryParse(Convert.ToString(text).Trim().TrimEnd("%"c), d), CObj(d / 100), Nothing)
        End Function
        ''' <summary>Raises ValidatingEditor, then InvalidValueException for a refused value, and acts on its ExceptionMode.</summary>
        Private Function ValidateValue(value As Object) As Boolean
            Dim a As New Global.DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs(value)
            RaiseEvent ValidatingEditor(Me, a)
            ' In this stub a handler's change to the arguments' Value is not used; the editor's
            ' own value is committed. DevExpress posts the Value the handler left.
            If a.Valid Then
                Dgv.CurrentCell.ErrorText = ""
                Return True
            End If
            Dim x As New Global.DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs(a.ErrorText, Nothing, value)
            RaiseEvent InvalidValueException(Me, x)
            Select Case x.ExceptionMode
                Case Global.DevExpress.XtraEditors.Controls.ExceptionMode.ThrowException : Throw New ArgumentException(x.ErrorText)
                Case Global.DevExpress.XtraEditors.Controls.ExceptionMode.DisplayError : SetCellError(Dgv.CurrentCell, x.ErrorText)
                Case Global.DevExpress.XtraEditors.Controls.ExceptionMode.Ignore
                    Dgv.CancelEdit()
                    Return True
            End Select
            Return False
        End Function
        ''' <summary>Raises ValidateRow for a row edited through the grid, then InvalidRowException when it is refused.</summary>
        Private Function EndRowEdit(rowHandle As Integer) As Boolean
            Dim drv = TryCast(GetRow(rowHandle), DataRowView)
            If drv Is Nothing OrElse (dirtyRow <> rowHandle AndAlso Not drv.IsEdit) Then Return True
            Dim e As New Global.DevExpress.XtraGrid.Views.Base.ValidateRowEventArgs(rowHandle, drv)
            RaiseEvent ValidateRow(Me, e)
            If e.Valid Then
                If drv.IsEdit Then drv.EndEdit()
                dirtyRow = -1
                Return True
            End If
            Dim x As New Global.DevExpress.XtraGrid.Views.Base.InvalidRowExceptionEventArgs(e.ErrorText, drv)
            RaiseEvent InvalidRowException(Me, x)
            Select Case x.ExceptionMode
                Case Global.DevExpress.XtraEditors.Controls.ExceptionMode.ThrowException : Throw New ArgumentException(x.ErrorText)
                Case Global.DevExpress.XtraEditors.Controls.ExceptionMode.DisplayError : MessageBox.Show(x.ErrorText, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Case Global.DevExpress.XtraEditors.Controls.ExceptionMode.Ignore
                    CancelUpdateCurrentRow()
                    Return True
            End Select
            Return False
        End Function
        ''' <summary>Validates the focused row if it was edited through the grid; False when it is refused.</summary>
        Public Function UpdateCurrentRow() As Boolean
            Return EndRowEdit(FocusedRowHandle)
        End Function
        ''' <summary>Closes the editor and drops the row's pending edit (values already written to the row stay).</summary>
        Public Sub CancelUpdateCurrentRow()
            HideEditor()
            Dim drv = TryCast(GetRow(FocusedRowHandle), DataRowView)
            If drv IsNot Nothing AndAlso drv.IsEdit Then drv.CancelEdit()
            dirtyRow = -1
        End Sub
        ''' <summary>Shows the error icon on the cell, and the text at the editor while the cell is edited.</summary>
        Private Sub SetCellError(c As DataGridViewCell, text As String)
            If c Is Nothing Then Return
            c.ErrorText = text
            errCells.Add(c)
            If IsEditing AndAlso Dgv.EditingControl IsNot Nothing Then
                editError = c
                errorTip.Show(text, Dgv.EditingControl, 0, Dgv.EditingControl.Height, 3000)
            End If
        End Sub
        ''' <summary>An edit that ended leaves no editor error.</summary>
        Friend Sub EditEnded()
            If editError Is Nothing OrElse IsEditing Then Return
            editError.ErrorText = ""
            editError = Nothing
        End Sub
        ''' <summary>Shows an error on the focused row's cell of the column (its row header when col is Nothing).</summary>
        Public Sub SetColumnError(col As Global.DevExpress.XtraGrid.Columns.GridColumn, errorText As String)
            Dim h = FocusedRowHandle
            If Dgv Is Nothing OrElse h < 0 OrElse h >= Dgv.Rows.Count Then Return
            SetCellError(If(col Is Nothing, Dgv.Rows(h).HeaderCell, Cell(h, col)), errorText)
        End Sub
        Public Sub ClearColumnErrors()
            For Each c In errCells
                c.ErrorText = ""
            Next
            errCells.Clear()
        End Sub
        Public ReadOnly Property HasColumnErrors As Boolean
            Get
                Return errCells.Any(Function(c) c.ErrorText <> "")
            End Get
        End Property
#End Region

#Region "Hit test"
        ''' <summary>What is at a point of the grid control.</summary>
        Public Function CalcHitInfo(pt As Point) As Global.DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
            Dim d = Dgv, kind = 0, row = Global.DevExpress.XtraGrid.GridControl.InvalidRowHandle
            Dim col As Global.DevExpress.XtraGrid.Columns.GridColumn = Nothing
            If d IsNot Nothing Then
                Dim p As New Point(pt.X - d.Left, pt.Y - d.Top)
                ' In this stub, points outside the DataGridView, such as the group panel and
                ' footer, give None. DevExpress reports the group panel or footer for those
                ' points.
                If d.ClientRectangle.Contains(p) Then
                    Dim t = d.HitTest(p.X, p.Y)
                    col = ColumnOf(t.ColumnIndex)
                    Select Case t.Type
                        Case DataGridViewHitTestType.Cell
                            kind = 4 : row = t.RowIndex
                        Case DataGridViewHitTestType.RowHeader
                            kind = 5 : row = t.RowIndex
                        Case DataGridViewHitTestType.TopLeftHeader
                            kind = If(p.Y < BandHeight, 8, 3)
                        Case DataGridViewHitTestType.ColumnHeader
                            Dim r = d.GetColumnDisplayRectangle(t.ColumnIndex, False)
                            kind = If(p.Y < BandHeight, 7, If(p.X >= r.Right - 4, 2, 1))
                            If kind = 1 AndAlso p.X <= r.Left + 2 AndAlso col.VisibleIndex > 0 Then
                                kind = 2 ' the right edge of the column before
                                col = GetVisibleColumn(col.VisibleIndex - 1)
                            End If
                        Case Else
                            kind = If(p.Y >= If(d.ColumnHeadersVisible, d.ColumnHeadersHeight, 0), 6, 0)
                    End Select
                End If
            End If
            Dim hi = NewHitInfo(col)
            hi.Kind = kind
            hi.Column = If(kind = 7 OrElse kind = 8, Nothing, col)
            hi.RowHandle = row
            Return hi
        End Function
        Friend Overridable Function NewHitInfo(col As Global.DevExpress.XtraGrid.Columns.GridColumn) As Global.DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
            Return New Global.DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo()
        End Function
#End Region

#Region "Painting"
        Friend Overridable ReadOnly Property BandHeight As Integer
            Get
                Return 0
            End Get
        End Property
        Friend ReadOnly Property GroupPanelHeight As Integer
            Get
                ' The group panel height is fixed at 36 pixels and the footer's below at 34.
                ' DevExpress derives both heights from the panel appearances.
                Return If(OptionsView.ShowGroupPanel, 36, 0)
            End Get
        End Property
        Friend ReadOnly Property FooterHeight As Integer
            Get
                Return If(OptionsView.ShowFooter, 34, 0)
            End Get
        End Property
        Friend Shared Sub DrawText(g As Graphics, text As String, app As Global.DevExpress.Utils.AppearanceObject, r As Rectangle, defaultFont As Font)
            Using f = app.GetStringFormat(), b As New SolidBrush(If(app.ForeColor.IsEmpty, SystemColors.ControlText, app.ForeColor))
                g.DrawString(text, If(app.Options.UseFont, app.Font, defaultFont), b, Rectangle.Inflate(r, -3, -1), f)
            End Using
        End Sub
        Friend Shared Sub DrawPanel(g As Graphics, r As Rectangle, back As Color)
            Using b As New SolidBrush(back)
                g.FillRectangle(b, r)
            End Using
            ControlPaint.DrawBorder(g, r, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End Sub
        ''' <summary>Group panel above and footer below the rows, drawn on the grid control.</summary>
        Friend Sub PaintPanels(g As Graphics)
            Dim w = GridControl.Width
            If OptionsView.ShowGroupPanel Then
                Dim a As New Global.DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs(g, New Rectangle(0, 0, w, GroupPanelHeight), Appearance.GroupPanel)
                RaiseEvent CustomDrawGroupPanel(Me, a)
                If Not a.Handled Then
                    DrawPanel(g, a.Bounds, SystemColors.ControlLight)
                    ' An empty GroupPanelText draws no text in this stub. DevExpress shows its
                    ' default group panel prompt instead.
                    DrawText(g, GroupPanelText, a.Appearance, a.Bounds, GridControl.Font)
                End If
            End If
            If OptionsView.ShowFooter Then
                Dim a As New Global.DevExpress.XtraGrid.Views.Base.RowObjectCustomDrawEventArgs(g, New Rectangle(0, GridControl.Height - FooterHeight, w, FooterHeight), Appearance.FooterPanel)
                RaiseEvent CustomDrawFooter(Me, a)
                If Not a.Handled Then DrawPanel(g, a.Bounds, SystemColors.Control)
            End If
        End Sub
        ''' <summary>Drawn over the DataGridView after it painted: the empty-grid foreground (a banded view adds its bands).</summary>
        Friend Overridable Sub PaintOver(g As Graphics)
            If RowCount > 0 Then Return
            Dim top = If(Dgv.ColumnHeadersVisible, Dgv.ColumnHeadersHeight, 0)
            RaiseEvent CustomDrawEmptyForeground(Me, New Global.DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs(g, New Rectangle(0, top, Dgv.ClientSize.Width, Math.Max(0, Dgv.ClientSize.Height - top)), New Global.DevExpress.Utils.AppearanceObject()))
        End Sub
#End Region

#Region "DataGridView events"
        Friend Overrides Sub Attach()
            Dim d = Dgv
            If attached OrElse d Is Nothing Then Return
            attached = True
            AddHandler d.CellFormatting, AddressOf OnCellFormatting
            AddHandler d.CellPainting, AddressOf OnCellPainting
            AddHandler d.CellBeginEdit, AddressOf OnCellBeginEdit
            AddHandler d.CellEndEdit, Sub() EditEnded()
            AddHandler d.CellValidating, AddressOf OnCellValidating
            AddHandler d.CellValueChanged, AddressOf OnCellValueChanged
            AddHandler d.CurrentCellDirtyStateChanged, AddressOf OnDirtyStateChanged
            AddHandler d.CurrentCellChanged, AddressOf OnCurrentCellChanged
            AddHandler d.SelectionChanged, Sub() OnSelectionChanged()
            AddHandler d.ColumnWidthChanged, AddressOf OnColumnWidthChanged
            AddHandler d.DataError, AddressOf OnDataError
            AddHandler d.EditingControlShowing, AddressOf OnEditingControlShowing
            ' In this stub the result is dropped and the row-validation event is never cancelled,
            ' so a row that ValidateRow refuses can still be left. DevExpress keeps the focus on
            ' that row until it is corrected or its changes are dropped.
            AddHandler d.RowValidating, Sub(s, e) EndRowEdit(e.RowIndex)
            AddHandler d.Scroll, Sub() d.Invalidate()
            AddHandler d.DataBindingComplete, Sub() GridControl.Invalidate()
            ApplyOptions()
        End Sub
        ''' <summary>Supplies the display text (raw text while the cell is edited) and the colours from RowCellStyle.</summary>
        Private Sub OnCellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            Dim col = ColumnOf(e.ColumnIndex)
            If col Is Nothing OrElse e.RowIndex < 0 OrElse e.RowIndex >= RowCount Then Return
            Dim v = If(col.UnboundType = Global.DevExpress.Data.UnboundColumnType.Bound, e.Value, GetRowCellValue(e.RowIndex, col))
            ' A data row's error shows as the error icon in its indicator, its text as the tip.
            Dim rowError = If(GetDataRow(e.RowIndex)?.RowError, "")
            If Dgv.Rows(e.RowIndex).ErrorText <> rowError Then Dgv.Rows(e.RowIndex).ErrorText = rowError
            If col.DgvKind = 1 Then
                If col.UnboundType <> Global.DevExpress.Data.UnboundColumnType.Bound Then e.Value = v
            ElseIf col.DgvKind = 0 AndAlso Dgv.IsCurrentCellInEditMode AndAlso Dgv.CurrentCell.RowIndex = e.RowIndex AndAlso Dgv.CurrentCell.ColumnIndex = e.ColumnIndex Then
                e.Value = If(v Is Nothing OrElse v Is DBNull.Value, "", If(PercentMask(col), Math.Round(CDbl(v) * 100, 10) & "%", Convert.ToString(v)))
                e.FormattingApplied = True
            Else
                e.Value = DisplayText(e.RowIndex, col, v)
                e.FormattingApplied = True
            End If
            ' In this stub each cell gets a new, empty appearance, so a handler sees no colours
            ' from the view or column. In DevExpress, e.Appearance starts from the cell's current
            ' appearance.
            Dim app As New Global.DevExpress.Utils.AppearanceObject()
            RaiseEvent RowCellStyle(Me, New RowCellStyleEventArgs(e.RowIndex, col, v, app))
            Dim st = e.CellStyle
            Select Case col.AppearanceCell.TextOptions.HAlignment
                Case Global.DevExpress.Utils.HorzAlignment.Center : st.Alignment = DataGridViewContentAlignment.MiddleCenter
                Case Global.DevExpress.Utils.HorzAlignment.Far : st.Alignment = DataGridViewContentAlignment.MiddleRight
                Case Global.DevExpress.Utils.HorzAlignment.Near : st.Alignment = DataGridViewContentAlignment.MiddleLeft
            End Select
            If Not app.BackColor.IsEmpty Then
                st.BackColor = app.BackColor
                st.SelectionBackColor = app.BackColor
            End If
            If Not app.ForeColor.IsEmpty Then st.ForeColor = app.ForeColor
            If Not app.BackColor.IsEmpty OrElse Not app.ForeColor.IsEmpty Then st.SelectionForeColor = st.ForeColor
        End Sub
        ''' <summary>Draws the column headers (below the band row) after CustomDrawColumnHeader.</summary>
        Private Sub OnCellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs)
            If e.RowIndex <> -1 OrElse e.ColumnIndex < 0 Then Return
            Dim col = ColumnOf(e.ColumnIndex), bh = BandHeight
            Dim r As New Rectangle(e.CellBounds.X, e.CellBounds.Y + bh, e.CellBounds.Width, e.CellBounds.Height - bh)
            Dim a As New ColumnHeaderCustomDrawEventArgs(e.Graphics, r, Appearance.HeaderPanel, col)
            RaiseEvent CustomDrawColumnHeader(Me, a)
            If a.Handled Then
                Using b As New SolidBrush(Dgv.BackgroundColor)
                    e.Graphics.FillRectangle(b, e.CellBounds)
                End Using
            Else
                e.PaintBackground(e.CellBounds, False)
                DrawText(e.Graphics, If(col Is Nothing, "", col.HeaderText), Appearance.HeaderPanel, r, Dgv.ColumnHeadersDefaultCellStyle.Font)
            End If
            e.Handled = True
        End Sub
        ''' <summary>Editing starts only in an editable column and when ShowingEditor does not cancel it.</summary>
        Private Sub OnCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
            Dim col = ColumnOf(e.ColumnIndex)
            If col Is Nothing OrElse col.ReadOnly OrElse Not col.OptionsColumn.AllowEdit OrElse Not OptionsBehavior.Editable Then
                e.Cancel = True
                Return
            End If
            Dim a As New System.ComponentModel.CancelEventArgs()
            RaiseEvent ShowingEditor(Me, a)
            e.Cancel = a.Cancel
            listArmed = False
            lastCell = Dgv(e.ColumnIndex, e.RowIndex) ' an unchanged value written back is no change
            lastValue = lastCell.Value
        End Sub
        ''' <summary>Also when the editor is left for another cell or a button, where Mono hands the value already parsed (150% as 1.5): the editor's own text is checked.
        ''' A refusal the handler would throw has no caller here (a form closing during a history update): the edit stays open.</summary>
        Private Sub OnCellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs)
            Try
                If EditorModified() AndAlso Not ValidateValue(EditorValue(Dgv.CurrentCell.EditedFormattedValue)) Then e.Cancel = True
            Catch ex As ArgumentException
                e.Cancel = True
            End Try
        End Sub
        ''' <summary>A value written by the grid's editor: unbound columns get it through CustomUnboundColumnData; CellValueChanged follows once per value.</summary>
        Private Sub OnCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
            Dim col = ColumnOf(e.ColumnIndex)
            If col Is Nothing OrElse e.RowIndex < 0 OrElse syncing Then Return
            Dim c = Dgv(e.ColumnIndex, e.RowIndex), v = c.Value
            If c Is lastCell AndAlso Equals(v, lastValue) Then Return
            lastCell = c
            lastValue = v
            If col.UnboundType <> Global.DevExpress.Data.UnboundColumnType.Bound Then UnboundData(e.RowIndex, col, False, v)
            dirtyRow = e.RowIndex
            RaiseEvent CellValueChanged(Me, New Global.DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs(e.RowIndex, col, v))
            Dgv.InvalidateRow(e.RowIndex)
        End Sub
        ''' <summary>Raises CellValueChanging while a cell's editor changes.</summary>
        Private Sub OnDirtyStateChanged(sender As Object, e As EventArgs)
            Dim cur = Dgv.CurrentCell
            Dim col = If(cur Is Nothing OrElse Not Dgv.IsCurrentCellDirty, Nothing, ColumnOf(cur.ColumnIndex))
            If col IsNot Nothing Then RaiseEvent CellValueChanging(Me, New Global.DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs(cur.RowIndex, col, cur.EditedFormattedValue))
        End Sub
        ''' <summary>Opens a lookup list on the cell's item, in a binding context of its own (else it opens on the item
        ''' another cell picked); once open, a pick in it raises the repository item's EditValueChanged and posts the value.</summary>
        Private Sub OnEditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
            Dim cb = TryCast(e.Control, ComboBox)
            If cb IsNot Nothing Then
                RemoveHandler cb.SelectedIndexChanged, AddressOf OnListPicked
                AddHandler cb.SelectedIndexChanged, AddressOf OnListPicked
                cb.BindingContext = New BindingContext()
                cb.SelectedIndex = -1
                Dim v = Dgv.CurrentCell.Value
                If v IsNot Nothing AndAlso v IsNot DBNull.Value Then cb.SelectedValue = v
                listArmed = True
                cb.BeginInvoke(New MethodInvoker(AddressOf cb.Focus))
            End If
            editStart = e.Control.Text
            RemoveHandler e.Control.Leave, AddressOf OnEditorLeft
            AddHandler e.Control.Leave, AddressOf OnEditorLeft
        End Sub
        ''' <summary>When the editor goes, the DataGridView takes the focus back unless another control took it (Mono leaves it nowhere).</summary>
        Private Sub OnEditorLeft(sender As Object, e As EventArgs)
            Dgv.BeginInvoke(New MethodInvoker(
                Sub()
                    EditEnded()
                    Dim f = Dgv.FindForm()
                    If Not IsEditing AndAlso Not Dgv.Focused AndAlso f IsNot Nothing AndAlso (f.ActiveControl Is Nothing OrElse f.ActiveControl Is GridControl) Then Dgv.Focus()
                End Sub))
        End Sub
        Private Sub OnListPicked(sender As Object, e As EventArgs)
            Dim col = If(listArmed AndAlso IsEditing AndAlso sender Is Dgv.EditingControl, ColumnOf(Dgv.CurrentCell.ColumnIndex), Nothing)
            If col Is Nothing OrElse col.DgvKind <> 2 Then Return
            Dgv.NotifyCurrentCellDirty(True)
            Dgv.BeginInvoke(New MethodInvoker(Sub() EditorValueChanged(col)))
        End Sub
        Private Sub EditorValueChanged(col As Global.DevExpress.XtraGrid.Columns.GridColumn)
            If Not IsEditing Then Return
            DirectCast(col.ColumnEdit, Global.DevExpress.XtraEditors.Repository.RepositoryItemGridLookUpEdit).RaiseEditValueChanged(If(CObj(Dgv.EditingControl), Dgv))
            PostEditor()
        End Sub
        Private Sub OnCurrentCellChanged(sender As Object, e As EventArgs)
            Dim c = Dgv.CurrentCell
            If c IsNot Nothing Then
                fRow = c.RowIndex
                fCol = ColumnOf(c.ColumnIndex)
            End If
            lastCell = Nothing
            EditEnded()
            Dgv.Invalidate() ' RowCellStyle colours the focused row
        End Sub
        Private Sub OnColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs)
            Dim col = TryCast(e.Column.Tag, Global.DevExpress.XtraGrid.Columns.GridColumn)
            If col Is Nothing OrElse syncing Then Return
            RaiseEvent ColumnWidthChanged(Me, New Global.DevExpress.XtraGrid.Views.Base.ColumnEventArgs(col))
            Dgv.Invalidate()
        End Sub
        ''' <summary>A value the cell cannot take is reported through InvalidValueException; other data errors are ignored.</summary>
        Private Sub OnDataError(sender As Object, e As DataGridViewDataErrorEventArgs)
            e.ThrowException = False
            If (e.Context And DataGridViewDataErrorContexts.Commit) = 0 OrElse e.Exception Is Nothing OrElse Dgv.CurrentCell Is Nothing Then Return
            Dim x As New Global.DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs(e.Exception.Message, e.Exception, Dgv.CurrentCell.EditedFormattedValue)
            RaiseEvent InvalidValueException(Me, x)
            If x.ExceptionMode = Global.DevExpress.XtraEditors.Controls.ExceptionMode.ThrowException Then Throw e.Exception
            If x.ExceptionMode = Global.DevExpress.XtraEditors.Controls.ExceptionMode.DisplayError Then SetCellError(Dgv.CurrentCell, x.ErrorText)
            If x.ExceptionMode = Global.DevExpress.XtraEditors.Controls.ExceptionMode.Ignore Then Dgv.CancelEdit() Else e.Cancel = True
        End Sub
        ''' <summary>Raises the view's mouse event (grid control coordinates); True when the DataGridView must not handle it:
        ''' a handler set Handled, a right click (it keeps focus and selection for the context menu), or a double
        ''' click on a column edge, which fits that column after DoubleClick.</summary>
        Friend Function RaiseMouse(kind As Integer, e As MouseEventArgs) As Boolean
            Dim a As New Global.DevExpress.Utils.DXMouseEventArgs(e)
            Select Case kind
                Case 0 : RaiseEvent MouseDown(Me, a)
                Case 1 : RaiseEvent MouseUp(Me, a)
                Case 2 : RaiseEvent MouseMove(Me, a)
                Case Else : RaiseEvent DoubleClick(Me, a)
            End Select
            If a.Handled OrElse kind = 1 OrElse kind = 2 Then Return a.Handled
            Dim hi = CalcHitInfo(e.Location)
            If kind = 3 AndAlso hi.Kind = 2 Then hi.Column.BestFit()
            Return e.Button = MouseButtons.Right OrElse (hi.Kind = 2 AndAlso e.Clicks > 1)
        End Function
        ''' <summary>A left click in the focused check box cell of an editable column flips the value (the editor shows on
        ''' a click in the focused cell; the DataGridView's own check boxes are read-only: Mono writes the old value
        ''' back when the cell is left).</summary>
        Friend Sub AfterMouseDown(e As MouseEventArgs, focused As DataGridViewCell)
            Dim hi = CalcHitInfo(e.Location), col = hi.Column
            If e.Button <> MouseButtons.Left OrElse hi.Kind <> 4 OrElse col.DgvKind <> 1 OrElse focused Is Nothing OrElse focused.RowIndex <> hi.RowHandle OrElse focused.OwningColumn IsNot col.DgvColumn OrElse col.ReadOnly OrElse Not col.OptionsColumn.AllowEdit OrElse Not OptionsBehavior.Editable Then Return
            Dim a As New System.ComponentModel.CancelEventArgs()
            RaiseEvent ShowingEditor(Me, a)
            If a.Cancel Then Return
            Dim v = GetRowCellValue(hi.RowHandle, col)
            SetRowCellValue(hi.RowHandle, col, Not (TypeOf v Is Boolean AndAlso CBool(v)))
            dirtyRow = hi.RowHandle
            Dim ri = TryCast(col.ColumnEdit, Global.DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit)
            If ri IsNot Nothing Then ri.RaiseEditValueChanged(Dgv)
        End Sub
#End Region
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
    Public Enum GridHitTest
        [None] = 0
        [Column] = 1
        [ColumnEdge] = 2
        [ColumnButton] = 3
        [RowCell] = 4
        [RowIndicator] = 5
        [EmptyRow] = 6
    End Enum
    Public Class GridHitInfo
        Friend Kind As Integer
        Public Property Column As Global.DevExpress.XtraGrid.Columns.GridColumn
        Public Property RowHandle As Integer = Global.DevExpress.XtraGrid.GridControl.InvalidRowHandle
        Public ReadOnly Property HitTest As GridHitTest
            Get
                Return If(Kind <= GridHitTest.EmptyRow, CType(Kind, GridHitTest), GridHitTest.None)
            End Get
        End Property
    End Class
    Public Class GridViewInfo
        Public Property ColumnRowHeight As Integer
    End Class
    Public Class GridCellInfo
        Public Property CellValueRect As Rectangle
        Public Property Editor As Global.DevExpress.XtraEditors.Repository.RepositoryItem
        ''' <summary>The cell's display text.</summary>
        Public Property ViewInfo As Object
    End Class
    Public Class GridRowInfo
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.Drawing
    Public Class GridViewDrawArgs
        Public Sub New(cache As Global.DevExpress.Utils.Drawing.GraphicsCache, viewInfo As Global.DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo, bounds As Rectangle)
            Me.Cache = cache
            Me.ViewInfo = viewInfo
            Me.Bounds = bounds
        End Sub
        Public ReadOnly Property Cache As Global.DevExpress.Utils.Drawing.GraphicsCache
        Public ReadOnly Property ViewInfo As Global.DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo
        Public ReadOnly Property Bounds As Rectangle
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.BandedGrid
    Public Class BandedGridColumn
        Inherits Global.DevExpress.XtraGrid.Columns.GridColumn
        Private band As GridBand
        Public Property OwnerBand As GridBand
            Get
                Return band
            End Get
            Set(value As GridBand)
                band = value
                If View IsNot Nothing Then View.LayoutDirty()
            End Set
        End Property
    End Class
    Public Class GridBand
        Inherits Global.System.ComponentModel.Component
        Friend View As BandedGridView
        Private fCaption As String = "", fVisible As Boolean = True
        Public Property Name As String = ""
        Public Property Caption As String
            Get
                Return fCaption
            End Get
            Set(value As String)
                fCaption = If(value, "")
                If View IsNot Nothing Then View.RefreshData()
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return fVisible
            End Get
            Set(value As Boolean)
                If fVisible = value Then Return
                fVisible = value
                If View IsNot Nothing Then View.LayoutChanged()
            End Set
        End Property
        ''' <summary>The band's columns (hidden ones too) in display order.</summary>
        Public ReadOnly Property Columns As GridBandColumnCollection
            Get
                ' In this stub the collection is built anew on each read and is read-only.
                ' DevExpress keeps one collection per band, and its Add puts a column into the
                ' band.
                Return New GridBandColumnCollection(Me, If(View Is Nothing, New List(Of BandedGridColumn)(), View.order.OfType(Of BandedGridColumn)().Where(Function(c) c.OwnerBand Is Me).ToList()))
            End Get
        End Property
    End Class
    Public Class GridBandColumnCollection
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of BandedGridColumn)
        Private ReadOnly band As GridBand
        Friend Sub New(owner As GridBand, cols As List(Of BandedGridColumn))
            MyBase.New(cols)
            band = owner
        End Sub
        ''' <summary>Puts the column at the position within the band (past the end: last).</summary>
        Public Sub MoveTo(position As Integer, col As BandedGridColumn)
            Dim v = band.View
            If v Is Nothing Then Return
            v.order.Remove(col)
            Dim others = Items.Where(Function(c) c IsNot col).ToList()
            If position >= others.Count Then
                v.order.Insert(If(others.Count = 0, v.order.Count, v.order.IndexOf(others(others.Count - 1)) + 1), col)
            Else
                v.order.Insert(v.order.IndexOf(others(Math.Max(0, position))), col)
            End If
            col.OwnerBand = band
        End Sub
    End Class
    Public Class GridBandCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridBand)
        Private ReadOnly view As BandedGridView
        Friend Sub New(owner As BandedGridView)
            view = owner
        End Sub
        Default Public Overloads ReadOnly Property Item(name As String) As GridBand
            Get
                Return Me.FirstOrDefault(Function(b) b.Name = name)
            End Get
        End Property
        Public Overloads Function Add() As GridBand
            Dim b As New GridBand()
            Add(b)
            Return b
        End Function
        Public Sub MoveTo(index As Integer, band As GridBand)
            Remove(band)
            Insert(Math.Max(0, Math.Min(index, Count)), band)
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As GridBand)
            MyBase.InsertItem(index, item)
            item.View = view
            view.LayoutDirty()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            view.LayoutDirty()
        End Sub
    End Class
    Public Class BandHeaderCustomDrawEventArgs
        Inherits Global.DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs
        Public Sub New(graphics As Graphics, bounds As Rectangle, appearance As Global.DevExpress.Utils.AppearanceObject, band As GridBand)
            MyBase.New(graphics, bounds, appearance)
            Me.Band = band
        End Sub
        Public ReadOnly Property Band As GridBand
    End Class

    Public Class BandedGridView
        Inherits Global.DevExpress.XtraGrid.Views.Grid.GridView
        Public Event CustomDrawBandHeader(sender As Object, e As BandHeaderCustomDrawEventArgs)
        Public ReadOnly Property Bands As GridBandCollection
        Public Property BandPanelRowHeight As Integer = -1
        Public Sub New()
            Bands = New GridBandCollection(Me)
        End Sub
        Friend Overrides Function CreateColumn() As Global.DevExpress.XtraGrid.Columns.GridColumn
            Return New BandedGridColumn()
        End Function
        ''' <summary>With bands, only columns of visible bands show, grouped by band in band order.</summary>
        Friend Overrides Function ComputeVisible() As List(Of Global.DevExpress.XtraGrid.Columns.GridColumn)
            If Bands.Count = 0 Then Return MyBase.ComputeVisible()
            Return order.OfType(Of BandedGridColumn)().Where(Function(c) c.Visible AndAlso c.OwnerBand IsNot Nothing AndAlso c.OwnerBand.Visible AndAlso Bands.Contains(c.OwnerBand)).
                OrderBy(Function(c) Bands.IndexOf(c.OwnerBand)).Cast(Of Global.DevExpress.XtraGrid.Columns.GridColumn)().ToList()
        End Function
        Friend Overrides Function SamePeers(a As Global.DevExpress.XtraGrid.Columns.GridColumn, b As Global.DevExpress.XtraGrid.Columns.GridColumn) As Boolean
            Dim band = DirectCast(b, BandedGridColumn).OwnerBand
            Return band Is Nothing OrElse Not Bands.Contains(band) OrElse DirectCast(a, BandedGridColumn).OwnerBand Is band
        End Function
        Public Shadows Function CalcHitInfo(pt As Point) As Global.DevExpress.XtraGrid.Views.BandedGrid.ViewInfo.BandedGridHitInfo
            Return DirectCast(MyBase.CalcHitInfo(pt), Global.DevExpress.XtraGrid.Views.BandedGrid.ViewInfo.BandedGridHitInfo)
        End Function
        Friend Overrides Function NewHitInfo(col As Global.DevExpress.XtraGrid.Columns.GridColumn) As Global.DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
            Return New Global.DevExpress.XtraGrid.Views.BandedGrid.ViewInfo.BandedGridHitInfo() With {.Band = If(TryCast(col, BandedGridColumn) Is Nothing, Nothing, DirectCast(col, BandedGridColumn).OwnerBand)}
        End Function
        Friend Overrides ReadOnly Property BandHeight As Integer
            Get
                ' In this stub the band row defaults to a fixed 22 pixels. DevExpress measures it
                ' from the band appearance when BandPanelRowHeight is -1.
                Return If(OptionsView.ShowBands AndAlso Bands.Any(Function(b) b.Visible), If(BandPanelRowHeight > 0, BandPanelRowHeight, 22), 0)
            End Get
        End Property
        ''' <summary>Draws each band's header across its columns, after CustomDrawBandHeader.</summary>
        Friend Overrides Sub PaintOver(g As Graphics)
            Dim d = Dgv, bh = BandHeight
            If bh > 0 AndAlso d.ColumnHeadersVisible Then
                For Each b In Bands
                    Dim r = Rectangle.Empty
                    For Each c In VisibleColumns.OfType(Of BandedGridColumn)().Where(Function(x) x.OwnerBand Is b)
                        Dim cr = d.GetColumnDisplayRectangle(c.DgvColumn.Index, False)
                        If cr.Width > 0 Then r = If(r.IsEmpty, cr, Rectangle.Union(r, cr))
                    Next
                    If r.IsEmpty Then Continue For
                    Dim a As New BandHeaderCustomDrawEventArgs(g, New Rectangle(r.X, 0, r.Width, bh), Appearance.BandPanel, b)
                    RaiseEvent CustomDrawBandHeader(Me, a)
                    If a.Handled Then
                        Using br As New SolidBrush(d.BackgroundColor)
                            g.FillRectangle(br, a.Bounds)
                        End Using
                    Else
                        DrawPanel(g, a.Bounds, d.ColumnHeadersDefaultCellStyle.BackColor)
                        DrawText(g, b.Caption, Appearance.BandPanel, a.Bounds, d.ColumnHeadersDefaultCellStyle.Font)
                    End If
                Next
            End If
            MyBase.PaintOver(g)
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
    Public Enum BandedGridHitTest
        [None] = 0
        [Column] = 1
        [ColumnEdge] = 2
        [ColumnButton] = 3
        [RowCell] = 4
        [RowIndicator] = 5
        [EmptyRow] = 6
        [Band] = 7
        [BandButton] = 8
    End Enum
    Public Class BandedGridHitInfo
        Inherits Global.DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
        Public Property Band As Global.DevExpress.XtraGrid.Views.BandedGrid.GridBand
        Public Shadows ReadOnly Property HitTest As BandedGridHitTest
            Get
                Return CType(Kind, BandedGridHitTest)
            End Get
        End Property
    End Class
End Namespace

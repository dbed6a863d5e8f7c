' Stand-in for the UI library's pivot grid (DevExpress.XtraPivotGrid.PivotGridControl), which no registry serves.
' It groups the rows of its data source by the row and column fields, sums the data fields (with totals and
' grand totals) and shows the result in a read-only DataGridView. A strip of field buttons above it lets the
' user drag fields between the filter, column, row and data areas or to the hidden list, and open a field's
' filter list. The exports are in XtraPivotGrid.Export.vb.

Namespace DevExpress.XtraPivotGrid
    Partial Public Class PivotGridControl
        Inherits Global.System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Public Event AsyncOperationCompleted()
        Public Event AsyncOperationStarting()
        Public Event CustomCellDisplayText(sender As Object, e As PivotCellDisplayTextEventArgs)
        Public Event CustomCellValue(sender As Object, e As PivotCellValueEventArgs)
        Public Event CustomDrawCell(sender As Object, e As PivotCustomDrawCellEventArgs)
        Public Event CustomDrawFieldValue(sender As Object, e As PivotCustomDrawFieldValueEventArgs)
        Public Event CustomFieldSort(sender As Object, e As PivotGridCustomFieldSortEventArgs)
        Public Event CustomUnboundFieldData(sender As Object, e As CustomFieldDataEventArgs)
        Public Event FieldAreaChanged(sender As Object, e As PivotFieldEventArgs)
        Public Event FieldAreaChanging(sender As Object, e As PivotAreaChangingEventArgs)
        Public Event FieldFilterChanged(sender As Object, e As PivotFieldEventArgs)
        Public Event FieldFilterChanging(sender As Object, e As PivotFieldFilterChangingEventArgs)
        Public Event FieldValueDisplayText(sender As Object, e As PivotFieldDisplayTextEventArgs)
        Public Event PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs)

        Public ReadOnly Property Fields As PivotGridFieldCollection
        Public ReadOnly Property Cells As PivotGridCells
        Public ReadOnly Property Appearance As New PivotGridAppearances()
        Public ReadOnly Property OptionsBehavior As New PivotGridOptionsBehavior()
        Public ReadOnly Property OptionsCustomization As New PivotGridOptionsCustomization()
        Public ReadOnly Property OptionsView As New PivotGridOptionsView()
        ''' <summary>
        ''' A bare object with no settings in this stub, whereas the library's OptionsFilterPopup is
        ''' an options class whose properties configure the filter popup.
        ''' </summary>
        Public ReadOnly Property OptionsFilterPopup As New Object()
        ''' <summary>
        ''' Fixed at False here, and ActiveEditor is fixed at Nothing, since this stub computes
        ''' synchronously and has no in-place editors; in the library, IsAsyncInProgress is true
        ''' while an asynchronous operation runs.
        ''' </summary>
        Public ReadOnly Property IsAsyncInProgress As Boolean = False
        Public ReadOnly Property ActiveEditor As DevExpress.XtraEditors.BaseEdit = Nothing

        ''' <summary>One source row: its list index and the values of all fields (in Fields order).</summary>
        Friend Class Rec
            Public Index As Integer
            Public V As Object()
            Public RowLeaf, ColLeaf As Node
        End Class
        ''' <summary>A node of the row or column tree; shown nodes are the axis items (Item = index).</summary>
        Friend Class Node
            Public Path As Object() = {}
            Public Level As Integer = -1
            Public Parent As Node
            Public First As Rec
            Public Kids As New Dictionary(Of Object, Node)
            Public Type As PivotGridValueType = PivotGridValueType.GrandTotal
            Public Item As Integer = -1
        End Class
        Friend Class DataCol
            Public Col As Node
            Public Field As PivotGridField
        End Class

        Friend ReadOnly Grid As New DataGridView()
        Private ReadOnly strip As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Private ReadOnly zones As New Dictionary(Of FlowLayoutPanel, PivotArea?)
        Private _dataSource As Object
        Private lockCount As Integer, dirty As Boolean = True
        Private srcList As IList, srcProps As System.ComponentModel.PropertyDescriptorCollection
        Private recs As New List(Of Rec)
        Private rowF, colF, dataF As New List(Of PivotGridField)
        Friend RowItems As New List(Of Node), DataCols As New List(Of DataCol)
        Private cellMap As New Dictionary(Of Long, List(Of Rec))
        Private vals As Object(,), texts As String(,), heads As String()() = {}

        Public Sub New()
            Fields = New PivotGridFieldCollection(Me)
            Cells = New PivotGridCells(Me)
            With Grid
                .Dock = DockStyle.Fill : .VirtualMode = True : .ReadOnly = True : .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False : .AllowUserToResizeRows = False : .RowHeadersVisible = False
                .SelectionMode = DataGridViewSelectionMode.CellSelect : .ClipboardCopyMode = DataGridViewClipboardCopyMode.Disable
                .BackgroundColor = SystemColors.Window : .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                .ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With
            AddHandler Grid.CellValueNeeded,
                Sub(s, e)
                    If e.RowIndex >= heads.Length Then Return
                    If e.ColumnIndex < HeadCols Then e.Value = heads(e.RowIndex)(e.ColumnIndex) Else If e.ColumnIndex - HeadCols < texts.GetLength(1) Then e.Value = texts(e.RowIndex, e.ColumnIndex - HeadCols)
                End Sub
            AddHandler Grid.CellFormatting, AddressOf GridCellFormatting
            AddHandler Grid.MouseClick, Sub(s, e) OnMouseClick(Relay(Grid, e))
            AddHandler Grid.KeyDown, Sub(s, e) OnKeyDown(e)
            Dim names = {"Filters", "Columns", "Rows", "Data", "Hidden"}
            Dim areas As PivotArea?() = {PivotArea.FilterArea, PivotArea.ColumnArea, PivotArea.RowArea, PivotArea.DataArea, Nothing}
            For i = 0 To 4
                Dim z As New FlowLayoutPanel With {.AutoSize = True, .MinimumSize = New Size(90, 30), .BorderStyle = BorderStyle.FixedSingle, .Margin = New Padding(2), .Padding = New Padding(0, 0, 24, 0)}
                z.Controls.Add(New Label With {.AutoSize = True, .Margin = New Padding(3, 7, 3, 0), .ForeColor = SystemColors.GrayText, .Text = names(i) & ":"})
                zones.Add(z, areas(i))
                strip.Controls.Add(z)
            Next
            ' The filter area has a line of its own, as in the library, leaving room beside it.
            strip.SetFlowBreak(strip.Controls(0), True)
            Controls.Add(Grid)
            Controls.Add(strip)
        End Sub

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                RefreshData()
            End Set
        End Property

        ''' <summary>
        ''' Both ISupportInitialize methods are empty in this stub, so nothing is deferred between
        ''' them and each DataSource assignment recomputes at once unless BeginUpdate holds it; the
        ''' library control postpones its updates until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Public Sub BeginUpdate()
            lockCount += 1
        End Sub
        Public Sub EndUpdate()
            lockCount = Math.Max(0, lockCount - 1)
            If lockCount = 0 Then RefreshView()
        End Sub
        ''' <summary>Computes at once (there is no background pass) and raises the async events around it.</summary>
        Public Sub EndUpdateAsync()
            RaiseEvent AsyncOperationStarting()
            EndUpdate()
            RaiseEvent AsyncOperationCompleted()
        End Sub
        ''' <summary>Reads the data source again and recomputes.</summary>
        Public Sub RefreshData()
            dirty = True
            If lockCount = 0 Then RefreshView()
        End Sub
        Public Sub BestFit()
            Grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End Sub
        ''' <summary>
        ''' Does nothing in this stub; the library closes the active cell editor here.
        ''' </summary>
        Public Sub HideEditor()
        End Sub

        Public Function GetFieldsByArea(area As PivotArea) As List(Of PivotGridField)
            Return Fields.Where(Function(f) f.Visible AndAlso f.Area = area).OrderBy(Function(f) f.AreaIndex).ToList()
        End Function

        Friend ReadOnly Property HeadCols As Integer
            Get
                Return Math.Max(1, rowF.Count)
            End Get
        End Property

        Friend Shared Function Key(v As Object) As Object
            Return If(v Is Nothing OrElse IsDBNull(v), DBNull.Value, v)
        End Function

        Friend Function SourceValue(index As Integer, name As String) As Object
            Dim pd = srcProps?.Find(name, True)
            If pd Is Nothing OrElse index < 0 OrElse index >= srcList.Count Then Return Nothing
            Dim v = pd.GetValue(srcList(index))
            Return If(IsDBNull(v), Nothing, v)
        End Function

        Friend Function DistinctValues(f As PivotGridField) As List(Of Object)
            If dirty Then LoadRecords()
            Dim j = Fields.IndexOf(f)
            Return recs.Select(Function(r) Key(r.V(j))).Distinct().Select(Function(k) If(IsDBNull(k), Nothing, k)).ToList()
        End Function

        ''' <summary>Reads every source row: bound fields from their columns, unbound ones from CustomUnboundFieldData.</summary>
        Private Sub LoadRecords()
            dirty = False
            recs = New List(Of Rec)
            srcList = If(_dataSource Is Nothing, Nothing, TryCast(ListBindingHelper.GetList(_dataSource), IList))
            If srcList Is Nothing Then Return
            srcProps = ListBindingHelper.GetListItemProperties(_dataSource)
            Dim pds = Fields.Select(Function(f) srcProps.Find(f.FieldName, True)).ToArray()
            For i = 0 To srcList.Count - 1
                Dim r As New Rec With {.Index = i, .V = New Object(Fields.Count - 1) {}}
                For j = 0 To Fields.Count - 1
                    If Fields(j).UnboundType <> DevExpress.Data.UnboundColumnType.Bound Then
                        Dim e As New CustomFieldDataEventArgs With {.o = Me, .Field = Fields(j), .ListSourceRowIndex = i}
                        RaiseEvent CustomUnboundFieldData(Me, e)
                        r.V(j) = e.Value
                    ElseIf pds(j) IsNot Nothing Then
                        Dim v = pds(j).GetValue(srcList(i))
                        r.V(j) = If(IsDBNull(v), Nothing, v)
                    End If
                Next
                recs.Add(r)
            Next
        End Sub

        Private Sub RefreshView()
            If IsDisposed Then Return
            Compute()
            Render()
        End Sub

        ''' <summary>Groups the filtered rows into row and column items and sums each data field per cell.</summary>
        Private Sub Compute()
            If dirty Then LoadRecords()
            rowF = GetFieldsByArea(PivotArea.RowArea)
            colF = GetFieldsByArea(PivotArea.ColumnArea)
            dataF = GetFieldsByArea(PivotArea.DataArea)
            Dim pass = recs.Where(Function(r) Fields.Select(Function(f, j) f.FilterValues.Passes(r.V(j))).All(Function(b) b)).ToList()
            RowItems = BuildAxis(rowF, pass, True, OptionsView.ShowRowGrandTotals)
            Dim colItems = BuildAxis(colF, pass, False, OptionsView.ShowColumnGrandTotals)
            DataCols = New List(Of DataCol)
            For Each c In colItems
                For Each f In dataF
                    If c.Type <> PivotGridValueType.GrandTotal OrElse colF.Count = 0 OrElse f.Options.ShowGrandTotal Then DataCols.Add(New DataCol With {.Col = c, .Field = f})
                Next
            Next
            cellMap = New Dictionary(Of Long, List(Of Rec))
            For Each r In pass
                Dim rn = r.RowLeaf
                While rn IsNot Nothing
                    Dim cn = r.ColLeaf
                    While rn.Item >= 0 AndAlso cn IsNot Nothing
                        If cn.Item >= 0 Then
                            Dim k = CLng(rn.Item) << 32 Or cn.Item, l As List(Of Rec) = Nothing
                            If Not cellMap.TryGetValue(k, l) Then l = New List(Of Rec) : cellMap.Add(k, l)
                            l.Add(r)
                        End If
                        cn = cn.Parent
                    End While
                    rn = rn.Parent
                End While
            Next
            vals = New Object(RowItems.Count - 1, DataCols.Count - 1) {}
            texts = New String(RowItems.Count - 1, DataCols.Count - 1) {}
            For ri = 0 To RowItems.Count - 1
                For ci = 0 To DataCols.Count - 1
                    Dim f = DataCols(ci).Field, j = Fields.IndexOf(f), sum As Double? = Nothing
                    If RowItems(ri).Type <> PivotGridValueType.GrandTotal OrElse rowF.Count = 0 OrElse f.Options.ShowGrandTotal Then
                        For Each r In CellRecs(ri, ci)
                            ' This stub sums every data field and skips strings and nulls, with no
                            ' other summary type; the library defaults to Sum but also offers
                            ' Count, Average, Min, Max and others per field.
                            If r.V(j) IsNot Nothing AndAlso Not TypeOf r.V(j) Is String Then sum = sum.GetValueOrDefault() + Convert.ToDouble(r.V(j))
                        Next
                    End If
                    Dim e = CellArgs(Of PivotCellValueEventArgs)(ri, ci)
                    e.Value = If(sum.HasValue, CObj(sum.Value), Nothing)
                    RaiseEvent CustomCellValue(Me, e)
                    vals(ri, ci) = e.Value
                Next
            Next
            For ri = 0 To RowItems.Count - 1
                For ci = 0 To DataCols.Count - 1
                    Dim e = CellArgs(Of PivotCellDisplayTextEventArgs)(ri, ci), fmt = e.DataField.CellFormat.FormatString
                    e.DisplayText = If(e.Value Is Nothing, e.DataField.EmptyCellText, If(fmt <> "" AndAlso TypeOf e.Value Is IFormattable, CType(e.Value, IFormattable).ToString(fmt, Nothing), e.Value.ToString()))
                    RaiseEvent CustomCellDisplayText(Me, e)
                    texts(ri, ci) = e.DisplayText
                Next
            Next
            heads = RowItems.Select(Function(n) ItemTexts(n, rowF, HeadCols)).ToArray()
        End Sub

        ''' <summary>
        ''' Builds the value tree of one axis and lists its items in display order: values sorted per level,
        ''' each group followed by its total (only for groups of several values unless ShowTotalsForSingleValues),
        ''' then the grand total.
        ''' </summary>
        Private Function BuildAxis(fields As List(Of PivotGridField), pass As List(Of Rec), isRow As Boolean, showGrand As Boolean) As List(Of Node)
            Dim root As New Node, idx = fields.Select(Function(f) Me.Fields.IndexOf(f)).ToArray()
            For Each r In pass
                Dim n = root
                For l = 0 To fields.Count - 1
                    Dim k = Key(r.V(idx(l))), c As Node = Nothing
                    If Not n.Kids.TryGetValue(k, c) Then
                        c = New Node With {.Path = n.Path.Concat({r.V(idx(l))}).ToArray(), .Level = l, .Parent = n, .First = r,
                                           .Type = If(l = fields.Count - 1, PivotGridValueType.Value, PivotGridValueType.Total)}
                        n.Kids.Add(k, c)
                    End If
                    n = c
                Next
                If isRow Then r.RowLeaf = n Else r.ColLeaf = n
            Next
            Dim items As New List(Of Node)
            Walk(root, fields, items)
            If fields.Count = 0 OrElse (showGrand AndAlso (root.Kids.Count > 1 OrElse OptionsView.ShowGrandTotalsForSingleValues)) Then
                root.Item = items.Count
                items.Add(root)
            End If
            Return items
        End Function

        Private Sub Walk(n As Node, fields As List(Of PivotGridField), items As List(Of Node))
            Dim kids = n.Kids.Values.ToList()
            ' This stub always orders values ascending unless a handler of CustomFieldSort
            ' decides; the library also honours a field's descending sort order and sorting by
            ' summary values.
            kids.Sort(Function(a, b) CompareValues(fields(a.Level), a.Path(a.Level), b.Path(b.Level), a.First.Index, b.First.Index))
            For Each c In kids
                If c.Type = PivotGridValueType.Total Then Walk(c, fields, items)
                If c.Type = PivotGridValueType.Value OrElse c.Kids.Count > 1 OrElse OptionsView.ShowTotalsForSingleValues Then
                    c.Item = items.Count
                    items.Add(c)
                End If
            Next
        End Sub

        Friend Function CompareValues(f As PivotGridField, v1 As Object, v2 As Object, i1 As Integer, i2 As Integer) As Integer
            If f.SortMode = PivotSortMode.Custom Then
                Dim e As New PivotGridCustomFieldSortEventArgs With {.Field = f, .Value1 = v1, .Value2 = v2, .ListSourceRowIndex1 = i1, .ListSourceRowIndex2 = i2}
                RaiseEvent CustomFieldSort(Me, e)
                If e.Handled Then Return e.Result
            End If
            If v1 Is Nothing OrElse v2 Is Nothing Then Return (v1 IsNot Nothing).CompareTo(v2 IsNot Nothing)
            Try
                Return Comparer.Default.Compare(v1, v2)
            Catch ex As ArgumentException
                Return String.Compare(v1.ToString(), v2.ToString())
            End Try
        End Function

        Friend Function FieldText(f As PivotGridField, v As Object, t As PivotGridValueType) As String
            Dim e As New PivotFieldDisplayTextEventArgs With {.Field = f, .Value = v, .ValueType = t,
                .DisplayText = If(v Is Nothing, f.EmptyValueText, v.ToString()) & If(t = PivotGridValueType.Total, " Total", "")}
            RaiseEvent FieldValueDisplayText(Me, e)
            Return e.DisplayText
        End Function

        ''' <summary>The field value texts of a row or column item, one per level (blank below a total's level).</summary>
        Private Function ItemTexts(n As Node, fields As List(Of PivotGridField), count As Integer) As String()
            Dim t(count - 1) As String
            For l = 0 To count - 1
                If n.Type = PivotGridValueType.GrandTotal Then
                    t(l) = If(l = 0, "Grand Total", "")
                ElseIf l <= n.Level Then
                    t(l) = FieldText(fields(l), n.Path(l), If(l = n.Level, n.Type, PivotGridValueType.Value))
                Else
                    t(l) = ""
                End If
            Next
            Return t
        End Function

        Friend Function CellRecs(ri As Integer, ci As Integer) As List(Of Rec)
            Dim l As List(Of Rec) = Nothing
            cellMap.TryGetValue(CLng(RowItems(ri).Item) << 32 Or DataCols(ci).Col.Item, l)
            Return If(l, New List(Of Rec))
        End Function

        Friend Function CellArgs(Of T As {PivotCellEventArgs, New})(ri As Integer, ci As Integer) As T
            Return New T With {.o = Me, .RowIndex = ri, .ColumnIndex = ci, .Value = If(vals IsNot Nothing AndAlso ri < vals.GetLength(0) AndAlso ci < vals.GetLength(1), vals(ri, ci), Nothing)}
        End Function

        Friend Function FieldValue(ri As Integer, ci As Integer, f As PivotGridField) As Object
            For Each p In {Tuple.Create(RowItems(ri), rowF), Tuple.Create(DataCols(ci).Col, colF)}
                Dim l = p.Item2.IndexOf(f)
                If l >= 0 AndAlso l <= p.Item1.Level Then Return p.Item1.Path(l)
            Next
            Return Nothing
        End Function

        Private Function ColumnHeader(dc As DataCol) As String
            Return String.Join(vbLf, ItemTexts(dc.Col, colF, colF.Count).Concat({dc.Field.HeaderDisplayText}))
        End Function

        ''' <summary>Shows the computed result and the field strip.</summary>
        Private Sub Render()
            Grid.RowCount = 0
            Grid.Columns.Clear()
            For i = 0 To HeadCols - 1
                Grid.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = If(i < rowF.Count, rowF(i).HeaderDisplayText, ""), .Frozen = True, .SortMode = DataGridViewColumnSortMode.NotSortable})
            Next
            For Each dc In DataCols
                Grid.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = ColumnHeader(dc), .SortMode = DataGridViewColumnSortMode.NotSortable})
            Next
            Grid.RowCount = RowItems.Count
            Grid.ColumnHeadersHeight = (colF.Count + 1) * (Grid.Font.Height + 2) + 8
            BestFit()
            For Each z In zones
                For Each b In z.Key.Controls.OfType(Of Button).ToList()
                    b.Dispose()
                Next
                Dim fs = If(z.Value.HasValue, GetFieldsByArea(z.Value.Value), Fields.Where(Function(f) Not f.Visible).ToList())
                For Each f In fs
                    z.Key.Controls.Add(FieldButton(f))
                Next
            Next
        End Sub

        Private Function Relay(c As Control, e As MouseEventArgs) As MouseEventArgs
            Dim p = PointToClient(c.PointToScreen(e.Location))
            Return New MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta)
        End Function

        Private Sub GridCellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 OrElse e.RowIndex >= RowItems.Count Then Return
            Dim a As New DevExpress.Utils.AppearanceObject()
            If e.ColumnIndex < HeadCols Then
                a.TextOptions.HAlignment = Appearance.FieldValue.TextOptions.HAlignment
                RaiseEvent CustomDrawFieldValue(Me, New PivotCustomDrawFieldValueEventArgs With {.Area = PivotArea.RowArea, .Appearance = a})
                e.CellStyle.BackColor = SystemColors.Control
            ElseIf e.ColumnIndex - HeadCols < DataCols.Count Then
                Dim c = CellArgs(Of PivotCustomDrawCellEventArgs)(e.RowIndex, e.ColumnIndex - HeadCols)
                Dim src = If(c.DataField.Appearance.Cell.Options.UseTextOptions, c.DataField.Appearance.Cell, Appearance.Cell)
                a.TextOptions.HAlignment = If(src.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Far, src.TextOptions.HAlignment)
                c.Appearance = a
                RaiseEvent CustomDrawCell(Me, c)
            End If
            If Not a.BackColor.IsEmpty Then e.CellStyle.BackColor = a.BackColor
            If Not a.ForeColor.IsEmpty Then e.CellStyle.ForeColor = a.ForeColor
            Select Case a.TextOptions.HAlignment
                Case DevExpress.Utils.HorzAlignment.Far : e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Case DevExpress.Utils.HorzAlignment.Center : e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                Case Else : e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            End Select
        End Sub

        Public Function CalcHitInfo(pt As Point) As PivotGridHitInfo
            Dim h As New PivotGridHitInfo(), sp = PointToScreen(pt)
            For Each b In zones.Keys.SelectMany(Function(z) z.Controls.OfType(Of Button))
                Dim bp = b.PointToClient(sp)
                If b.ClientRectangle.Contains(bp) Then
                    h.HitTest = PivotGridHitTest.HeadersArea
                    h.HeadersAreaInfo.Field = CType(b.Tag, PivotGridField)
                    If bp.X > b.Width - 18 AndAlso h.HeadersAreaInfo.Field.Options.AllowFilter <> DevExpress.Utils.DefaultBoolean.False Then h.HeadersAreaInfo.HeaderHitTest = PivotGridHeaderHitTest.Filter
                    Return h
                End If
            Next
            Dim gp = Grid.PointToClient(sp), g = Grid.HitTest(gp.X, gp.Y)
            If Grid.ClientRectangle.Contains(gp) AndAlso g.Type = DataGridViewHitTestType.Cell AndAlso g.ColumnIndex >= HeadCols Then
                h.HitTest = PivotGridHitTest.Cell
                h.CellInfo = CellArgs(Of PivotCellEventArgs)(g.RowIndex, g.ColumnIndex - HeadCols)
            End If
            Return h
        End Function

        ''' <summary>
        ''' A field's button: a press and move drags it to another area (or the hidden list); a click is passed on
        ''' as MouseClick and, on the arrow, opens the filter list; a right click opens the field menu.
        ''' </summary>
        Private Function FieldButton(f As PivotGridField) As Button
            Dim b As New Button With {.Text = f.HeaderDisplayText & If(f.Options.AllowFilter = DevExpress.Utils.DefaultBoolean.False, "", "  ▾"), .Tag = f, .AutoSize = True, .Margin = New Padding(2), .FlatStyle = FlatStyle.Flat}
            If f.FilterValues.Included IsNot Nothing Then b.Font = New Font(b.Font, FontStyle.Bold)
            Dim down As Point?, drag = False
            AddHandler b.MouseDown, Sub(s, e) If e.Button = MouseButtons.Left Then down = Cursor.Position
            AddHandler b.MouseMove,
                Sub(s, e)
                    If Not down.HasValue OrElse drag OrElse Not OptionsCustomization.AllowDrag Then Return
                    drag = Math.Abs(Cursor.Position.X - down.Value.X) > 6 OrElse Math.Abs(Cursor.Position.Y - down.Value.Y) > 6
                    If drag Then b.Cursor = Cursors.Hand
                End Sub
            AddHandler b.MouseUp,
                Sub(s, e)
                    Dim dragged = drag
                    down = Nothing
                    drag = False
                    b.Cursor = Cursors.Default
                    If dragged Then
                        Dim p = Cursor.Position
                        For Each z In zones
                            If z.Key.RectangleToScreen(z.Key.ClientRectangle).Contains(p) Then
                                MoveField(f, z.Value, z.Key.Controls.OfType(Of Button).Where(Function(o) o IsNot b).Count(Function(o) o.PointToScreen(New Point(o.Width \ 2, 0)).X < p.X))
                                Exit For
                            End If
                        Next
                        Return
                    End If
                    Dim m = Relay(b, e)
                    OnMouseClick(m)
                    If e.Button = MouseButtons.Left AndAlso CalcHitInfo(m.Location).HeadersAreaInfo.HeaderHitTest = PivotGridHeaderHitTest.Filter Then ShowFilterPopup(f)
                    If e.Button = MouseButtons.Right Then ShowFieldMenu(f, b)
                End Sub
            Return b
        End Function

        Private Sub ShowFieldMenu(f As PivotGridField, b As Button)
            Dim e As New PopupMenuShowingEventArgs With {.Field = f}
            RaiseEvent PopupMenuShowing(Me, e)
            If Not e.Allow Then Return
            Dim menu As New ContextMenuStrip()
            For Each z In zones
                Dim target = z.Value
                menu.Items.Add(If(target.HasValue, "Move to " & target.Value.ToString().Replace("Area", " area"), "Hide"), Nothing, Sub() MoveField(f, target, Integer.MaxValue))
            Next
            menu.Show(b, New Point(0, b.Height))
        End Sub

        ''' <summary>Moves a field to an area at a position (Nothing area: hides it); FieldAreaChanging may refuse.</summary>
        Friend Sub MoveField(f As PivotGridField, area As PivotArea?, index As Integer)
            If Not area.HasValue Then
                f.Visible = False
                RefreshView()
                Return
            End If
            Dim changed = f.Area <> area.Value OrElse Not f.Visible
            If changed Then
                Dim e As New PivotAreaChangingEventArgs With {.Field = f, .NewArea = area.Value}
                RaiseEvent FieldAreaChanging(Me, e)
                If Not e.Allow Then Return
            End If
            Dim list = GetFieldsByArea(area.Value)
            list.Remove(f)
            list.Insert(Math.Min(index, list.Count), f)
            f.Area = area.Value
            f.Visible = True
            For i = 0 To list.Count - 1
                list(i).AreaIndex = i
            Next
            RefreshView()
            If changed Then RaiseEvent FieldAreaChanged(Me, New PivotFieldEventArgs With {.Field = f})
        End Sub

        ''' <summary>
        ''' A list of the field's values to tick (in radio mode a tick applies that one value at once, otherwise OK
        ''' applies the ticked ones); FieldFilterChanging may refuse the new selection.
        ''' </summary>
        Friend Sub ShowFilterPopup(f As PivotGridField)
            If f.Options.AllowFilter = DevExpress.Utils.DefaultBoolean.False Then Return
            Dim values = f.AllValues()
            values.Sort(Function(a, b) CompareValues(f, a, b, -1, -1))
            Dim radio = f.Options.IsFilterRadioMode = DevExpress.Utils.DefaultBoolean.True
            Dim list As New CheckedListBox With {.CheckOnClick = True, .Dock = DockStyle.Fill, .IntegralHeight = False}
            values.ForEach(Sub(v) list.Items.Add(FieldText(f, v, PivotGridValueType.Value), f.FilterValues.Passes(v)))
            Dim popup As New ToolStripDropDown()
            Dim apply = Sub(sel As List(Of Object))
                            popup.Close()
                            Dim e As New PivotFieldFilterChangingEventArgs With {.Field = f, .Values = sel}
                            RaiseEvent FieldFilterChanging(Me, e)
                            If Not e.Cancel Then f.FilterValues.ValuesIncluded = If(sel.Count = values.Count, Nothing, sel.ToArray())
                        End Sub
            AddHandler list.ItemCheck, Sub(s, e) If radio AndAlso e.NewValue = CheckState.Checked Then apply(New List(Of Object) From {values(e.Index)})
            Dim panel As New Panel With {.Size = New Size(240, Math.Min(320, values.Count * 18 + 8) + If(radio, 0, 32))}
            panel.Controls.Add(list)
            If Not radio Then
                Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32, .FlowDirection = FlowDirection.RightToLeft}
                Dim ok As New Button With {.Text = "OK"}, all As New Button With {.Text = "Show all"}
                AddHandler ok.Click, Sub() apply(values.Where(Function(v, i) list.GetItemChecked(i)).ToList())
                AddHandler all.Click, Sub() Enumerable.Range(0, values.Count).ToList().ForEach(Sub(i) list.SetItemChecked(i, True))
                bar.Controls.AddRange({ok, all})
                panel.Controls.Add(bar)
            End If
            popup.Items.Add(New ToolStripControlHost(panel) With {.AutoSize = False, .Size = panel.Size})
            popup.Show(Cursor.Position)
        End Sub

        Friend Sub OnFilterChanged(f As PivotGridField)
            If lockCount = 0 Then Compute()
            RaiseEvent FieldFilterChanged(Me, New PivotFieldEventArgs With {.Field = f})
            If lockCount = 0 Then Render()
        End Sub
    End Class
End Namespace

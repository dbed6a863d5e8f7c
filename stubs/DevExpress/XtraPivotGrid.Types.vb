' Stand-in for the UI library's XtraPivotGrid namespace (DevExpress.XtraPivotGrid), which no registry serves:
' fields, options, enums and event arguments of the pivot grid (the control is in XtraPivotGrid.vb).

Namespace DevExpress.XtraPivotGrid
    ''' <summary>
    ''' Has a single member in this stub; the library's enum also has Always and Never.
    ''' </summary>
    Public Enum AllowHideFieldsType
        [WhenCustomizationFormVisible]
    End Enum
    Public Enum PivotArea
        [RowArea]
        [ColumnArea]
        [FilterArea]
        [DataArea]
    End Enum
    Public Enum PivotGridHeaderHitTest
        [None]
        [Filter]
    End Enum
    ''' <summary>
    ''' The library's hit-test enum has more members, such as Value, than this stub.
    ''' </summary>
    Public Enum PivotGridHitTest
        [None]
        [Cell]
        [HeadersArea]
    End Enum
    ''' <summary>
    ''' The library's enum also has CustomTotal, which this stub leaves out.
    ''' </summary>
    Public Enum PivotGridValueType
        [Value]
        [Total]
        [GrandTotal]
    End Enum
    ''' <summary>
    ''' The library's sort mode enum has more members, such as Value and DisplayText, than this
    ''' stub.
    ''' </summary>
    Public Enum PivotSortMode
        [Default]
        [Custom]
    End Enum

    Public Class PivotGridAppearances
        Public ReadOnly Property Cell As New DevExpress.Utils.AppearanceObject()
        Public ReadOnly Property FieldHeader As New DevExpress.Utils.AppearanceObject()
        Public ReadOnly Property FieldValue As New DevExpress.Utils.AppearanceObject()
    End Class
    Public Class PivotGridOptionsBehavior
        Public Property LoadingPanelDelay As Integer
        Public Property UseAsyncMode As Boolean
        Public Property CopyToClipboardWithFieldValues As Boolean
    End Class
    Public Class PivotGridOptionsCustomization
        Public Property AllowCustomizationForm As Boolean = True
        Public Property AllowDrag As Boolean = True
        Public Property AllowDragInCustomizationForm As Boolean = True
        Public Property AllowEdit As Boolean
        ''' <summary>
        ''' AllowExpand starts False in this stub, whereas the library allows expanding by default.
        ''' </summary>
        Public Property AllowExpand As Boolean
        Public Property AllowExpandOnDoubleClick As Boolean
        Public Property AllowFilterBySummary As Boolean
        Public Property AllowFilterInCustomizationForm As Boolean = True
        Public Property AllowHideFields As AllowHideFieldsType
        Public Property AllowSortBySummary As Boolean
        Public Property AllowSortInCustomizationForm As Boolean = True
        Public Property CustomizationFormAllowedLayouts As Customization.CustomizationFormAllowedLayouts
        Public Property CustomizationFormStyle As Customization.CustomizationFormStyle
    End Class
    Public Class PivotGridOptionsView
        Public Property ShowColumnGrandTotals As Boolean = True
        Public Property ShowRowGrandTotals As Boolean = True
        Public Property ShowColumnHeaders As Boolean = True
        Public Property ShowDataHeaders As Boolean = True
        Public Property ShowGrandTotalsForSingleValues As Boolean
        Public Property ShowTotalsForSingleValues As Boolean
    End Class

    Public Class PivotCellFormat
        Public Property FormatType As DevExpress.Utils.FormatType
        Public Property FormatString As String = ""
    End Class
    Public Class PivotGridFieldOptions
        Public Property AllowFilter As DevExpress.Utils.DefaultBoolean
        Public Property AllowSort As DevExpress.Utils.DefaultBoolean
        Public Property IsFilterRadioMode As DevExpress.Utils.DefaultBoolean
        Public Property ShowGrandTotal As Boolean = True
    End Class

    ''' <summary>A field's filter: Nothing included list means no filter (all values shown).</summary>
    Public Class PivotGridFieldFilterValues
        Friend Field As PivotGridField
        Friend Included As HashSet(Of Object)
        Public Property ValuesIncluded As Object()
            Get
                If Included Is Nothing Then Return Field.AllValues().ToArray()
                Return Included.ToArray()
            End Get
            Set(value As Object())
                Included = If(value Is Nothing, Nothing, New HashSet(Of Object)(value.Select(AddressOf PivotGridControl.Key)))
                Field.Owner?.OnFilterChanged(Field)
            End Set
        End Property
        Public ReadOnly Property ValuesExcluded As Object()
            Get
                If Included Is Nothing Then Return New Object() {}
                Return Field.AllValues().Where(Function(v) Not Included.Contains(PivotGridControl.Key(v))).ToArray()
            End Get
        End Property
        Friend Function Passes(v As Object) As Boolean
            Return Included Is Nothing OrElse Included.Contains(PivotGridControl.Key(v))
        End Function
    End Class

    Public Class PivotGridField
        Inherits Global.System.ComponentModel.Component
        Friend Owner As PivotGridControl
        Friend AreaIndex As Integer
        Public Sub New(fieldName As String, area As PivotArea)
            Me.FieldName = fieldName
            Me.Area = area
            FilterValues = New PivotGridFieldFilterValues With {.Field = Me}
        End Sub
        Public Property Name As String = ""
        Public Property FieldName As String
        Public Property Caption As String = ""
        Public Property Area As PivotArea
        Public Property Visible As Boolean = True
        Public Property UnboundType As DevExpress.Data.UnboundColumnType
        Public Property SortMode As PivotSortMode
        Public Property EmptyCellText As String = ""
        Public Property EmptyValueText As String = ""
        Public ReadOnly Property FilterValues As PivotGridFieldFilterValues
        Public ReadOnly Property Options As New PivotGridFieldOptions()
        Public ReadOnly Property CellFormat As New PivotCellFormat()
        Public ReadOnly Property Appearance As New PivotGridAppearances()
        Public ReadOnly Property HeaderDisplayText As String
            Get
                Return If(Caption <> "", Caption, FieldName)
            End Get
        End Property
        Public Function GetDisplayText(value As Object) As String
            If Owner Is Nothing Then Return If(value?.ToString(), "")
            Return Owner.FieldText(Me, value, PivotGridValueType.Value)
        End Function
        Public Sub ShowFilterPopup()
            Owner?.ShowFilterPopup(Me)
        End Sub
        ''' <summary>Distinct values of this field over all source rows.</summary>
        Friend Function AllValues() As List(Of Object)
            If Owner Is Nothing Then Return New List(Of Object)
            Return Owner.DistinctValues(Me)
        End Function
    End Class

    Public Class PivotGridFieldCollection
        Inherits System.Collections.ObjectModel.Collection(Of PivotGridField)
        Private ReadOnly owner As PivotGridControl
        Friend Sub New(owner As PivotGridControl)
            Me.owner = owner
        End Sub
        Default Public Overloads ReadOnly Property Item(fieldName As String) As PivotGridField
            Get
                Return Me.FirstOrDefault(Function(f) String.Equals(f.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
        Protected Overrides Sub InsertItem(index As Integer, item As PivotGridField)
            item.Owner = owner
            item.AreaIndex = Enumerable.Count(Me, Function(f) f.Area = item.Area)
            MyBase.InsertItem(index, item)
            owner.RefreshData()
        End Sub
    End Class

    ''' <summary>The source rows behind one cell.</summary>
    Public Class PivotDrillDownDataSource
        Private ReadOnly owner As PivotGridControl
        Private ReadOnly recs As List(Of PivotGridControl.Rec)
        Friend Sub New(owner As PivotGridControl, recs As List(Of PivotGridControl.Rec))
            Me.owner = owner
            Me.recs = recs
        End Sub
        Public ReadOnly Property RowCount As Integer
            Get
                Return recs.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(rowIndex As Integer) As PivotDrillDownDataRow
            Get
                Return New PivotDrillDownDataRow(owner, recs(rowIndex))
            End Get
        End Property
        Public Function GetValue(rowIndex As Integer, fieldName As String) As Object
            Return Item(rowIndex)(fieldName)
        End Function
    End Class
    Public Class PivotDrillDownDataRow
        Private ReadOnly owner As PivotGridControl
        Private ReadOnly rec As PivotGridControl.Rec
        Friend Sub New(owner As PivotGridControl, rec As PivotGridControl.Rec)
            Me.owner = owner
            Me.rec = rec
        End Sub
        ''' <summary>A field's value (unbound ones too), or else the source column of that name.</summary>
        Default Public ReadOnly Property Item(fieldName As String) As Object
            Get
                Dim f = owner.Fields(fieldName)
                Return If(f IsNot Nothing, Item(f), owner.SourceValue(rec.Index, fieldName))
            End Get
        End Property
        Default Public ReadOnly Property Item(field As PivotGridField) As Object
            Get
                Return rec.V(owner.Fields.IndexOf(field))
            End Get
        End Property
    End Class

    Public Class PivotGridCells
        Private ReadOnly o As PivotGridControl
        Friend Sub New(owner As PivotGridControl)
            o = owner
        End Sub
        Public ReadOnly Property ColumnCount As Integer
            Get
                Return o.DataCols.Count
            End Get
        End Property
        Public ReadOnly Property RowCount As Integer
            Get
                Return o.RowItems.Count
            End Get
        End Property
        Public Property FocusedCell As Point
            Get
                Dim c = o.Grid.CurrentCell
                Return If(c Is Nothing, Point.Empty, New Point(Math.Max(0, c.ColumnIndex - o.HeadCols), c.RowIndex))
            End Get
            Set(value As Point)
                o.Grid.CurrentCell = o.Grid(value.X + o.HeadCols, value.Y)
            End Set
        End Property
        Public Property Selection As Rectangle
            Get
                Dim cs = o.Grid.SelectedCells.Cast(Of DataGridViewCell).Where(Function(c) c.ColumnIndex >= o.HeadCols).ToList()
                If cs.Count = 0 Then Return Rectangle.Empty
                Dim x = cs.Min(Function(c) c.ColumnIndex), y = cs.Min(Function(c) c.RowIndex)
                Return New Rectangle(x - o.HeadCols, y, cs.Max(Function(c) c.ColumnIndex) - x + 1, cs.Max(Function(c) c.RowIndex) - y + 1)
            End Get
            Set(value As Rectangle)
                o.Grid.ClearSelection()
                For y = value.Top To value.Bottom - 1
                    For x = value.Left To value.Right - 1
                        o.Grid(x + o.HeadCols, y).Selected = True
                    Next
                Next
            End Set
        End Property
        Public Function GetCellInfo(columnIndex As Integer, rowIndex As Integer) As PivotCellEventArgs
            If columnIndex < 0 OrElse rowIndex < 0 OrElse columnIndex >= ColumnCount OrElse rowIndex >= RowCount Then Return Nothing
            Return o.CellArgs(Of PivotCellEventArgs)(rowIndex, columnIndex)
        End Function
    End Class

    Public Class PivotGridHitInfo
        Public Property HitTest As PivotGridHitTest
        Public Property CellInfo As PivotCellEventArgs
        Public Property HeadersAreaInfo As New PivotGridHeadersAreaHitInfo()
    End Class
    Public Class PivotGridHeadersAreaHitInfo
        Public Property Field As PivotGridField
        Public Property HeaderHitTest As PivotGridHeaderHitTest
    End Class

    ''' <summary>One data cell: row item RowIndex by data column ColumnIndex.</summary>
    Public Class PivotCellEventArgs
        Inherits Global.System.EventArgs
        Friend o As PivotGridControl
        Public Property RowIndex As Integer
        Public Property ColumnIndex As Integer
        Public Property Value As Object
        Public ReadOnly Property DataField As PivotGridField
            Get
                Return o.DataCols(ColumnIndex).Field
            End Get
        End Property
        Public ReadOnly Property RowValueType As PivotGridValueType
            Get
                Return o.RowItems(RowIndex).Type
            End Get
        End Property
        Public ReadOnly Property ColumnValueType As PivotGridValueType
            Get
                Return o.DataCols(ColumnIndex).Col.Type
            End Get
        End Property
        ''' <summary>Level of the column field the cell's column stands for (-1 for the grand total).</summary>
        Public ReadOnly Property ColumnFieldIndex As Integer
            Get
                Return o.DataCols(ColumnIndex).Col.Level
            End Get
        End Property
        Public ReadOnly Property Selected As Boolean
            Get
                Return RowIndex < o.Grid.RowCount AndAlso o.Grid(ColumnIndex + o.HeadCols, RowIndex).Selected
            End Get
        End Property
        Public ReadOnly Property Focused As Boolean
            Get
                Dim c = o.Grid.CurrentCell
                Return c IsNot Nothing AndAlso c.RowIndex = RowIndex AndAlso c.ColumnIndex = ColumnIndex + o.HeadCols
            End Get
        End Property
        Public Function GetFieldValue(field As PivotGridField) As Object
            Return o.FieldValue(RowIndex, ColumnIndex, field)
        End Function
        Public Function CreateDrillDownDataSource() As PivotDrillDownDataSource
            Return New PivotDrillDownDataSource(o, o.CellRecs(RowIndex, ColumnIndex))
        End Function
    End Class
    Public Class PivotCellValueEventArgs
        Inherits PivotCellEventArgs
    End Class
    Public Class PivotCellDisplayTextEventArgs
        Inherits PivotCellEventArgs
        Public Property DisplayText As String
    End Class
    Public Class PivotCustomDrawCellEventArgs
        Inherits PivotCellEventArgs
        Public Property Appearance As DevExpress.Utils.AppearanceObject
        ''' <summary>
        ''' Returns this same object, whereas the library gives a separate thread-safe args object.
        ''' </summary>
        Public ReadOnly Property ThreadSafeArgs As PivotCustomDrawCellEventArgs
            Get
                Return Me
            End Get
        End Property
    End Class
    Public Class PivotCustomDrawFieldValueEventArgs
        Inherits Global.System.EventArgs
        Public Property Area As PivotArea
        Public Property Appearance As DevExpress.Utils.AppearanceObject
        ''' <summary>
        ''' Returns this same object, whereas the library gives a separate thread-safe args object.
        ''' </summary>
        Public ReadOnly Property ThreadSafeArgs As PivotCustomDrawFieldValueEventArgs
            Get
                Return Me
            End Get
        End Property
    End Class

    Public Class CustomFieldDataEventArgs
        Inherits Global.System.EventArgs
        Friend o As PivotGridControl
        Public Property Field As PivotGridField
        Public Property ListSourceRowIndex As Integer
        Public Property Value As Object
        Public Function GetListSourceColumnValue(columnName As String) As Object
            Return o.SourceValue(ListSourceRowIndex, columnName)
        End Function
    End Class
    Public Class PivotFieldEventArgs
        Inherits Global.System.EventArgs
        Public Property Field As PivotGridField
    End Class
    Public Class PivotAreaChangingEventArgs
        Inherits PivotFieldEventArgs
        Public Property NewArea As PivotArea
        Public Property Allow As Boolean = True
    End Class
    Public Class PivotFieldFilterChangingEventArgs
        Inherits PivotFieldEventArgs
        Public Property Values As List(Of Object)
        Public Property Cancel As Boolean
    End Class
    Public Class PivotFieldDisplayTextEventArgs
        Inherits PivotFieldEventArgs
        Public Property Value As Object
        Public Property ValueType As PivotGridValueType
        Public Property DisplayText As String
    End Class
    Public Class PivotGridCustomFieldSortEventArgs
        Inherits PivotFieldEventArgs
        Public Property Value1 As Object
        Public Property Value2 As Object
        Public Property ListSourceRowIndex1 As Integer
        Public Property ListSourceRowIndex2 As Integer
        Public Property Result As Integer
        Public Property Handled As Boolean
    End Class
    Public Class PopupMenuShowingEventArgs
        Inherits Global.System.EventArgs
        Public Property Field As PivotGridField
        Public Property Allow As Boolean = True
    End Class
End Namespace

Namespace DevExpress.XtraPivotGrid.Customization
    ''' <summary>
    ''' Has a single member in this stub; the library offers several more layouts.
    ''' </summary>
    Public Enum CustomizationFormAllowedLayouts
        [TopPanelOnly]
    End Enum
    ''' <summary>
    ''' Has a single member in this stub; the library also has Simple.
    ''' </summary>
    Public Enum CustomizationFormStyle
        [Excel2007]
    End Enum
End Namespace

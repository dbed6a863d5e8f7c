''' <summary>
''' Applies one fixed look and behaviour to the banded grid view owned by a copert_grid. The
''' constructor copies the grid control and view references out of the copert_grid. init_view then
''' writes every setting onto that stored view, so the copert_grid must already hold its view when
''' this object is built. After init_view the grid works as a fixed-layout, click-to-edit sheet:
''' rows can't be added or removed, columns and bands can be resized but not moved, and cells can be
''' selected in blocks.
''' </summary>
Friend Class grid_format_view

    Dim copert_grid As copert_grid

    Dim grid_control As DevExpress.XtraGrid.GridControl
    Dim grid_view As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView

    ''' <summary>
    ''' The view is read once here, so if copertgrid later gets a different view, init_view still
    ''' formats the one stored now.
    ''' </summary>
    Public Sub New(ByRef copertgrid As copert_grid)
        Me.copert_grid = copertgrid

        grid_control = copertgrid.grid_control
        grid_view = copertgrid.grid_view
    End Sub

    Friend Sub init_view()
        'format grid
        grid_view.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always
        ' Best fit measures at most 100 rows, which bounds its cost on large tables.
        grid_view.BestFitMaxRowCount = 100
        ' A single space keeps the group panel without a caption. Grouping itself is turned off
        ' below.
        grid_view.GroupPanelText = " "
        grid_view.BandPanelRowHeight = 22

        ' Band and column headers share the same bold font, centring and wrapping, so long
        ' captions break onto more lines instead of being cut off.
        With grid_view.Appearance.BandPanel
            .Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
            .Options.UseFont = True
            .Options.UseTextOptions = True
            .TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            .TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        End With

        ' The 40-pixel header row leaves vertical room for captions that wrap onto more than one
        ' line.
        grid_view.ColumnPanelRowHeight = 40
        With grid_view.Appearance.HeaderPanel
            .Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
            .Options.UseFont = True
            .Options.UseTextOptions = True
            .TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            .TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        End With

        With grid_view.OptionsBehavior
            .AllowAddRows = DevExpress.Utils.DefaultBoolean.False
            .AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
            .CacheValuesOnRowUpdating = DevExpress.Data.CacheRowValuesMode.CacheAll
            ' Editors open on a single click of a cell instead of a double click or typing.
            .EditorShowMode = DevExpress.Utils.EditorShowMode.Click
            ' Tab at the last cell moves focus out of the grid.
            .FocusLeaveOnTab = True
            .AllowPartialRedrawOnScrolling = True
            ' Scrolling moves by whole rows rather than by pixels.
            .AllowPixelScrolling = DevExpress.Utils.DefaultBoolean.False
            .KeepFocusedRowOnUpdate = False
        End With

        ' Sorting, grouping, filtering and moving are off, so only the filter dropdowns above the
        ' grid change the row set and order.
        With grid_view.OptionsCustomization
            .AllowBandMoving = False
            .AllowColumnMoving = False
            .AllowFilter = False
            .AllowGroup = False
            .AllowQuickHideColumns = False
            .AllowSort = False

            .AllowChangeBandParent = False
            .ShowBandsInCustomizationForm = False

            ' Only sizes may change here: bands and columns can be resized but not moved or
            ' reparented, and row heights stay fixed.
            .AllowBandResizing = True
            .AllowColumnResizing = True
            .AllowChangeBandParent = False
            .AllowChangeColumnParent = False
            .AllowRowSizing = False
        End With

        With grid_view.OptionsMenu
            .EnableColumnMenu = False
            .EnableGroupPanelMenu = False
        End With

        With grid_view.OptionsSelection
            ' Cell selection lets a block of cells be selected across rows and columns.
            .MultiSelect = True
            .MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CellSelect
        End With

        With grid_view.OptionsView
            .EnableAppearanceEvenRow = True
            .EnableAppearanceOddRow = True
            .ShowDetailButtons = False
            .ShowGroupExpandCollapseButtons = False
            .ShowGroupPanel = True

            .ShowPreviewRowLines = DevExpress.Utils.DefaultBoolean.False

            .AllowHtmlDrawHeaders = False
            .ShowFooter = False

            'filter row button
            .ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never
            .ShowAutoFilterRow = False
            .ShowBands = False

            'auto fit columns
            .ColumnAutoWidth = False
        End With

        With grid_view.OptionsNavigation
            ' Enter does not move focus to the next column.
            .EnterMoveNextColumn = False
        End With

        ' Both scrollbars are always shown, so the layout does not shift when rows or columns
        ' overflow the visible area.
        grid_view.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always

    End Sub

End Class

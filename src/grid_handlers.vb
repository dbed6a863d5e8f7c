' Connects one copert_grid's banded grid view and grid control to five handler objects: data,
' display, mouse, keyboard and selection. The constructor does all the work. It reads the control
' and view from the given copert_grid and builds each handler with that same copert_grid, so all
' handlers share its state. It then subscribes the handler methods to the matching grid events.
' Nothing here removes a subscription, so each lasts as long as the view or control holds it.
Imports DevExpress.XtraGrid.Views.BandedGrid

NotInheritable Class grid_handlers

    Dim copert_grid As copert_grid
    Dim grid_control As DevExpress.XtraGrid.GridControl
    Dim grid_view As BandedGridView

    ''' <summary>
    ''' These fields hold the handler instances whose methods are subscribed below.
    ''' </summary>
    Private handler_data As handler_data
    Private handler_diplay As handler_display
    Private handler_mouse As handler_mouse
    Private handler_keyboard As handler_keyboard
    Private handler_selection As handler_selection


    ''' <summary>
    ''' The copert_grid must already have grid_control and grid_view set. They are read once here,
    ''' and events are attached to those exact instances, so swapping the view afterwards leaves the
    ''' handlers wired to the old one.
    ''' </summary>
    Sub New(ByRef copertgrid As copert_grid)

        copert_grid = copertgrid

        grid_control = copertgrid.grid_control
        grid_view = copertgrid.grid_view

        '*****************         DATA *******************************************************

        handler_data = New handler_data(copertgrid)

        ' The data handler supplies unbound column values, follows edits as they change and after
        ' they commit, validates editors and rows, and handles the exceptions raised when
        ' validation fails.
        AddHandler grid_view.CustomUnboundColumnData, AddressOf handler_data.grid_view_CustomUnboundColumnData
        AddHandler grid_view.CellValueChanging, AddressOf handler_data.grid_view_CellValueChanging
        AddHandler grid_view.CellValueChanged, AddressOf handler_data.grid_view_CellValueChanged
        AddHandler grid_view.InvalidRowException, AddressOf handler_data.grid_view_InvalidRowException
        AddHandler grid_view.InvalidValueException, AddressOf handler_data.grid_view_InvalidValueException
        AddHandler grid_view.ValidatingEditor, AddressOf handler_data.grid_view_ValidatingEditor
        AddHandler grid_view.ValidateRow, AddressOf handler_data.grid_view_ValidateRow
        ' ShowingEditor runs before an editor opens, letting the data handler decide per cell
        ' whether editing is allowed.
        AddHandler grid_view.ShowingEditor, AddressOf handler_data.grid_view_ShowingEditor


        '*****************         DISPLAY *******************************************************

        handler_diplay = New handler_display(copertgrid)

        ' The display handler covers cell styles, display text, and custom drawing of the group
        ' panel, column and band headers, empty area and footer, and it reacts to column width
        ' changes.
        AddHandler grid_view.RowCellStyle, AddressOf handler_diplay.grid_view_RowCellStyle
        AddHandler grid_view.CustomColumnDisplayText, AddressOf handler_diplay.grid_view_CustomColumnDisplayText
        AddHandler grid_view.CustomDrawGroupPanel, AddressOf handler_diplay.grid_view_CustomDrawGroupPanel
        AddHandler grid_view.CustomDrawColumnHeader, AddressOf handler_diplay.grid_view_CustomDrawColumnHeader
        AddHandler grid_view.CustomDrawBandHeader, AddressOf handler_diplay.grid_view_CustomDrawBandHeader
        AddHandler grid_view.CustomDrawEmptyForeground, AddressOf handler_diplay.grid_view_CustomDrawEmptyForeground
        AddHandler grid_view.ColumnWidthChanged, AddressOf handler_diplay.grid_view_ColumnWidthChanged
        AddHandler grid_view.CustomDrawFooter, AddressOf handler_diplay.grid_view_CustomDrawFooter

        '**********************************************************************************************

        handler_mouse = New handler_mouse(copertgrid)

        AddHandler grid_view.DoubleClick, AddressOf handler_mouse.grid_view_DoubleClick
        AddHandler grid_view.MouseUp, AddressOf handler_mouse.grid_view_MouseUp
        AddHandler grid_view.MouseDown, AddressOf handler_mouse.grid_view_MouseDown
        AddHandler grid_view.MouseMove, AddressOf handler_mouse.grid_view_MouseMove


        '*****************         KEYBOARD *******************************************************

        handler_keyboard = New handler_keyboard(copertgrid)

        ' Keyboard events are taken from the grid control rather than the view.
        AddHandler grid_control.KeyDown, AddressOf handler_keyboard.grid_control_KeyDown
        AddHandler grid_control.ProcessGridKey, AddressOf handler_keyboard.grid_control_ProcessGridKey

        '*****************         SELECTION *******************************************************

        handler_selection = New handler_selection(copertgrid)

        AddHandler grid_view.SelectionChanged, AddressOf handler_selection.grid_view_SelectionChanged


    End Sub
End Class

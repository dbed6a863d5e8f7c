' Opens, finds and sizes the MDI child forms of this program and routes Escape presses on them.
' load_form either reuses an open child of parent_form, matched by type name and optional tag
' through get_loaded_form or get_loaded_forms, or builds a new one by reflection. A new form gets
' Escape handlers through ProcessControls and sizing through frm_load. The recursive searches
' (get_copert_grid, get_pivot_control, has_combo) walk a form's control tree. check_close uses
' them to decide whether Escape should close the form or only cancel an edit in progress.
' MAIN_FORM.is_busy is set while a form is created and cleared in the Finally block, unless the
' form holds a grid.
Imports System.Windows.Forms

Friend NotInheritable Class FORMS

    ''' <summary>
    ''' Returns the opened or reused form, or Nothing after an error has been logged and shown to
    ''' the user.
    ''' </summary>
    Friend Shared Function load_form(ByRef form_to_open As Type, ByRef parent_form As Form, Optional ByVal param_array() As Object = Nothing,
                          Optional tag_string As String = "", Optional ByRef icon_form As Icon = Nothing) As Form
        Dim new_form() As Form = Nothing
        Dim asm_name As String = "COPERT"
        Dim asm_path As String = ""
        Dim asm_qual_name As String
        Dim t As System.Type

        Try
            If asm_path <> "" Then
                asm_qual_name = asm_name + "." + asm_path + "," + asm_name
            Else
                ' Builds the lookup key and the reflection name from the type's full name. For
                ' example, "COPERT.frm_results" gives the qualified name
                ' "COPERT.frm_results,COPERT" and the key "frm_results". For "A.B.C" only the
                ' second segment, "B", is kept.
                asm_path = get_form_name(form_to_open)
                asm_qual_name = form_to_open.AssemblyQualifiedName.Split(","c)(0) + "," + asm_name
                asm_path = form_to_open.AssemblyQualifiedName.Split(","c)(0).Split(CChar("."))(1)
            End If
            ' Without a tag, any open child with that name is reused. With a tag, the first child
            ' whose Tag equals it is reused, or any child of that name when the tag is "ALL".
            If tag_string = "" Then
                If get_loaded_form(asm_path, parent_form) IsNot Nothing Then
                    new_form = {get_loaded_form(asm_path, parent_form)}
                End If
            Else
                If get_loaded_forms(asm_path, parent_form, tag_string) IsNot Nothing Then
                    new_form = {get_loaded_forms(asm_path, parent_form, tag_string)(0)}
                End If
            End If
            ' GetType is told to throw on failure and to ignore case, so an unresolvable name
            ' lands in the Catch block instead of giving Nothing.
            t = Type.GetType(asm_qual_name, True, True)
            If new_form Is Nothing Then
                MAIN_FORM.is_busy = True
                ' An empty array receives the created instance. Everything below reads it back as
                ' new_form(0).
                ReDim new_form(-1)
                If param_array Is Nothing Then
                    ' An empty argument array makes Activator choose the parameterless
                    ' constructor.
                    ReDim param_array(-1)
                End If
                array_insert(new_form, DirectCast(Activator.CreateInstance(t, param_array), Form))

                If parent_form IsNot Nothing Then
                    new_form(0).MdiParent = parent_form
                End If
                If tag_string <> "" Then
                    new_form(0).Tag = tag_string
                End If
                new_form(0).WindowState = FormWindowState.Normal
                new_form(0).StartPosition = FormStartPosition.CenterScreen

                new_form(0).KeyPreview = True
                ProcessControls(DirectCast(new_form(0), Form))
                ' The handler is attached before Show, so it runs on the first Load that Show
                ' raises.
                AddHandler new_form(0).Load, AddressOf frm_load
                new_form(0).Show()

                If get_copert_grid(new_form(0), New Hashtable) IsNot Nothing Then
                    new_form(0).MinimumSize = New System.Drawing.Size(400, 250)
                End If

                ' This check runs after the grid check, so a form with both a grid and a pivot
                ' ends with the 400x400 minimum.
                If get_pivot_control(new_form(0), New Hashtable) IsNot Nothing Then
                    new_form(0).MinimumSize = New System.Drawing.Size(400, 400)
                End If

                If icon_form IsNot Nothing Then
                    new_form(0).Icon = icon_form
                End If

                ' When a parent is given, its icon replaces any icon_form set just above.
                If parent_form IsNot Nothing Then
                    new_form(0).Icon = parent_form.Icon
                End If

            Else
                ' A reused form is restored from minimized and raised instead of being created
                ' again.
                If new_form(0).WindowState = FormWindowState.Minimized Then
                    new_form(0).WindowState = FormWindowState.Normal
                End If
                new_form(0).BringToFront()
            End If
        Catch ex As Exception
            LOG(ex, "Loading form error : " + asm_path)
            DevExpress.XtraEditors.XtraMessageBox.Show("There was an error while loading form." + vbNewLine + vbNewLine +
                                                       "Error details : " + ex.Message, VARS.MSGBOX_TITLE,
                                                       MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Closes a form that was created before the failure, so no half-set-up window stays
            ' open.
            If new_form IsNot Nothing AndAlso new_form.Length > 0 AndAlso new_form(0) IsNot Nothing Then
                new_form(0).Close()
            End If
            Return Nothing
        Finally
            ' if no copert grid exist on form we enable parent form (main or wizard form)
            If new_form Is Nothing OrElse new_form.Length = 0 OrElse new_form(0) Is Nothing OrElse get_copert_grid(new_form(0), New Hashtable) Is Nothing Then
                MAIN_FORM.is_busy = False
            Else
                If get_copert_grid(new_form(0), New Hashtable) IsNot Nothing Then
                    'If we have a copert grid on form we manage the form closing and enabling from form
                End If
            End If
        End Try

        Return new_form(0)
    End Function


    ''' <summary>
    ''' Resizes a form on first load to fit its banded grid. Width follows the visible column widths
    ''' and height follows the row count. Both are clamped to 400–1000 wide and 300–450 high.
    ''' </summary>
    Private Shared Sub frm_load(ByVal sender As Object, ByVal e As EventArgs)
        Dim new_width As Integer
        Dim new_height As Integer
        Dim row_visible_width As Integer
        Dim view As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView
        Dim controls_width As Integer
        Dim frm_copert As Form = TryCast(sender, Form)

        If frm_copert Is Nothing Then
            Return
        End If

        view = get_copert_grid(frm_copert, New Hashtable)

        If view IsNot Nothing Then
            Dim stateInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo =
                             DirectCast(view.GetViewInfo(), DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo)

            'get the total width of grid
            For Each Column As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn In view.VisibleColumns
                ' Sums the on-screen widths of the visible columns. The 20 added next leaves room
                ' beyond the last column.
                row_visible_width += Column.VisibleWidth
            Next
            row_visible_width += 20

            ' Shrinks the form by the grid's spare width, but not below MinimumSize plus 2.
            ' Example: columns of 150+200+100 give 470, and a view 600 wide on a 700-wide form
            ' gives 570, then 590 after the frame. When the widths are equal, new_width is only
            ' the 20 added below, so the clamps decide it.
            If view.ViewRect.Width > row_visible_width Then
                If frm_copert.Width - (view.ViewRect.Width - row_visible_width) < frm_copert.MinimumSize.Width Then
                    new_width = frm_copert.MinimumSize.Width + 2
                Else
                    new_width = frm_copert.Width - (view.ViewRect.Width - row_visible_width)
                End If
            ElseIf view.ViewRect.Width < row_visible_width Then
                new_width = frm_copert.Width + (row_visible_width - view.ViewRect.Width)
            End If

            new_width += 20 'frame

            ' One row height per data row plus the header row, plus 120 for the button area.
            ' Example: height 20 and 5 rows give 20*6+120 = 240, which the minimum lifts to 300.
            new_height = (stateInfo.ColumnRowHeight * (view.RowCount + 1)) + 120
            'includes control buttons area of form

            controls_width = 10
            ' Only direct children are counted: 10 plus each non-grid control's width plus 15. The
            ' form is never narrower than this side-by-side layout. Forms without a grid leave
            ' this at 0.
            For Each ctr As Control In frm_copert.Controls
                If Not TypeOf ctr Is copert_grid Then
                    controls_width += ctr.Width + 15
                End If
            Next

        Else
            new_width = frm_copert.Width
            new_height = frm_copert.Height
        End If

        If new_width < controls_width Then
            new_width = controls_width
        End If

        'min to 400 at a time
        If new_width < 400 Then
            new_width = 400
        End If

        'max to 1000 at a time
        If new_width > 1000 Then
            new_width = 1000
        End If

        If new_height < 300 Then
            new_height = 300
        End If

        If new_height > 450 Then
            new_height = 450
        End If

        frm_copert.Size = New System.Drawing.Size(new_width, new_height)
    End Sub

    ''' <summary>
    ''' Returns the second dot-separated segment of the type's full name. This is the same key
    ''' load_form uses to find open forms.
    ''' </summary>
    Friend Shared Function get_form_name(ByRef form_to_open As Type) As String
        Dim asm_name As String = "COPERT"
        Dim asm_qual_name As String
        asm_qual_name = form_to_open.AssemblyQualifiedName.Split(","c)(0) + "," + asm_name
        Dim form_name As String = form_to_open.AssemblyQualifiedName.Split(","c)(0).Split(CChar("."))(1)
        Return form_name
    End Function

    ''' <summary>
    ''' Gives Nothing, not an empty array, when there is no parent, no match or an error, so callers
    ''' test for Nothing.
    ''' </summary>
    Friend Shared Function get_loaded_forms(ByVal form_name As String, ByRef parent_form As Form, ByVal tag_string As String) As Form()
        Dim new_form() As Form = New Form(-1) {}
        Dim tag As String = ""
        Dim mdi_child() As Form

        If parent_form Is Nothing Then
            Return Nothing
        End If

        Try
            mdi_child = parent_form.MdiChildren
            For Each frm As Form In mdi_child
                If Not frm.Tag Is Nothing Then
                    tag = frm.Tag.ToString
                End If
                ' A child matches by its Name or by its type-name segment. Its tag must equal
                ' tag_string, or tag_string must be "ALL".
                If (frm.Name.ToString = form_name Or
                 frm.GetType.AssemblyQualifiedName.Split(","c)(0).Split(CChar("."))(1) = form_name) And
                 (tag = tag_string.ToString Or tag_string.ToString = "ALL") Then
                    array_insert(new_form, frm)
                End If
            Next
            If new_form.Length = 0 Then
                Return Nothing
            Else
                Return new_form
            End If
        Catch ex As Exception
            LOG(ex, "Get load forms")
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the first MDI child of parent_form whose Name or type-name segment equals form_name,
    ''' with no tag check. Gives Nothing when there is none.
    ''' </summary>
    Friend Shared Function get_loaded_form(ByVal form_name As String, ByRef parent_form As Form) As Form
        Dim mdi_child() As Form

        If parent_form Is Nothing Then
            Return Nothing
        End If

        Try
            mdi_child = parent_form.MdiChildren
            For Each frm As Form In mdi_child
                If frm.Name.ToString = form_name Or
                 frm.GetType.AssemblyQualifiedName.Split(","c)(0).Split(CChar("."))(1) = form_name Then
                    Return frm
                End If
            Next
            Return Nothing
        Catch ex As Exception
            LOG(ex, "Get load forms")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only Form containers get handlers, and child controls are not visited. Removing before
    ''' adding keeps repeated calls on the same form from stacking duplicate handlers.
    ''' </summary>
    Friend Shared Sub ProcessControls(ByVal ctrlContainer As Control)
        Dim frm As Form

        frm = TryCast(ctrlContainer, Form)
        If Not frm Is Nothing Then
            RemoveHandler frm.KeyDown, AddressOf frm_KeyDown
            AddHandler frm.KeyDown, AddressOf frm_KeyDown
        End If

        If Not frm Is Nothing Then
            RemoveHandler frm.PreviewKeyDown, AddressOf frm_PreviewKeyDown
            AddHandler frm.PreviewKeyDown, AddressOf frm_PreviewKeyDown
        End If
    End Sub

    ''' <summary>
    ''' Escape closes the form only when check_close finds no edit or open popup to cancel first.
    ''' </summary>
    Private Shared Sub frm_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        Dim frm As Form = DirectCast(sender, Form)
        If e.KeyCode = Keys.Escape Then
            If FORMS.check_close(frm) Then
                frm.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same Escape rule as the preview handler. load_form sets KeyPreview, so the form sees the key
    ''' before the focused control does.
    ''' </summary>
    Friend Shared Sub frm_KeyDown(sender As Object, e As KeyEventArgs)
        Dim frm As Form = DirectCast(sender, Form)
        If e.KeyCode = Keys.Escape Then
            If FORMS.check_close(frm) Then
                frm.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False when the form is disabled or when an edit was in progress, so one Escape backs
    ''' out of the edit and a second one closes the form.
    ''' </summary>
    Private Shared Function check_close(ByRef frm As Form) As Boolean
        Dim view As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView
        Dim copert_pivot As DevExpress.XtraPivotGrid.PivotGridControl = Nothing
        Dim lookupCombo As DevExpress.XtraEditors.LookUpEdit = Nothing
        Dim can_close As Boolean = True
        Dim view_name As Hashtable
        Dim pivot_name As Hashtable
        Dim combo_name As Hashtable
        Dim current_edit As DevExpress.XtraEditors.BaseEdit = Nothing
        Dim i As Integer

        If Not frm.Enabled Then
            Return False
        End If

        ' Each table records the names already visited, so each search in the loop below returns
        ' the next unvisited control of its kind.
        view_name = New Hashtable
        pivot_name = New Hashtable
        combo_name = New Hashtable

        ' Looks at up to 21 grids, pivots and lookup combos, one of each per pass. It stops at the
        ' first pass that cancelled something.
        For i = 0 To 20
            view = FORMS.get_copert_grid(frm, view_name)
            'cell edit on view of form 
            If view IsNot Nothing Then
                view_name.Add(i, view.Name)
                ' An open cell editor or column errors are discarded, together with uncommitted
                ' row changes, rather than saved.
                current_edit = view.ActiveEditor
                If current_edit IsNot Nothing Then
                    view.HideEditor()
                    view.CancelUpdateCurrentRow()
                    can_close = False
                'value error on a column cell on view of form
                ElseIf view.HasColumnErrors Then
                    view.ClearColumnErrors()
                    view.HideEditor()
                    view.CancelUpdateCurrentRow()
                    can_close = False
                Else
                    view.Tag = Nothing
                End If
            End If

            'cell edit on pivot of form 
            copert_pivot = FORMS.get_pivot_control(frm, pivot_name)
            If copert_pivot IsNot Nothing Then
                pivot_name.Add(i, copert_pivot.Name)
                current_edit = copert_pivot.ActiveEditor
                If current_edit IsNot Nothing Then
                    copert_pivot.HideEditor()
                    can_close = False
                Else
                    copert_pivot.Tag = Nothing
                End If
            End If

            'cell edit on combobox of form 
            lookupCombo = FORMS.has_combo(frm, combo_name)
            If lookupCombo IsNot Nothing Then
                combo_name.Add(i, lookupCombo.Name)
                ' An open dropdown is closed instead of letting Escape close the form.
                If lookupCombo.IsPopupOpen Then
                    lookupCombo.ClosePopup()
                    can_close = False
                Else
                    lookupCombo.Tag = Nothing
                End If
            End If
            'end of combo lookup check on form

            If Not can_close Then
                Exit For
            End If
        Next i

        Return can_close
    End Function

    ''Check if form have a combobox to avoid arrows key browsing
    Friend Shared Function has_combo(ByVal ctrlContainer As Control, ByRef hash_names As Hashtable) As DevExpress.XtraEditors.LookUpEdit
        ' Searches depth-first and returns the first LookUpEdit whose name is not already a value
        ' in hash_names. Gives Nothing when there is none.
        Dim copert_combo As DevExpress.XtraEditors.LookUpEdit = Nothing

        For Each ctr As Control In ctrlContainer.Controls
            'find if form  has a combo
            If TypeOf ctr Is DevExpress.XtraEditors.LookUpEdit And Not hash_names.Contains(ctr.Name) Then
                copert_combo = TryCast(ctr, DevExpress.XtraEditors.LookUpEdit)
                If Not hash_names.ContainsValue(copert_combo.Name) Then
                    Return copert_combo
                End If
            End If

            If ctr.Controls.Count > 0 Then
                If has_combo(ctr, hash_names) IsNot Nothing Then
                    Return has_combo(ctr, hash_names)
                End If
            End If
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' Searches depth-first and returns the MainView, as a banded view, of the first GridControl
    ''' whose view name is not a value in hash_names. The search recurses into nested containers
    ''' such as panels.
    ''' </summary>
    Friend Shared Function get_copert_grid(ByVal ctrlContainer As Control, ByRef hash_names As Hashtable) As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView
        Dim copert_grid As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView = Nothing
        Dim grid_control As DevExpress.XtraGrid.GridControl = Nothing

        For Each ctr As Control In ctrlContainer.Controls

            'find if form  has a grid
            If TypeOf ctr Is DevExpress.XtraGrid.GridControl Then
                grid_control = TryCast(ctr, DevExpress.XtraGrid.GridControl)
                copert_grid = TryCast(TryCast(ctr, DevExpress.XtraGrid.GridControl).MainView, DevExpress.XtraGrid.Views.BandedGrid.BandedGridView)
                If Not hash_names.ContainsValue(copert_grid.Name) Then
                    Return copert_grid
                End If
            End If

            If ctr.Controls.Count > 0 Then
                If get_copert_grid(ctr, hash_names) IsNot Nothing Then
                    Return get_copert_grid(ctr, hash_names)
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Searches depth-first and returns the first PivotGridControl whose name is not a value in
    ''' hash_names, or Nothing when there is none.
    ''' </summary>
    Friend Shared Function get_pivot_control(ByVal ctrlContainer As Control, ByRef hash_names As Hashtable) As DevExpress.XtraPivotGrid.PivotGridControl
        Dim pivot_grid As DevExpress.XtraPivotGrid.PivotGridControl = Nothing

        For Each ctr As Control In ctrlContainer.Controls

            'find if form  has a pivot control
            If TypeOf ctr Is DevExpress.XtraPivotGrid.PivotGridControl AndAlso Not hash_names.Contains(ctr.Name) Then
                pivot_grid = TryCast(ctr, DevExpress.XtraPivotGrid.PivotGridControl)
                If Not hash_names.ContainsValue(pivot_grid.Name) Then
                    Return pivot_grid
                End If
            End If

            If ctr.Controls.Count > 0 Then
                If get_pivot_control(ctr, hash_names) IsNot Nothing Then
                    Return get_pivot_control(ctr, hash_names)
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first SplitContainerControl found depth-first. It has no exclusion table, so
    ''' repeated calls give the same control.
    ''' </summary>
    Friend Shared Function has_splitter(ByVal ctrlContainer As Control) As DevExpress.XtraEditors.SplitContainerControl
        Dim splitter_cont As DevExpress.XtraEditors.SplitContainerControl = Nothing

        For Each ctr As Control In ctrlContainer.Controls

            'find if form  has a splitter
            If TypeOf ctr Is DevExpress.XtraEditors.SplitContainerControl Then
                splitter_cont = TryCast(ctr, DevExpress.XtraEditors.SplitContainerControl)
                Return splitter_cont
            End If

            If ctr.Controls.Count > 0 Then
                If has_splitter(ctr) IsNot Nothing Then
                    Return has_splitter(ctr)
                End If
            End If
        Next

        Return Nothing
    End Function

End Class

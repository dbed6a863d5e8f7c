''' <summary>
''' Runs table export and import for a copert_grid through Windows file dialogs and hands the actual
''' work to worker_table_export or worker_table_import. Each call first stores the chosen
''' EXPORT_TABLE_TYPE in file_type, which the ext and filter properties read to configure the
''' dialog. Export gathers column names from LookUpEdit controls whose Tag is False and from the
''' visible grid columns. It also builds a filter expression from show_all_cols, then passes both
''' along with the baseline and project tables. Cancelling either dialog calls EndHistory(False) on
''' the grid and returns without creating a worker.
''' </summary>
Friend Class grid_imp_exp

    Private copert_grid As copert_grid
    Private grid_view As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView
    Private file_type As EXPORT_TABLE_TYPE


    ''' <summary>
    ''' An unlisted type yields an empty extension, so the suggested file name becomes export_name
    ''' followed by a bare dot.
    ''' </summary>
    Private ReadOnly Property ext As String
        Get
            Select Case file_type

                Case EXPORT_TABLE_TYPE.EXCEL_2010
                    Return "xlsx"

                Case EXPORT_TABLE_TYPE.EXCEL_2003
                    Return "xls"

                Case EXPORT_TABLE_TYPE.CSV
                    Return "csv"

                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Each value uses the FileDialog "description|pattern" format with a single entry; an unlisted
    ''' type gives an empty filter.
    ''' </summary>
    Private ReadOnly Property filter As String
        Get
            Select Case file_type

                Case EXPORT_TABLE_TYPE.EXCEL_2010
                    Return "MS EXCEL file 2007 - 2010 (*.xlsx)|*.xlsx"

                Case EXPORT_TABLE_TYPE.EXCEL_2003
                    Return "MS EXCEL file 1997 - 2003 (*.xls)|*.xls"

                Case EXPORT_TABLE_TYPE.CSV
                    Return "Comma-separated values file (*.csv)|*.csv"

                Case Else
                    Return ""

            End Select

        End Get
    End Property

    Public Sub New(ByRef copert_grid_local As copert_grid)

        copert_grid = copert_grid_local
        grid_view = copert_grid_local.grid_view

    End Sub


    Friend Sub export(ByVal file_type As EXPORT_TABLE_TYPE)

        Using saveFileDialog As New SaveFileDialog()
        ' This assignment must precede the With block, because filter and ext read file_type.
        Me.file_type = file_type

        With saveFileDialog

            .RestoreDirectory = True
            .InitialDirectory = last_path
            .Title = "Save export as..."
            .Filter = filter
            .DefaultExt = ext
            .FileName = export_name & "." & ext

            If .ShowDialog() = DialogResult.Cancel Then

                copert_grid.EndHistory(False)
                Exit Sub
            End If

        End With

        ' This starts empty and grows through array_insert: LookUpEdit names go first, then
        ' visible column field names in view order.
        Dim cols_to_export(-1) As String

        Dim lue As DevExpress.XtraEditors.LookUpEdit

        For Each ctrl As Control In copert_grid.Controls

            If TypeOf ctrl Is DevExpress.XtraEditors.LookUpEdit Then

                lue = ctrl
                ' A Tag of Nothing is skipped; any other Tag must be convertible by CBool, or this
                ' line throws.
                If lue.Tag IsNot Nothing AndAlso Not CBool(lue.Tag) Then
                    array_insert(cols_to_export, lue.Name)
                End If
            End If

        Next


        Dim col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn

        For Each col In grid_view.VisibleColumns
            array_insert(cols_to_export, col.FieldName)
        Next

        Dim worker As New worker_table_export

        With worker

            .file_path = saveFileDialog.FileName
            .file_type_table = file_type

            .base_table = copert_grid.baseline_table
            .proj_table = copert_grid.project_table

            .form_name = copert_grid.FindForm.Text

            .export_cols = cols_to_export

            ' Each field adds "name=filter AND ". For fields a and b this gives "a=x AND b=y AND
            ' ", and dropping the last four characters leaves "a=x AND b=y ". When show_all_cols
            ' is empty, the empty string is passed as is.
            Dim filte_rString As String = ""

            For Each fld_name In copert_grid.show_all_cols
                filte_rString &= fld_name & "=" & PROJECT.row_funcs.get_column_filter(fld_name, copert_grid.filter) & " AND "
            Next

            If String.IsNullOrEmpty(filte_rString) Then

                .initial_filter = filte_rString
            Else

                .initial_filter = filte_rString.Substring(0, filte_rString.Length - 4)
            End If

            ' Init is called only after every worker property has been set.
            .Init()
        End With

        End Using
    End Sub

    ''' <summary>
    ''' Import follows the same dialog pattern as export.
    ''' </summary>
    Friend Sub import(ByVal file_type_local As EXPORT_TABLE_TYPE)

        Using openFileDialog As New OpenFileDialog()
        file_type = file_type_local

        With openFileDialog

            .RestoreDirectory = True
            .InitialDirectory = last_path
            .Title = "Please select file to import . . ."
            .Filter = filter
            .DefaultExt = ext
            ' FilterIndex 1 selects the only entry that filter provides.
            .FilterIndex = 1
            .FileName = ""

            If .ShowDialog() = DialogResult.Cancel Then

                copert_grid.EndHistory(False)
                Exit Sub
            End If

        End With

        ' The import worker receives only the path, type and both tables; no column list or filter
        ' is sent.
        Dim worker As New worker_table_import

        With worker

            .file_path = openFileDialog.FileName
            .file_type_table = file_type_local
            .base_table = copert_grid.baseline_table
            .proj_table = copert_grid.project_table
            .Init()
        End With


        End Using
    End Sub

End Class

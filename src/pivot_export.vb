' Asks the user where to save a pivot grid export, then hands the work to worker_pivot_export.
' export sets file_type first, because the ext and filter properties derive the dialog's extension
' and filter from it. The worker receives the chosen path, the export type, the pivot control and
' the rows behind the control's BindingSource.
Imports DevExpress.XtraPivotGrid

Class pivot_export
    Dim pivot_control As PivotGridControl
    Sub New(ByRef pivot_control_local As PivotGridControl)
        pivot_control = pivot_control_local
    End Sub

    Private ReadOnly Property ext As String
        Get
            ' CSV types give csv, the 2003 types give xls, and the 2010 types, including the pivot
            ' table type, give xlsx. Any other type gives an empty extension.
            Select Case file_type
                Case EXPORT_PIVOT_TYPE.CSV_PIVOT, EXPORT_PIVOT_TYPE.CSV_DATA
                    Return "csv"
                Case EXPORT_PIVOT_TYPE.EXCEL_2003_DATA, EXPORT_PIVOT_TYPE.EXCEL_2003_PIVOT
                    Return "xls"
                Case EXPORT_PIVOT_TYPE.EXCEL_2010_DATA, EXPORT_PIVOT_TYPE.EXCEL_2010_PIVOT, EXPORT_PIVOT_TYPE.EXCEL_2010_PIVOT_TABLE
                    Return "xlsx"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Private ReadOnly Property filter As String
        Get
            Select Case file_type
                Case EXPORT_PIVOT_TYPE.CSV_PIVOT, EXPORT_PIVOT_TYPE.CSV_DATA
                    Return "Comma-separated values file (*.csv)|*.csv"
                Case EXPORT_PIVOT_TYPE.EXCEL_2003_DATA, EXPORT_PIVOT_TYPE.EXCEL_2003_PIVOT
                    Return "MS EXCEL file 1997 - 2003 (*.xls)|*.xls"
                Case EXPORT_PIVOT_TYPE.EXCEL_2010_DATA, EXPORT_PIVOT_TYPE.EXCEL_2010_PIVOT, EXPORT_PIVOT_TYPE.EXCEL_2010_PIVOT_TABLE
                    Return "MS EXCEL file 2007 - 2010 (*.xlsx)|*.xlsx"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Dim file_type As EXPORT_PIVOT_TYPE

    Friend Sub export(file_type_local As EXPORT_PIVOT_TYPE, IS_SINGLE_YEAR As Boolean)
        Dim browse As New SaveFileDialog

        file_type = file_type_local

        With browse
            .RestoreDirectory = True
            .InitialDirectory = last_path
            .Title = "Save export as..."
            .Filter = filter
            .DefaultExt = ext
            ' The suggested name is export_name plus the extension, so "report" with xlsx gives
            ' report.xlsx.
            .FileName = export_name & "." & ext
            ' Only Cancel stops the export; any other dialog result continues.
            If .ShowDialog = DialogResult.Cancel Then
                Exit Sub
            End If
        End With

        Dim _worker As New worker_pivot_export
        With _worker
            .file_path = browse.FileName
            .file_type_pivot = file_type_local
            .pivot_control = pivot_control
            ' The pivot grid's DataSource must be a BindingSource, or CType throws.
            .base_table = CType(pivot_control.DataSource, BindingSource).DataSource
            .IS_SINGLE_YEAR = IS_SINGLE_YEAR
            ' Init is called last, after every worker field has been set.
            .Init()
        End With
    End Sub

End Class

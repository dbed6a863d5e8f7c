' Base for background workers that read or write tabular files. Subclasses fill in the target
' path, the chosen table or pivot format and the DataTables to move. The ext property turns the
' table format into a file extension, and disposal releases the two tables before handing off to
' worker_base.
Imports System.ComponentModel
Imports Newtonsoft.Json

Public MustInherit Class worker_base_imp_exp
    Inherits worker_base
    Protected file_path_used As String
    Public file_type_table As EXPORT_TABLE_TYPE
    Public file_type_pivot As EXPORT_PIVOT_TYPE
    Public file_path As String
    Public base_table As DataTable
    Public proj_table As DataTable
    Public form_name As String
    Public initial_filter As String

    Protected filter_string As String
    Protected sheet_name As String

    ''' <summary>
    ''' Maps only file_type_table to an extension: EXCEL_2003 gives "xls", and any value outside the
    ''' three listed cases gives an empty string. file_type_pivot plays no part here.
    ''' </summary>
    Protected ReadOnly Property ext As String
        Get
            Select Case file_type_table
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

    Protected Sub New(ByVal msg As String, ByVal cancel As Boolean, ByVal PROG_TYPE As PROGRES_TYPE, Optional progress_path As String = "")
        MyBase.New(msg, cancel, PROG_TYPE, progress_path)

    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The disposedValue guard turns repeat calls into no-ops, so the tables and the base class
        ' are released once.
        If Not Me.disposedValue Then
            If base_table IsNot Nothing Then base_table.Dispose()
            base_table = Nothing
            If proj_table IsNot Nothing Then proj_table.Dispose()
            proj_table = Nothing

            GC.Collect()
            GC.WaitForPendingFinalizers()

            MyBase.Dispose(disposing)
        End If
        Me.disposedValue = True
    End Sub

#End Region

End Class

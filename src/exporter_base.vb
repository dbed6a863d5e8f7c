' Abstract base for exporters that write a DataTable, a DataSet or a DevExpress pivot grid to the
' path given at construction. to_data sends a table-built exporter to to_data_table and a
' DataSet-built one to to_data_set. to_pivot exports the public pivot_control, so that field must
' be assigned first. Subclasses share the format flag, the number-format strings and print_label,
' which builds header text from application and project state.
Imports DevExpress.XtraPivotGrid

Public MustInherit Class exporter_base

    Public pivot_control As PivotGridControl
    Protected file_path_used As String

    Protected format As Boolean = True
    Protected data_table As DataTable
    Protected data_set As DataSet = Nothing

    Public Sub New(ByRef data_table As DataTable, ByVal file_path_used As String)
        Me.data_table = data_table
        Me.file_path_used = file_path_used
    End Sub

    Public Sub New(ByRef data_set As DataSet, ByVal file_path_used As String)
        Me.data_set = data_set
        ' Clearing data_table is what makes to_data choose the DataSet branch.
        Me.data_table = Nothing
        Me.file_path_used = file_path_used
    End Sub


    'Main functions...
    MustOverride Sub to_pivot_table()

    Public Sub to_data()
        If Not data_table Is Nothing Then
            to_data_table()
        Else
            to_data_set()
        End If
    End Sub

    MustOverride Sub to_pivot()

    Protected MustOverride Sub to_data_table()

    Protected MustOverride Sub to_data_set()

    'Writting print labes..
    Protected Const dec_format As String = "#,##0.0"
    Protected Const int_format As String = "0"
    Protected Const str_format As String = "@"
    Protected Const prc_format As String = "#,##0.0%"
    Protected Const file_fond As String = "Calibri"

    ''' <summary>
    ''' Each part ends with the divider: a carriage return when add_lines is set, otherwise " | ".
    ''' The empty part after the date makes a blank line. Project name and active year are added
    ''' only when present. In entity run mode the year is shown by its label, otherwise by its
    ''' numeric ID.
    ''' </summary>
    Protected Function print_label(Optional ByVal add_lines As Boolean = True) As String
        print_label = ""
        Dim divider As String = IIf(add_lines, vbCr, " | ")

        print_label += "COPERT v." + VARS.COPERT_VERSION_STRING_SHOW + " automated export" + divider
        ' The en-US culture keeps month abbreviations in English whatever the machine locale.
        print_label += "Date created : " + Now.ToString("dd MMM yyyy, HH:mm", New Globalization.CultureInfo("en-US")) + divider

        print_label += divider

        If PROJECT.is_opened Then
            print_label += "Project : " + PROJECT.properties.Name + divider
        End If

        If Not PROJECT.active_year Is Nothing Then
            If PROJECT.properties.RUN_MODE = RUN_MODE.ENTITY Then
                print_label += PROJECT.properties.EntityLabel + " : " + PROJECT.active_year.label + divider
            Else
                print_label += "Year : " + CStr(PROJECT.active_year.year_ID) + divider
            End If
        End If

    End Function

End Class

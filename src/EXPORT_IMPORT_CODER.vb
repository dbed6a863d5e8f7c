''' <summary>
''' Converts in both directions between a year number and its LABEL text in PROJECT.tD_YEAR. When no
''' row matches, the input comes back unchanged as text. The fields hold only the working values of
''' the last call.
''' </summary>
Public Class export_import_coder
    Dim year_row As DataRow
    Dim year_rows() As DataRow
    Dim year_column_name As String

    Public Function codeYear(ByVal year_used As Int16) As String
        ' Find searches tD_YEAR's primary key with the year number.
        year_row = PROJECT.tD_YEAR.Rows.Find(year_used)
        year_column_name = year_used
        If year_row IsNot Nothing Then
            year_column_name = year_row.Item("LABEL")
        End If
        Return year_column_name
    End Function

    Public Function decodeYear(ByVal columnName As String) As String
        year_column_name = columnName
        ' Single quotes are doubled so the label stays a valid Select literal; e.g. a'b becomes
        ' 'a''b'.
        year_rows = PROJECT.tD_YEAR.Select("LABEL = '" & Replace(columnName, "'", "''") & "'")
        If (year_rows IsNot Nothing) And (year_rows.Count > 0) Then
            year_row = year_rows.First
            If year_row IsNot Nothing Then
                year_column_name = year_row.Item("YEAR")
            End If
        End If
        Return year_column_name
    End Function

End Class

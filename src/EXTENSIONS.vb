''' <summary>
''' Shared helpers: two ways to copy entries between property dictionaries, resizing of a 2-D array,
''' an action run on each item, and a DataTable column-projection extension that forwards to
''' DATA_TABLES.
''' </summary>
Module EXTENSIONS

    ''' <summary>
    ''' Plain overload that overwrites existing keys, whereas the extension version below keeps them
    ''' by default.
    ''' </summary>
    Public Sub CopyPropertiesFrom(ByVal target_properties As System.Data.PropertyCollection, ByVal source_properties As System.Data.PropertyCollection)
        If source_properties Is Nothing Then Exit Sub
        For Each o In source_properties
            ' An entry that is Nothing is replaced by an empty DictionaryEntry before the cast.
            If o Is Nothing Then o = New DictionaryEntry
            Dim d As DictionaryEntry
            d = o
            If target_properties.ContainsKey(d.Key) Then
                target_properties(d.Key) = d.Value
            Else
                target_properties.Add(d.Key, d.Value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies one row at a time in the flattened row-major layout: row i starts at i times the old
    ''' column count in the source and at i times newRoNum in the target. Example: resizing 2x3 to
    ''' 3x5 copies source elements 3..5 to target 5..7.
    ''' </summary>
    Public Sub ResizeArray(Of T)(ByRef original As T(,), ByVal newCoNum As Integer, ByVal newRoNum As Integer)
        Dim newArray(newCoNum - 1, newRoNum - 1) As T
        Dim columnCount = original.GetLength(1)
        Dim columnCount2 = newRoNum

        For i = 0 To original.GetUpperBound(0)
            Array.Copy(original, i * columnCount, newArray, i * columnCount2, columnCount)
        Next

        original = newArray
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub CopyPropertiesFrom(ByVal dest_propertiesdictionary As System.Collections.IDictionary, ByVal source_propertiesdictionary As System.Collections.IDictionary, Optional ByVal replace_existing_properties As Boolean = False)
        For Each kvp As System.Collections.DictionaryEntry In source_propertiesdictionary
            ' With the default False, keys already in the destination keep their values and only
            ' new keys are added.
            If replace_existing_properties OrElse Not dest_propertiesdictionary.Contains(kvp.Key) Then
                dest_propertiesdictionary(kvp.Key) = kvp.Value
            End If
        Next
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub ForEach(Of T)(ByVal source As IEnumerable(Of T), ByVal action As Action(Of T))
        For Each item In source
            action(item)
        Next
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Function get_columns_from_table(ByVal source_table As DataTable, table_name As String, ParamArray columns() As String) As DataTable
        ' Called through the module name, so it resolves to DATA_TABLES' function rather than to
        ' this extension.
        Return DATA_TABLES.get_columns_from_table(source_table, table_name, columns)
    End Function

End Module

''' <summary>
''' Wraps a DataColumn and keeps display and classification metadata in that column's
''' ExtendedProperties. When asked to fill properties, it looks the column name up in
''' COPERT.BASE._1_COLUMNS and copies seven fields into those properties. The getters read them back
''' and fall back to the column name, an empty string or False when a value is missing or of the
''' wrong type. Caption helpers combine the caption, the band text and a bracketed unit. The IS_
''' flags classify the column by its name, its key membership, its type code or lookup tables in the
''' base datasets. Because the state lives on the DataColumn, separate COLUMN objects for the same
''' column share it.
''' </summary>
Public Class COLUMN
    ''' <summary>
    ''' Set from the column's owning table by the first constructor; the name-only constructor
    ''' leaves it Nothing.
    ''' </summary>
    Public ReadOnly TABLE As TABLE
    Private dataColumn As DataColumn

    ''' <summary>
    ''' Wraps an existing column, so any property written later lands on the caller's column and is
    ''' seen by every other wrapper of it.
    ''' </summary>
    Sub New(ByRef dataColumn As DataColumn, Optional ByVal fill_properties As Boolean = False)
        Me.dataColumn = dataColumn
        Me.TABLE = New TABLE(dataColumn.Table)
        If fill_properties Then add_extened_properties()
    End Sub

    ''' <summary>
    ''' Builds a new DataColumn that has only a name and no table, for name-based checks and
    ''' lookups; IS_PRIMARY is False for such a column.
    ''' </summary>
    Sub New(ByVal col_name As String, ByVal fill_properties As Boolean)
        dataColumn = New DataColumn(col_name)
        Me.TABLE = Nothing
        If fill_properties Then add_extened_properties()
    End Sub

    Private Sub add_extened_properties()
        Dim dr As DataRow
        ' Find searches the primary key of _1_COLUMNS with the column name; when no row matches,
        ' nothing is written and the getters use their defaults.
        dr = COPERT.BASE._1_COLUMNS.Rows.Find(dataColumn.ColumnName)
        If dr IsNot Nothing Then
            ' Values are copied as stored, DBNull included; the getters' TypeOf checks then treat
            ' DBNull as missing.
            AddProp("BAND_CAPTION", dr("BAND_CAPTION"))
            AddProp("CAPTION", dr("CAPTION"))
            AddProp("CAPTION_SMALL", dr("CAPTION_SMALL"))
            AddProp("UNIT", dr("UNIT"))
            AddProp("IS_PERC", dr("IS_PERC"))
            AddProp("TYPE", dr("TYPE"))
            AddProp("IMPORT", dr("IMPORT"))
        End If
    End Sub

    ''' <summary>
    ''' Overwrites an existing key instead of calling Add, which would throw on a duplicate key.
    ''' </summary>
    Private Sub AddProp(ByVal prop_name As String, ByVal prop_val As Object)
        If dataColumn.ExtendedProperties.ContainsKey(prop_name) Then
            dataColumn.ExtendedProperties(prop_name) = prop_val
        Else
            dataColumn.ExtendedProperties.Add(prop_name, prop_val)
        End If
    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns Object; Nothing means the key is absent,
    ''' although a stored Nothing looks the same.
    ''' </summary>
    Public Function GetProp(ByVal prop_name As String)
        If dataColumn.ExtendedProperties.ContainsKey(prop_name) Then
            Return dataColumn.ExtendedProperties(prop_name)
        Else
            Return Nothing
        End If
    End Function

    Public ReadOnly Property ColumnName As String
        Get
            Return dataColumn.ColumnName
        End Get
    End Property

    ''' <summary>
    ''' Example: caption "Speed" with stored unit "km/h" gives "Speed [km/h]"; a non-empty unit_text
    ''' replaces the stored unit and is appended verbatim, without brackets.
    ''' </summary>
    Public Function get_caption_one_row_unit(Optional ByVal unit_text As String = "") As String
        Dim text As String = ""
        text = get_caption_full()
        If String.IsNullOrEmpty(unit_text) Then unit_text = get_unit()
        If Not String.IsNullOrEmpty(unit_text) Then text &= " " & unit_text
        Return text
    End Function

    ''' <summary>
    ''' Same as get_caption_one_row_unit, but the unit goes on a second line.
    ''' </summary>
    Public Function get_caption_full_unit(Optional ByVal unit_text As String = "") As String
        Dim text As String = ""
        text = get_caption_full()
        If String.IsNullOrEmpty(unit_text) Then unit_text = get_unit()
        If Not String.IsNullOrEmpty(unit_text) Then text &= vbNewLine & unit_text
        Return text
    End Function

    ''' <summary>
    ''' The small caption is "" when absent, so the result can start with a newline followed by the
    ''' unit.
    ''' </summary>
    Public Function get_caption_small_unit(Optional ByVal unit_text As String = "") As String
        Dim text As String = ""
        text = get_caption_small()
        If String.IsNullOrEmpty(unit_text) Then unit_text = get_unit()
        If Not String.IsNullOrEmpty(unit_text) Then text &= vbNewLine & unit_text
        Return text
    End Function

    Public Function get_band() As String
        Return get_band_text()
    End Function

    ''' <summary>
    ''' Uses the raw column name when no string CAPTION is stored.
    ''' </summary>
    Public Function get_caption_full() As String
        Dim text As String

        Dim prop As Object
        prop = GetProp("CAPTION")
        If prop IsNot Nothing AndAlso TypeOf prop Is String Then
            text = prop.ToString
        Else
            text = ColumnName
        End If

        ' Case-insensitive match on the band caption; e.g. band "Fuel Balance Data" turns "Energy"
        ' into "FB~Energy".
        If get_band_text.ToLower.Contains("fuel balance") Then text = "FB~" & text

        Return text
    End Function

    Public Function get_caption_small() As String
        Dim prop As Object
        prop = GetProp("CAPTION_SMALL")
        If prop IsNot Nothing AndAlso TypeOf prop Is String Then
            Return prop.ToString
        Else
            Return ""
        End If
    End Function

    Private Function get_band_text() As String
        Dim prop As Object
        Dim band_text As String
        prop = GetProp("BAND_CAPTION")
        If prop IsNot Nothing AndAlso TypeOf prop Is String Then
            band_text = prop.ToString
        Else
            band_text = ""
        End If

        Return band_text
    End Function

    Public Function get_unit() As String
        Dim prop As Object
        prop = GetProp("UNIT")
        ' An empty unit counts as no unit, so callers never receive "[]".
        If prop IsNot Nothing AndAlso TypeOf prop Is String AndAlso Not String.IsNullOrEmpty(prop.ToString) Then
            Return "[" & prop.ToString & "]"
        Else
            Return ""
        End If
    End Function

    Public ReadOnly Property IS_PERC As Boolean
        Get
            Dim prop As Object
            prop = GetProp("IS_PERC")
            ' Only a stored Boolean counts; a string such as "True", or DBNull, gives False.
            If prop IsNot Nothing AndAlso TypeOf prop Is Boolean Then
                Return prop
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IS_IMPORTED As Boolean
        Get
            Dim prop As Object
            prop = GetProp("IMPORT")
            If prop IsNot Nothing AndAlso TypeOf prop Is Boolean Then
                Return prop
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IS_VEH_ID As Boolean
        Get
            Return dataColumn.ColumnName.Equals("VEH_ID")
        End Get
    End Property

    Public ReadOnly Property IS_YEAR As Boolean
        Get
            Return dataColumn.ColumnName.Equals("YEAR")
        End Get
    End Property

    Public ReadOnly Property IS_PEAK As Boolean
        Get
            ' Name-prefix test: a name starting with OP_, PK_, R_ or H_ counts as peak.
            Return (ColumnName.Substring(0, 3).Equals("OP_") OrElse ColumnName.Substring(0, 3).Equals("PK_") OrElse ColumnName.Substring(0, 2).Equals("R_")) OrElse ColumnName.Substring(0, 2).Equals("H_")
        End Get
    End Property

    ''' <summary>
    ''' The only writable flag; sorting sets it on order columns so that later reads, such as
    ''' IS_VALUE, see them as order columns.
    ''' </summary>
    Public Property IS_ORDER As Boolean
        Get
            Dim prop As Object
            prop = GetProp("IS_ORDER")
            If prop IsNot Nothing AndAlso TypeOf prop Is Boolean Then
                Return prop
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            Dim prop As Object
            prop = GetProp("IS_ORDER")
            ' Both branches end with the key holding value; the split mirrors AddProp.
            If prop Is Nothing Then
                AddProp("IS_ORDER", value)
            Else
                dataColumn.ExtendedProperties("IS_ORDER") = value
            End If
        End Set
    End Property

    Public ReadOnly Property IS_PRIMARY As Boolean
        Get
            ' PrimaryKey is an array, so Contains here is the LINQ method comparing column
            ' references.
            Return dataColumn.Table IsNot Nothing AndAlso dataColumn.Table.PrimaryKey.Contains(dataColumn)
        End Get
    End Property

    Public ReadOnly Property IS_ID As Boolean
        Get
            ' True when get_table_id finds a lookup table for this column name.
            Return Me.get_table_id IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IS_VALUE As Boolean
        Get
            ' Value columns are whatever remains after key, order, YEAR and vehicle-descriptor
            ' columns are excluded.
            Return Not IS_PRIMARY AndAlso Not IS_ORDER AndAlso Not IS_YEAR AndAlso Not IS_VEH_COL
        End Get
    End Property

    ''' <summary>
    ''' A new array is built on each read; add_veh_order iterates it and takes its sort priority
    ''' from this order.
    ''' </summary>
    Public ReadOnly Property veh_cols As String()
        Get
            Return {"CATEGORY_ID", "FUEL_LABEL_ID", "SEGMENT_ID", "EURO_ID"}
        End Get
    End Property

    Public ReadOnly Property tech_cols As String()
        Get
            Return {"1_TECH_ID", "2_TECH_ID", "3_TECH_ID"}
        End Get
    End Property

    Public ReadOnly Property get_table_id As DataTable
        Get
            ' VEH_ID goes straight to the vehicles table, before the dataset scan.
            If IS_VEH_ID Then Return COPERT.BASE.tB_VEHICLES
            For Each dt As DataTable In COPERT.BASE.tA_DATASET.Tables
                ' Substring match against each table's first key column: a column named
                ' "CATEGORY_ID_ORDER" matches a table keyed on "CATEGORY_ID". The first matching
                ' table in collection order wins, and each scanned table is expected to have a
                ' primary key.
                If dataColumn.ColumnName.Contains(dt.PrimaryKey(0).ColumnName) Then Return dt
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property IS_VEH_COL As Boolean
        Get
            Return veh_cols.Contains(dataColumn.ColumnName)
        End Get
    End Property

    Public ReadOnly Property IS_TECH_COL As Boolean
        Get
            Return tech_cols.Contains(dataColumn.ColumnName)
        End Get
    End Property

    Public ReadOnly Property IS_INT As Boolean
        Get
            ' Signed and unsigned 32-bit types both count.
            Return Type.GetTypeCode(dataColumn.DataType) = TypeCode.Int32 OrElse Type.GetTypeCode(dataColumn.DataType) = TypeCode.UInt32
        End Get
    End Property

    Public ReadOnly Property IS_SMALLINT As Boolean
        Get
            Return Type.GetTypeCode(dataColumn.DataType) = TypeCode.Int16 OrElse Type.GetTypeCode(dataColumn.DataType) = TypeCode.UInt16
        End Get
    End Property

    Public ReadOnly Property IS_BOOL As Boolean
        Get
            Return Type.GetTypeCode(dataColumn.DataType) = TypeCode.Boolean
        End Get
    End Property

    ''' <summary>
    ''' Search order: first a tC_DATASET table that has this column and whose PARENT names a table
    ''' in that dataset, then any tC_DATASET table with the column, then the project fuel-balance
    ''' table, and last the column's own table, which is Nothing for a name-only column.
    ''' </summary>
    Public ReadOnly Property get_parent_table_from_column As DataTable
        Get
            Dim dt As DataTable = Nothing
            For Each dt In COPERT.BASE.tC_DATASET.Tables
                If dt.ExtendedProperties.ContainsKey("PARENT") AndAlso BASE.tC_DATASET.Tables.Contains(dt.ExtendedProperties("PARENT").ToString) AndAlso dt.Columns.Contains(ColumnName) Then Return dt
            Next
            For Each dt In COPERT.BASE.tC_DATASET.Tables
                If dt.Columns.Contains(ColumnName) Then Return dt
            Next
            If PROJECT.tH_FUEL_BALANCE IsNot Nothing AndAlso PROJECT.tH_FUEL_BALANCE.Columns.Contains(ColumnName) Then Return PROJECT.tH_FUEL_BALANCE
            Return dataColumn.Table
        End Get
    End Property
End Class

''' <summary>
''' Wraps a DataTable and reads table-level flags from its ExtendedProperties.
''' add_extened_properties copies SHOW_BIFUELS and SHOW_TECHS from the matching
''' COPERT.BASE._0_TABLES row, then fills every column's properties through COLUMN. The read-only
''' properties return False when a flag is missing or has the wrong type. PARENT and DYNAMIC are
''' only read in this class.
''' </summary>
Public Class TABLE
    Private ec As DataTable

    Public Sub New(ByRef TABLE As DataTable)
        ec = TABLE
    End Sub

    Public Sub add_extened_properties()
        'THESE PROPERTIES ARE ADDED TO THE EC OBJECT
        Dim dr As DataRow
        ' Matched by table name on the _0_TABLES key; with no matching row the table flags stay as
        ' they are, but the columns are still filled.
        dr = COPERT.BASE._0_TABLES.Rows.Find(ec.TableName)
        If dr IsNot Nothing Then
            add_extended_prop(ec, "SHOW_BIFUELS", dr("SHOW_BIFUELS"))
            add_extended_prop(ec, "SHOW_TECHS", dr("SHOW_TECHS"))
        End If

        'ADD COLUMNS EXTENED PROPERTIES
        For Each col1 As DataColumn In ec.Columns
            ' The COLUMN object is discarded; its constructor writes the properties onto col1
            ' itself.
            Dim col As New COLUMN(col1, True)
        Next
    End Sub

    ''' <summary>
    ''' Overwrites an existing key so repeated calls do not throw on Add.
    ''' </summary>
    Private Sub add_extended_prop(ByRef obj As DataTable, ByVal prop_name As String, ByVal prop_val As Object)
        If obj.ExtendedProperties.ContainsKey(prop_name) Then
            obj.ExtendedProperties(prop_name) = prop_val
        Else
            obj.ExtendedProperties.Add(prop_name, prop_val)
        End If
    End Sub

    Private Function get_extended_prop(ByRef obj As DataTable, ByVal prop_name As String)
        If obj.ExtendedProperties.ContainsKey(prop_name) Then
            Return obj.ExtendedProperties(prop_name)
        Else
            Return Nothing
        End If
    End Function

    Public ReadOnly Property show_bifuel_vehs As Boolean
        Get
            Dim prop As Object
            prop = get_extended_prop(ec, "SHOW_BIFUELS")
            If prop IsNot Nothing AndAlso TypeOf prop Is Boolean Then
                Return prop
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property show_techs As Boolean
        Get
            Dim prop As Object
            prop = get_extended_prop(ec, "SHOW_TECHS")
            If prop IsNot Nothing AndAlso TypeOf prop Is Boolean Then
                Return prop
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property has_parent As Boolean
        Get
            Dim prop As Object
            prop = get_extended_prop(ec, "PARENT")
            ' True only when PARENT is a string that names a table existing in tC_DATASET.
            If prop IsNot Nothing AndAlso TypeOf prop Is String AndAlso COPERT.BASE.tC_DATASET.Tables.Contains(prop.ToString) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property is_dynamic As Boolean
        Get
            Dim prop As Object
            prop = get_extended_prop(ec, "DYNAMIC")
            If prop IsNot Nothing AndAlso TypeOf prop Is Boolean Then
                Return CBool(prop)
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property is_result As Boolean
        Get
            ' Result tables are recognised by belonging to the project's H dataset instance.
            Return ec.DataSet Is PROJECT.tH_DATASET
        End Get
    End Property
End Class

''' <summary>
''' Exposes the project's settings as typed properties over the first row of PROJECT.tD_PROJECT,
''' creating that row with a new GUID and the running version when the table is empty. Every setter
''' writes its column and then calls AcceptChanges on the row, so edits are committed at once and
''' never show as pending. Getters map DBNull to defaults such as an empty string, -1,
''' Date.MinValue, "Year" or False, or throw for run mode and tier type. Name reads tA_COUNTRY and
''' EntityLabelPlural reads the global PROJECT.properties instance.
''' </summary>
Public Class project_properties
    ''' <summary>
    ''' Bound once in the constructor; every property reads and writes this row.
    ''' </summary>
    Private data_row_project As DataRow
    Public Sub New()
        ' Only row 0 is ever used; a new row is built, added and committed before DateCreated is
        ' set, because that setter writes into this row.
        If PROJECT.tD_PROJECT.Rows.Count = 0 Then
            ''new
            data_row_project = PROJECT.tD_PROJECT.NewRow
            data_row_project.Item("PROJECT_ID") = Guid.NewGuid.ToString
            data_row_project.Item("COPERT_VER") = COPERT_VERSION_STRING
            PROJECT.tD_PROJECT.Rows.Add(data_row_project)
            data_row_project.AcceptChanges()
            Me.DateCreated = DateTime.Now
        Else
            data_row_project = PROJECT.tD_PROJECT.Rows(0)
        End If
    End Sub

    ReadOnly Property ID As String
        Get
            Return data_row_project.Item("PROJECT_ID").ToString
        End Get
    End Property

    ReadOnly Property CopertVersion As String
        Get
            If Not data_row_project.Item("COPERT_VER") Is DBNull.Value Then
                Return data_row_project.Item("COPERT_VER").ToString
            Else
                ' A row with no stored version is reported as 5.0.0.
                Return "5.0.0"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads DBNull as Nothing, which for a Date is Date.MinValue, and the setter stores DBNull for
    ''' Date.MinValue, so an unset date round-trips as MinValue; DateEdited and DateSaved follow the
    ''' same pattern.
    ''' </summary>
    Property DateCreated As Date
        Get
            If Not data_row_project.Item("DATE_CREATED") Is DBNull.Value Then
                Return Convert.ToDateTime(data_row_project.Item("DATE_CREATED"))
            Else
                Return Nothing
            End If
        End Get
        Set(value As Date)
            If value = Nothing Then
                data_row_project.Item("DATE_CREATED") = DBNull.Value
            Else
                data_row_project.Item("DATE_CREATED") = value
            End If
            data_row_project.AcceptChanges()
        End Set
    End Property
    Property DateEdited As Date
        Get
            If Not data_row_project.Item("DATE_EDITED") Is DBNull.Value Then
                Return Convert.ToDateTime(data_row_project.Item("DATE_EDITED"))
            Else
                Return Nothing
            End If
        End Get
        Set(value As Date)
            If value = Nothing Then
                data_row_project.Item("DATE_EDITED") = DBNull.Value
            Else
                data_row_project.Item("DATE_EDITED") = value
            End If
            data_row_project.AcceptChanges()
        End Set
    End Property
    Property DateSaved As Date
        Get
            If Not data_row_project.Item("DATE_SAVED") Is DBNull.Value Then
                Return Convert.ToDateTime(data_row_project.Item("DATE_SAVED"))
            Else
                Return Nothing
            End If
        End Get
        Set(value As Date)
            If value = Nothing Then
                data_row_project.Item("DATE_SAVED") = DBNull.Value
            Else
                data_row_project.Item("DATE_SAVED") = value
            End If
            data_row_project.AcceptChanges()
        End Set
    End Property

    Public Property Name As String
        Get
            ' With a country set (CountryId 0 or above) the name comes from that country's row in
            ' tA_COUNTRY, found by primary key, and the stored NAME is ignored; otherwise the
            ' stored NAME or an empty string is returned.
            If Me.CountryId < 0 Then
                If Not data_row_project.Item("NAME") Is DBNull.Value Then
                    Return data_row_project.Item("NAME").ToString
                Else
                    Return ""
                End If
            Else
                Return tA_COUNTRY.Rows.Find(Me.CountryId).Item("NAME").ToString
            End If

        End Get
        Set(value As String)
            ' Empty text or Nothing (which Visual Basic compares equal to "") clears the column;
            ' longer text is cut to at most 99 characters, e.g. a 100- or 150-character name keeps
            ' its first 99, while a 99-character one is kept whole.
            If value = "" Then
                data_row_project.Item("NAME") = DBNull.Value
            Else
                'N.B. Setting a value < 100 characters
                data_row_project.Item("NAME") = value.Substring(0, If(value.Length >= 100, 99, value.Length))
            End If
            data_row_project.AcceptChanges()
        End Set
    End Property
    Public Property Description As String
        Get
            If Not data_row_project.Item("DESCRIPTION") Is DBNull.Value Then
                Return data_row_project.Item("DESCRIPTION").ToString
            Else
                Return ""
            End If
        End Get
        Set(value As String)
            ' Stores the value as given, with none of the truncation or empty-to-DBNull mapping
            ' that Name applies.
            data_row_project.Item("DESCRIPTION") = value
            data_row_project.AcceptChanges()
        End Set
    End Property

    Public Property CountryId As Short
        Get
            If Not data_row_project.Item("COUNTRY_ID") Is DBNull.Value Then
                Return Convert.ToInt16(data_row_project.Item("COUNTRY_ID"))
            Else
                Return -1
            End If
        End Get
        Set(value As Short)
            ' Only values of 0 or more are checked against tA_COUNTRY's primary key; a negative
            ' value is stored unchecked and makes Name fall back to the stored NAME.
            If value > -1 Then
                If tA_COUNTRY.Rows.Find(value) Is Nothing Then Throw New Exception("Country ID is not valid")
            End If
            data_row_project.Item("COUNTRY_ID") = value
            data_row_project.AcceptChanges()
        End Set
    End Property


    Public Property RUN_MODE As RUN_MODE
        Set(ByVal value As RUN_MODE)
            ' Rejects any value that is not a defined member of the enum, such as an integer cast
            ' to RUN_MODE that names no member.
            Dim values = [Enum].GetValues(GetType(RUN_MODE))
            If Array.IndexOf(values, value) < 0 Then Throw New worker_warning_error("Please select a valid run mode.")
            data_row_project.Item("RUN_MODE") = value
            data_row_project.AcceptChanges()
        End Set
        Get
            ' There is no default: reading before a run mode is stored throws
            ' worker_warning_error.
            If Not data_row_project.Item("RUN_MODE") Is DBNull.Value Then
                Return CType(Convert.ToInt16(data_row_project.Item("RUN_MODE")), COPERT.RUN_MODE)
            Else
                Throw New worker_warning_error("Not valid run mode value.")
            End If
        End Get
    End Property

    Public Property EntityLabel As String
        Get
            ' Both DBNull and an empty string fall back to "Year".
            If Not data_row_project.Item("ENTITY_LABEL") Is DBNull.Value AndAlso Not String.IsNullOrEmpty(data_row_project.Item("ENTITY_LABEL").ToString) Then
                Return data_row_project.Item("ENTITY_LABEL").ToString
            Else
                Return "Year"
            End If
        End Get
        Set(value As String)
            data_row_project.Item("ENTITY_LABEL") = value
            data_row_project.AcceptChanges()
        End Set
    End Property

    Public ReadOnly Property EntityLabelPlural As String
        Get
            ' Reads the run mode through the global PROJECT.properties rather than this instance
            ' and throws if it is unset; e.g. the label "Year" gives "Years" in YEAR mode and
            ' "Year(s)" in any other mode.
            Return Me.EntityLabel & If(PROJECT.properties.RUN_MODE = COPERT.RUN_MODE.YEAR, "s", "(s)")
        End Get
    End Property

    ReadOnly Property HasSaved As Boolean
        Get
            ' Compares DateSaved with Date.MinValue to the second, so a never-saved project
            ' (DBNull, read as MinValue) gives False.
            Return Not DateSaved.ToString("yyyy MM dd HH:mm:ss").Equals(Date.MinValue.ToString("yyyy MM dd HH:mm:ss"))
        End Get
    End Property

    Public Property TIER_TYPE As TIER_TYPE
        Set(ByVal value As TIER_TYPE)
            Dim values = [Enum].GetValues(GetType(TIER_TYPE))
            ' Uses the same defined-member check as RUN_MODE, and reading before a value is stored
            ' likewise throws.
            If Array.IndexOf(values, value) < 0 Then Throw New worker_warning_error("Please select a valid run mode.")
            data_row_project.Item("TIER_TYPE") = value
            data_row_project.AcceptChanges()
        End Set
        Get
            If Not data_row_project.Item("TIER_TYPE") Is DBNull.Value Then
                Return CType(Convert.ToInt16(data_row_project.Item("TIER_TYPE")), COPERT.TIER_TYPE)
            Else
                Throw New worker_warning_error("Not valid tier type value.")
            End If
        End Get
    End Property


    Property AllYears() As Boolean
        Get
            ' Reading has a side effect: a DBNull value is replaced by False and committed, so the
            ' row changes on first read.
            If data_row_project.Item("ALL_YEARS") Is DBNull.Value Then
                data_row_project.Item("ALL_YEARS") = False
                data_row_project.AcceptChanges()
            End If
            Return Convert.ToBoolean(data_row_project.Item("ALL_YEARS"))
        End Get
        Set(ByVal value As Boolean)
            data_row_project.Item("ALL_YEARS") = value
            data_row_project.AcceptChanges()
        End Set
    End Property
End Class

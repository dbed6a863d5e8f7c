' Reads the loaded COPERT data and maps its sheets, years and vehicle rows onto the base model.
' The constructor lists the importable input columns plus per-pollutant user emission-factor
' columns, and builds a vehicle table keyed by the four label names of each non-secondary base
' vehicle. ParseJson needs _copertData set first. It matches sheets by name, takes the valid years
' from the STOCK sheet, adds a new vehicle ID for each unseen label key, and records which vehicle
' IDs appear in each year. The properties, GetVehLabels and GetCellVal read those results, so they
' depend on ParseJson having run.
Imports Newtonsoft.Json
Public MustInherit Class ImporterAbstract
    ''' <summary>
    ''' Vehicles keyed by their four label names; ParseJson appends rows for label keys not already
    ''' present and leaves IS_BASE null on them.
    ''' </summary>
    Private ReadOnly dtVehsLabels As DataTable
    ''' <summary>
    ''' Holds the same rows as dtVehsLabels but keyed by VEH_ID. It has no key and no rows until
    ''' ParseJson fills it, so Rows.Find in GetVehLabels throws before then.
    ''' </summary>
    Private ReadOnly dtVehsIDs As DataTable
    Protected ReadOnly importPath As String
    Protected ReadOnly allImportsColumns As New List(Of COLUMN)
    Protected _copertData As COPERT.CopertData
    Private _ImportedSheets As List(Of COLUMN)
    Private _Years As List(Of Short)
    ''' <summary>
    ''' Per import year, the distinct vehicle IDs whose label key occurs in that year of any
    ''' imported sheet backed by a VEH_ID table.
    ''' </summary>
    Private _VehIDs As Dictionary(Of Short, List(Of Short))
    ''' <summary>
    ''' Per year, the subset of _VehIDs that ParseJson added rather than took from the base
    ''' vehicles.
    ''' </summary>
    Private _VehIDsUser As Dictionary(Of Short, List(Of Short))
    MustOverride Sub Init()
    MustOverride Function ConstructActualImportFile() As String
    Public Sub New(importPath As String)
        Dim drow As DataRow
        Dim bf As New BifuelFuncs
        Me.importPath = importPath
        'get all inputs to import
        Dim aImportInputs = BASE._1_COLUMNS.Select("[TYPE] = 'INPUT' AND [IMPORT] = 1", "ORDERBY ASC")
        ' Rows are ordered by ORDERBY, so the column list keeps that order.
        allImportsColumns = aImportInputs.Select(Function(x) New COLUMN(x("COLUMN_NAME").ToString, True)).ToList
        'add public di user defined
        allImportsColumns = allImportsColumns.Union(GetUserCustomeSheets).ToList
        '
        dtVehsLabels = New DataTable("VEHICLES")
        dtVehsLabels.Columns.Add("CATEGORY_ID", GetType(String))
        dtVehsLabels.Columns.Add("FUEL_LABEL_ID", GetType(String))
        dtVehsLabels.Columns.Add("SEGMENT_ID", GetType(String))
        dtVehsLabels.Columns.Add("EURO_ID", GetType(String))
        dtVehsLabels.Columns.Add("VEH_ID", GetType(Short))
        dtVehsLabels.Columns.Add("IS_BASE", GetType(Boolean))
        ' The key is the four label names, so ParseJson can look up a sheet row's key parts
        ' directly with Rows.Find.
        dtVehsLabels.PrimaryKey = {"CATEGORY_ID", "FUEL_LABEL_ID", "SEGMENT_ID", "EURO_ID"}.Select(Function(x) dtVehsLabels.Columns(x)).ToArray
        For Each vehRow As DataRow In BASE.tB_VEHICLES.Rows
            ' Secondary bifuel vehicles get no label row, so their IDs can never come out of a key
            ' lookup.
            If bf.get_type(vehRow) = BIFUEL_TYPE.SECONDARY Then Continue For
            drow = dtVehsLabels.NewRow
            ' Each ID is replaced by its lookup NAME; an ID missing from a lookup table makes Find
            ' return Nothing and the indexer throw.
            drow("CATEGORY_ID") = BASE.tA_CATEGORY.Rows.Find(vehRow("CATEGORY_ID"))("NAME")
            drow("FUEL_LABEL_ID") = BASE.tA_FUEL_LABEL.Rows.Find(vehRow("FUEL_LABEL_ID"))("NAME")
            drow("SEGMENT_ID") = BASE.tA_SEGMENT.Rows.Find(vehRow("SEGMENT_ID"))("NAME")
            drow("EURO_ID") = BASE.tA_EURO.Rows.Find(vehRow("EURO_ID"))("NAME")
            drow("VEH_ID") = vehRow("VEH_ID")
            drow("IS_BASE") = True
            dtVehsLabels.Rows.Add(drow)
        Next
        dtVehsLabels.AcceptChanges()
        ' Clone copies the columns and key but no rows; the key is then dropped so ParseJson can
        ' import rows before keying by VEH_ID.
        dtVehsIDs = dtVehsLabels.Clone
        dtVehsIDs.PrimaryKey = Nothing
    End Sub
    Public Function GetUserCustomeSheets() As List(Of COLUMN)
        Dim dTab = New DataTable("NEW_COLS")
        dTab.Columns.Add("VEH_ID")
        ' Adds one column per pollutant with ID up to 27, named NEW_ plus the cleaned name
        ' (Exhaust replaced by TSP) plus _EF, each tagged IS_NEW for ImportedSheetsUser.
        BASE.tA_POLLUTANT.Select("POLLUTANT_ID <= 27", "ORDER ASC").ToList.ForEach(Sub(x) dTab.Columns.Add("NEW_" & clear_sheet_name(x("NAME").ToString.Replace("Exhaust", "TSP")) & "_EF").ExtendedProperties.Add("IS_NEW", True))
        dTab.PrimaryKey = {dTab.Columns("VEH_ID")}
        dTab.AcceptChanges()
        ' The VEH_ID column is returned as well, without the IS_NEW tag.
        Return dTab.Columns.Cast(Of DataColumn).Select(Function(x) New COLUMN(x, False)).ToList
    End Function
    Public Function GetVehLabels(ByVal VEH_ID As Short) As String()
        Dim dr = dtVehsIDs.Rows.Find(VEH_ID)
        If dr Is Nothing Then Throw New Exception("Cannot find this vehicle ID in import list.")
        Return {"CATEGORY_ID", "FUEL_LABEL_ID", "SEGMENT_ID", "EURO_ID"}.Select(Function(x) dr(x).ToString).ToArray
    End Function
    Protected Sub ParseJson()
        Dim i As Short
        'imported sheets
        _ImportedSheets = allImportsColumns.Where(Function(c) CopertData.SHEETS.Any(Function(s) clear_sheet_name(c.get_caption_full).ToUpper.Trim.Equals(s.NAME.ToUpper.Trim))).ToList
        If _ImportedSheets.Count = 0 Then Throw New Exception("Could not found any sheets to import.")
        'get all years
        _Years = CopertData.SHEETS.Where(Function(s) s.NAME.ToUpper.Trim.Equals("STOCK")).SelectMany(Function(x) x.YEARS.Select(Function(s) s.YEAR).Distinct.Where(Function(y) Short.TryParse(y, i) AndAlso BASE.tA_YEAR.Rows.Find(i) IsNot Nothing).OrderBy(Function(y) Convert.ToInt16(y)).Select(Function(y) Convert.ToInt16(y))).Distinct.ToList
        If _Years.Count = 0 Then Throw New Exception("Could not found any years to import.")
        'create vehlabels
        _ImportedSheets.Where(Function(c) c.get_parent_table_from_column IsNot Nothing AndAlso c.get_parent_table_from_column.Columns.Contains("VEH_ID")).SelectMany(Function(x) CopertData.SHEETS.First(Function(s) clear_sheet_name(x.get_caption_full).ToUpper.Trim.Equals(s.NAME.ToUpper.Trim)).YEARS.SelectMany(Function(y) y.DATA.Select(Function(d) d.KEY.Where(Function(k) k IsNot Nothing).Select(Function(k) k.Split("~"c).First.Trim).ToArray))).Distinct(New StringArrComparer).Where(Function(k) k.Count = dtVehsLabels.PrimaryKey.Count AndAlso k.All(Function(e) Not String.IsNullOrEmpty(e)) AndAlso dtVehsLabels.Rows.Find(k.ToArray) Is Nothing).ToList.ForEach(Sub(k) dtVehsLabels.Rows.Add(k.Cast(Of Object).Concat(New Object() {Convert.ToInt16(dtVehsLabels.Compute("MAX(VEH_ID)", "")) + 1}).ToArray).AcceptChanges())
        ' Copies every row, base and new, before keying by VEH_ID; IDs stay unique because each
        ' new one is above the previous maximum.
        dtVehsLabels.Rows.Cast(Of DataRow).ToList.ForEach(Sub(x) dtVehsIDs.ImportRow(x))
        dtVehsIDs.PrimaryKey = {"VEH_ID"}.Select(Function(x) dtVehsIDs.Columns(x)).ToArray
        dtVehsIDs.AcceptChanges()
        _VehIDs = New Dictionary(Of Short, List(Of Short))
        For Each y In _Years
            ' Uses the same key extraction as above, limited to year y; keys that match no label
            ' row are skipped, and a year left with no IDs throws.
            _VehIDs.Add(y, _ImportedSheets.Where(Function(c) c.get_parent_table_from_column IsNot Nothing AndAlso c.get_parent_table_from_column.Columns.Contains("VEH_ID")).SelectMany(Function(x) CopertData.SHEETS.First(Function(s) clear_sheet_name(x.get_caption_full).ToUpper.Trim.Equals(s.NAME.ToUpper.Trim)).YEARS.Where(Function(s) s.YEAR.Equals(y.ToString)).SelectMany(Function(s) s.DATA.Select(Function(d) d.KEY.Where(Function(e) e IsNot Nothing).Select(Function(e) e.Split("~"c).First.Trim).ToArray))).Where(Function(k) k.Count = dtVehsLabels.PrimaryKey.Count).Select(Function(k) dtVehsLabels.Rows.Find(k.ToArray)).Where(Function(r) r IsNot Nothing).Select(Function(r) Convert.ToInt16(r("VEH_ID"))).Distinct.ToList)
            If _VehIDs(y).Count = 0 Then Throw New Exception("Could not found any vehicles to import for year [" & y.ToString & "].")
        Next
        ' New rows were added without IS_BASE, so a null or non-true flag marks an ID as
        ' user-defined.
        Dim userIDs = dtVehsLabels.Select("IS_BASE IS NULL OR IS_BASE <> 1").Cast(Of DataRow).Select(Function(x) Convert.ToInt16(x("VEH_ID"))).ToList
        _VehIDsUser = _VehIDs.ToDictionary(Function(k) k.Key, Function(v) v.Value.Where(Function(x) userIDs.Contains(x)).ToList)
    End Sub
    Public ReadOnly Property Years As List(Of Short)
        Get
            ' Returns a fresh sorted copy, so callers cannot change the stored list.
            Return _Years.OrderBy(Function(x) x).ToList
        End Get
    End Property
    Public ReadOnly Property VehIDsBase As Dictionary(Of Short, List(Of Short))
        Get
            ' Base IDs for each year are that year's _VehIDs minus its user IDs; a new dictionary
            ' is built on every read.
            Return _VehIDs.ToDictionary(Function(k) k.Key, Function(b) _VehIDs(b.Key).Where(Function(x) Not _VehIDsUser(b.Key).Contains(x)).ToList)
        End Get
    End Property
    Public ReadOnly Property VehIDsUser As Dictionary(Of Short, List(Of Short))
        Get
            Return _VehIDsUser
        End Get
    End Property
    Public ReadOnly Property ImportedSheetsBase As List(Of String)
        Get
            ' Columns without an IS_NEW property, or with it false, count as base sheets.
            Return _ImportedSheets.Where(Function(x) x.GetProp("IS_NEW") Is Nothing OrElse Not Convert.ToBoolean(x.GetProp("IS_NEW"))).Select(Function(x) x.ColumnName).ToList()
        End Get
    End Property
    Public ReadOnly Property ImportedSheetsUser As List(Of String)
        Get
            Return _ImportedSheets.Where(Function(x) x.GetProp("IS_NEW") IsNot Nothing AndAlso Convert.ToBoolean(x.GetProp("IS_NEW"))).Select(Function(x) x.ColumnName).ToList()
        End Get
    End Property
    Public ReadOnly Property CopertData As CopertData
        Get
            Return _copertData
        End Get
    End Property
    Public Function GetCellVal(sheetName As String, year As String, VEH_ID As Short) As Double?
        Dim sheet As CopertData_SHEET = Nothing, xsheet As CopertData_YEAR = Nothing, data As CopertData_DATA = Nothing
        ' Unlike ParseJson, the sheet name and year must match exactly, including case and spaces;
        ' any miss returns Nothing.
        sheet = CopertData.SHEETS.FirstOrDefault(Function(x) x.NAME.Equals(sheetName))
        If sheet IsNot Nothing Then xsheet = sheet.YEARS.FirstOrDefault(Function(x) x.YEAR.Equals(year))
        ' The key, each part cut at "~" and trimmed, must equal the vehicle's four labels in
        ' order. An unknown VEH_ID throws.
        If xsheet IsNot Nothing Then data = xsheet.DATA.FirstOrDefault(Function(x) x.KEY.Where(Function(e) e IsNot Nothing).Select(Function(e) e.Split("~"c).First.Trim).SequenceEqual(GetVehLabels(VEH_ID)))
        If data IsNot Nothing Then Return data.VALtoDouble
        Return Nothing
    End Function

End Class

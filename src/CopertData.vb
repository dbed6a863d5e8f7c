' Models COPERT input as sheets that hold year columns, and year columns that hold values with
' their key cells. It also supplies helpers for reading worksheet cells through EPPlus. The
' importers build or deserialize a CopertData, and its property names are the JSON field names
' that Newtonsoft maps. StringArrComparer compares key arrays by their content.
Imports System.Globalization
Imports Newtonsoft.Json

Public Class CopertData_DATA
	
	''' <summary>
	''' Identification key of data (sorted by columns)
	''' </summary>
	Property KEY As List(Of String)

	''' <summary>
	''' Value
	''' </summary>
	Property VAL As String

	''' <summary>
	''' Value string to double
	''' </summary>
	Public Function VALtoDouble() As Double?
		Dim f As Double

		' NumberStyles.Any with the invariant culture accepts signs, thousands separators and
		' exponents with a dot decimal, so "1,234.5" gives 1234.5; text that fails to parse yields
		' Nothing rather than zero.
		If Double.TryParse(VAL, NumberStyles.Any, CultureInfo.InvariantCulture, f) Then
			Return f
		Else
			Return Nothing
		End If

	End Function

End Class

Public Class CopertData
	Property SHEETS As List(Of CopertData_SHEET)
End Class

Public Class CopertData_SHEET
	Property NAME As String
	Property YEARS As List(Of CopertData_YEAR)
End Class

Public Class CopertData_YEAR
	Property YEAR As String
	Property DATA As List(Of CopertData_DATA)
End Class

Public Class StringArrComparer
	Inherits EqualityComparer(Of String())
	Public Overrides Function Equals(x() As String, y() As String) As Boolean
		If x.Count <> y.Count Then
			Return False
		End If

		' Arrays match only when they have equal length and equal strings at every position.
		For j = 0 To x.Count - 1
			If Not x(j) = y(j) Then
				Return False
			End If
		Next
		Return True
	End Function
	Public Overrides Function GetHashCode(sList() As String) As Integer
		Dim hashCode As Integer = 0
		For Each s As String In sList
			' XOR ignores order, so {"a","b"} and {"b","a"} hash alike and Equals then tells them
			' apart.
			hashCode = hashCode Xor s.GetHashCode
		Next
		Return hashCode
	End Function
End Class

Public Class XLSXFuncs
	Public Function IsCell(cell As OfficeOpenXml.ExcelRange) As Boolean
		Return cell IsNot Nothing AndAlso cell.Value IsNot Nothing
	End Function

	Public Function GetCellYear(cell As OfficeOpenXml.ExcelRange, Optional compareYear As Short = 0) As Short
		Dim compYear As Short = 0

		If IsCell(cell) Then
			' Only the first four characters are parsed, so a header "2020_OP" counts as 2020 if
			' that year is found in BASE.tA_YEAR; compareYear 0 accepts any such year, and a
			' rejected cell returns 0.
			If cell.GetValue(Of String).Length >= 4 AndAlso
				Short.TryParse(cell.GetValue(Of String).Substring(0, 4), compYear) AndAlso
				BASE.tA_YEAR.Rows.Find(compYear) IsNot Nothing AndAlso
				(
					compareYear = 0 OrElse
					compareYear = compYear
				) Then

				Return compYear
			End If
		End If
		Return 0
	End Function

	Public Function IsCellStr(cell As OfficeOpenXml.ExcelRange, compareStr As String) As Boolean
		Return IsCell(cell) AndAlso cell.GetValue(Of String).Equals(compareStr)
	End Function

End Class

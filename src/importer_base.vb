''' <summary>
''' Abstract reader for tabular import files. A subclass opens the stored path in init, picks a
''' sheet, and reports count_rows and exists. row then positions it on a record, and cell_obj or
''' cell_str read that record by column. clear releases what init opened.
''' </summary>
Public MustInherit Class importer_base

    Protected path As String
    Protected sheet_name_val As String

    Public MustOverride Sub init()
    Public MustOverride Sub select_sheet(ByVal sheet_name As String)
    Public MustOverride ReadOnly Property count_rows As Integer
    Public MustOverride Function row(ByVal index As Integer) As Object
    Public MustOverride Function cell_obj(ByVal col As Integer) As Object
    Public MustOverride Function cell_str(ByVal col As Integer) As String
    Public MustOverride Sub clear()
    Public MustOverride ReadOnly Property exists As Boolean

    Public Sub New(ByVal path As String, ByVal sheet_name As String)
        Me.path = path
        Me.sheet_name_val = sheet_name
    End Sub

    Public ReadOnly Property sheet_name As String
        Get
            Return sheet_name_val
        End Get
    End Property

End Class

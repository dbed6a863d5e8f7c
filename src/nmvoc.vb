''' <summary>
''' Looks up an NMVOC row by ID at construction and returns its NMVOC_CAT value as category.
''' </summary>
Friend Class nmvoc
    Dim data_row_nmvoc As DataRow

    Sub New(NMVOC_ID As Int16)

        data_row_nmvoc = tA_NMVOC.Rows.Find(NMVOC_ID)

    End Sub

    Friend ReadOnly Property category As NMVOC_CATS
        Get
            Return data_row_nmvoc.Item("NMVOC_CAT")
        End Get
    End Property

End Class

' Parts the data grid stand-in (XtraGrid.vb, XtraGrid.Views.vb) adds to classes of the editor and
' utility stand-ins: the grid view of a grid lookup's popup, and the gradient brush the grid's
' custom-draw handlers ask for.

Namespace DevExpress.XtraEditors.Repository
    Partial Public Class RepositoryItemGridLookUpEdit
        Private popupView As Global.DevExpress.XtraGrid.Views.Grid.GridView
        ''' <summary>The popup's grid view; its columns come from the item's data source.</summary>
        Public ReadOnly Property View As Global.DevExpress.XtraGrid.Views.Grid.GridView
            Get
                If popupView Is Nothing Then popupView = New Global.DevExpress.XtraGrid.Views.Grid.GridView() With {.LookupOwner = Me}
                Return popupView
            End Get
        End Property
        Private Sub OnPopulateViewColumns()
            View.PopulateColumns(DataSource)
        End Sub
    End Class
End Namespace

Namespace DevExpress.Utils.Drawing
    Partial Public Class GraphicsCache
        Public Function GetGradientBrush(bounds As Rectangle, color1 As Color, color2 As Color, mode As Drawing2D.LinearGradientMode) As Brush
            Return New Drawing2D.LinearGradientBrush(New Rectangle(bounds.Location, New Size(Math.Max(1, bounds.Width), Math.Max(1, bounds.Height))), color1, color2, mode)
        End Function
    End Class
End Namespace

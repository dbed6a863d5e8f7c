''' <summary>
''' The Factors forms in the main window while the calculation runs.
''' </summary>
<Collection("app")>
Public Class FactorsTests
    Inherits OnFormsThread
    <Fact>
    Public Sub A_factors_form_stays_drawn_while_a_calculation_rewrites_its_rows()
        Dim failures As New List(Of Exception)
        Dim onFailure As Threading.ThreadExceptionEventHandler = Sub(s, e) failures.Add(e.Exception)
        AddHandler Windows.Forms.Application.ThreadException, onFailure
        ' In console mode the main window's first show leaves it hidden; the second shows it.
        Dim main As New frm_main()
        main.Show()
        main.Show()
        Try
            Workers.NewProject({2020S})
            PROJECT.active_year.fuel_balance = True
            PROJECT.calc_fuel_balanced() : Workers.Wait()
            PROJECT.calc_year() : Workers.Wait()
            ' Factors > Hot is open, and drawn again and again, while the runs rewrite its rows.
            Dim form = FORMS.load_form(GetType(frm_factors_hot), main)
            Dim grid = CType(form.Controls.Find("copert_grid", True)(0), copert_grid)
            For run = 1 To 10
                If run Mod 2 = 0 Then PROJECT.calc_year() Else PROJECT.calc_fuel_balanced()
                While VARS.backworker IsNot Nothing
                    form.Refresh()
                    Windows.Forms.Application.DoEvents()
                End While
                Workers.Wait()
            Next
            Assert.Empty(failures)
            Assert.Empty(Workers.Messages)
            Dim row = PROJECT.tF_EF_HOT_FINAL.Rows.Find({CShort(1), POLLUTANTS.CO})
            Assert.Equal(CDbl(row("OP_HOT_FACTOR")), CDbl(grid.grid_view.GetRowCellValue(0, "OP_HOT_FACTOR")))
        Finally
            RemoveHandler Windows.Forms.Application.ThreadException, onFailure
            Workers.CloseMain(main)
        End Try
    End Sub
End Class

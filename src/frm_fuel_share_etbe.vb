Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
Imports DevExpress.XtraEditors.Repository

Public Class frm_fuel_share_etbe

    ''' <summary>
    ''' Binded Base and Proj tables
    ''' </summary>
    ''' <remarks></remarks>
    Private BASE_TABLE, PROJ_TABLE As DataTable

    Sub New()

        ' This call is required by the InitializeComponent
        '  method.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent()
        '  call.

        ' Bind tables
        BASE_TABLE = BASE.tC_FUEL_ETBE
        ' Stored here and handed to the grid on Load.
        PROJ_TABLE = PROJECT.tE_FUEL_ETBE

    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' apply copert
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE
        copert_grid.apply_datasource()


    End Sub


    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' When the MDI parent closes there is no prompt; otherwise a False from
        ' cancel_changes(True) keeps the form open.
        If (Not e.CloseReason.Equals(CloseReason.MdiFormClosing)) Then
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If

    End Sub


    Private Sub btn_ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_ok.Click, btn_apply.Click

        ' Validate and if valid submit grid
        If (copert_grid.submit()) Then

            ' Apply shares this handler; only OK closes, and only after a successful submit.
            If sender Is btn_ok Then
                ' Close form
                Me.Close()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Close raises FormClosing, which calls cancel_changes(True) after this call.
    ''' </summary>
    Private Sub btn_cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_cancel.Click

        ' Cancel changes
        copert_grid.cancel_changes(False)

        ' Close form
        Me.Close()

    End Sub
End Class

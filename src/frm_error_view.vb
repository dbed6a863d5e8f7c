''' <summary>
''' Shows the error report that would be sent, read only.
''' </summary>
Friend Class frm_error_view
    Inherits DevExpress.XtraEditors.XtraForm

    Private ReadOnly rich_report As New DevExpress.XtraRichEdit.RichEditControl()

    Public Sub New(report As String)
        Me.Text = "Error report"
        Me.Size = New Size(600, 500)
        ' Over the report form, which stays on top.
        Me.TopMost = True
        rich_report.Dock = DockStyle.Fill
        rich_report.ReadOnly = True
        rich_report.HtmlText = report
        Me.Controls.Add(rich_report)
    End Sub
End Class

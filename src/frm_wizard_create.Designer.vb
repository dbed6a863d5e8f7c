<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_wizard_create
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
	Me.ui_buttons_1 = New DevExpress.XtraBars.Docking2010.WindowsUIButtonPanel()
	Me.ui_buttons_2 = New DevExpress.XtraBars.Docking2010.WindowsUIButtonPanel()
	Me.btn_back = New DevExpress.XtraEditors.SimpleButton()
	Me.btn_next = New DevExpress.XtraEditors.SimpleButton()
	Me.btn_close = New DevExpress.XtraEditors.SimpleButton()
	Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
	CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
	Me.PanelControl1.SuspendLayout()
	Me.SuspendLayout()
	'
	'ui_buttons_1
	'
	Me.ui_buttons_1.ButtonInterval = 5
	Me.ui_buttons_1.Buttons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraBars.Docking2010.WindowsUIButton("Add Year", My.Resources.Resources.num_black_0000_1, -1, DevExpress.XtraBars.Docking2010.ImageLocation.BeforeText, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", True, -1, True, Nothing, True, False, True, Nothing, Nothing, -1, False, False), New DevExpress.XtraBars.Docking2010.WindowsUIButton("Select Year", My.Resources.Resources.num_black_0001_2, -1, DevExpress.XtraBars.Docking2010.ImageLocation.BeforeText, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", True, -1, True, Nothing, True, False, True, Nothing, Nothing, -1, False, False), New DevExpress.XtraBars.Docking2010.WindowsUIButton("Environmental Information", My.Resources.Resources.num_black_0002_3, -1, DevExpress.XtraBars.Docking2010.ImageLocation.BeforeText, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", True, -1, True, Nothing, True, False, True, Nothing, Nothing, -1, False, False), New DevExpress.XtraBars.Docking2010.WindowsUIButton("Fuel Specifications", My.Resources.Resources.num_black_0003_4, -1, DevExpress.XtraBars.Docking2010.ImageLocation.BeforeText, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", True, -1, True, Nothing, True, False, True, Nothing, Nothing, -1, False, False), New DevExpress.XtraBars.Docking2010.WindowsUIButton("Lubricant Specifications", My.Resources.Resources.num_black_0004_5, -1, DevExpress.XtraBars.Docking2010.ImageLocation.BeforeText, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", True, -1, True, Nothing, True, False, True, Nothing, Nothing, -1, False, False), New DevExpress.XtraBars.Docking2010.WindowsUIButton("Statistical Fuel Consumption", My.Resources.Resources.num_black_0005_6, -1, DevExpress.XtraBars.Docking2010.ImageLocation.BeforeText, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", True, -1, True, Nothing, True, False, True, Nothing, Nothing, -1, False, False)})
	Me.ui_buttons_1.Cursor = System.Windows.Forms.Cursors.Hand
	Me.ui_buttons_1.Location = New System.Drawing.Point(0, 0)
	Me.ui_buttons_1.Name = "ui_buttons_1"
	Me.ui_buttons_1.Orientation = System.Windows.Forms.Orientation.Vertical
	Me.ui_buttons_1.Size = New System.Drawing.Size(218, 280)
	Me.ui_buttons_1.TabIndex = 0
	Me.ui_buttons_1.Text = "WindowsUIButtonPanel1"
	'
	'ui_buttons_2
	'
	Me.ui_buttons_2.ButtonInterval = 5
	Me.ui_buttons_2.Buttons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraBars.Docking2010.WindowsUIButton("Stock Configuration", My.Resources.Resources.num_black_0006_7, -1, DevExpress.XtraBars.Docking2010.ImageLocation.BeforeText, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", True, -1, True, Nothing, True, False, True, Nothing, Nothing, -1, False, False), New DevExpress.XtraBars.Docking2010.WindowsUIButton("Stock & Activity Data", My.Resources.Resources.num_black_0007_8, -1, DevExpress.XtraBars.Docking2010.ImageLocation.BeforeText, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", True, -1, True, Nothing, True, False, True, Nothing, Nothing, -1, False, False), New DevExpress.XtraBars.Docking2010.WindowsUIButton("Circulation Data", My.Resources.Resources.num_black_0008_9, -1, DevExpress.XtraBars.Docking2010.ImageLocation.BeforeText, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", True, -1, True, Nothing, True, False, True, Nothing, Nothing, -1, False, False), New DevExpress.XtraBars.Docking2010.WindowsUIButton("Fuel Balance", My.Resources.Resources.num_black_0009_10, -1, DevExpress.XtraBars.Docking2010.ImageLocation.BeforeText, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", True, -1, True, Nothing, True, False, True, Nothing, Nothing, -1, False, False), New DevExpress.XtraBars.Docking2010.WindowsUIButton("Calculate", My.Resources.Resources.num_black_0010_11, -1, DevExpress.XtraBars.Docking2010.ImageLocation.BeforeText, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", True, -1, True, Nothing, True, False, True, Nothing, Nothing, -1, False, False), New DevExpress.XtraBars.Docking2010.WindowsUIButton("Emissions", My.Resources.Resources.num_black_0011_12, -1, DevExpress.XtraBars.Docking2010.ImageLocation.BeforeText, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", True, -1, True, Nothing, True, False, True, Nothing, Nothing, -1, False, False)})
	Me.ui_buttons_2.Cursor = System.Windows.Forms.Cursors.Hand
	Me.ui_buttons_2.Location = New System.Drawing.Point(224, 0)
	Me.ui_buttons_2.Name = "ui_buttons_2"
	Me.ui_buttons_2.Orientation = System.Windows.Forms.Orientation.Vertical
	Me.ui_buttons_2.Size = New System.Drawing.Size(163, 280)
	Me.ui_buttons_2.TabIndex = 1
	Me.ui_buttons_2.Text = "WindowsUIButtonPanel2"
	'
	'btn_back
	'
	Me.btn_back.Image = My.Resources.Resources.back
	Me.btn_back.Location = New System.Drawing.Point(12, 8)
	Me.btn_back.Name = "btn_back"
	Me.btn_back.Size = New System.Drawing.Size(90, 30)
	Me.btn_back.TabIndex = 2
	Me.btn_back.Text = "Back"
	'
	'btn_next
	'
	Me.btn_next.Image = My.Resources.Resources.front
	Me.btn_next.ImageLocation = DevExpress.XtraEditors.ImageLocation.MiddleRight
	Me.btn_next.Location = New System.Drawing.Point(108, 8)
	Me.btn_next.Name = "btn_next"
	Me.btn_next.Size = New System.Drawing.Size(90, 30)
	Me.btn_next.TabIndex = 2
	Me.btn_next.Text = "Start"
	'
	'btn_close
	'
	Me.btn_close.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
	Me.btn_close.Location = New System.Drawing.Point(295, 8)
	Me.btn_close.Name = "btn_close"
	Me.btn_close.Size = New System.Drawing.Size(90, 30)
	Me.btn_close.TabIndex = 2
	Me.btn_close.Text = "Close"
	'
	'PanelControl1
	'
	Me.PanelControl1.Controls.Add(Me.btn_back)
	Me.PanelControl1.Controls.Add(Me.btn_close)
	Me.PanelControl1.Controls.Add(Me.btn_next)
	Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
	Me.PanelControl1.Location = New System.Drawing.Point(0, 278)
	Me.PanelControl1.Name = "PanelControl1"
	Me.PanelControl1.Size = New System.Drawing.Size(395, 46)
	Me.PanelControl1.TabIndex = 3
	'
	'frm_wizard_create
	'
	Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
	Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
	Me.ClientSize = New System.Drawing.Size(395, 324)
	Me.Controls.Add(Me.PanelControl1)
	Me.Controls.Add(Me.ui_buttons_2)
	Me.Controls.Add(Me.ui_buttons_1)
	Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
	Me.Name = "frm_wizard_create"
	Me.Text = "New Run Wizard"
	CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
	Me.PanelControl1.ResumeLayout(False)
	Me.ResumeLayout(False)

End Sub
	Friend WithEvents ui_buttons_1 As DevExpress.XtraBars.Docking2010.WindowsUIButtonPanel
	Friend WithEvents ui_buttons_2 As DevExpress.XtraBars.Docking2010.WindowsUIButtonPanel
	Friend WithEvents btn_back As DevExpress.XtraEditors.SimpleButton
	Friend WithEvents btn_next As DevExpress.XtraEditors.SimpleButton
	Friend WithEvents btn_close As DevExpress.XtraEditors.SimpleButton
	Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
End Class

' Runs a step-by-step setup wizard whose steps are the buttons of two panels, in order. Next, Back
' or a click on a panel button opens the form for a step or runs a calculation. The counter steps
' records progress, and evaluate_steps turns it into the check and enabled state of each button.
' Only one child form may be open: re_calc clears it when it closes. The main menu stays disabled
' until the wizard closes.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars.Docking2010

Public Class frm_wizard_create
	''' <summary>
	''' Count of processed steps, 0 before Start. Button i (1-based) is checked when steps equals i,
	''' so it marks the last processed step, whose proccess_step index is i - 1.
	''' </summary>
	Private steps As Integer = 0

	Sub New()
		' This call is required by the designer.
		InitializeComponent()
	End Sub

	''' <summary>
	''' Child form opened by the current step; while it is set, no step can run.
	''' </summary>
	Private form As Form
	Private Sub frm_wizard_create_Load(sender As Object, e As EventArgs) Handles Me.Load
		' Main menu items stay disabled while the wizard is open; frm_wizard_create_FormClosed
		' enables them again.
		MAIN_FORM.frm_main_obj.main_menu.ItemLinks.ToList.ForEach(Sub(x) x.Item.Enabled = False)


		Me.ui_buttons_1.Buttons(0).Properties.Caption = "Add " & PROJECT.properties.EntityLabel
		Me.ui_buttons_1.Buttons(1).Properties.Caption = "Select " & PROJECT.properties.EntityLabel

		Me.evaluate_steps()

	End Sub

	''' <summary>
	''' Handles both Next and Back. Steps comes from the first enabled, checked button, counted
	''' 1-based across both panels, and Back then subtracts 2. Example: steps = 3, Back gives 1, so
	''' frm_year_select (step 1) opens and steps becomes 2.
	''' </summary>
	Private Sub btn_next_Click(sender As Object, e As EventArgs) Handles btn_next.Click, btn_back.Click
		If Not form Is Nothing Then
			Me.errors("Please close all forms in order to continue.")
			Return
		End If
		Me.evaluate_steps()

		Dim iter As Integer = 0
		For Each bt As DevExpress.XtraEditors.ButtonPanel.IBaseButton In Me.ui_buttons_1.Buttons
			iter += 1
			If bt.Properties.Enabled AndAlso bt.Properties.Checked Then
				steps = iter
				Exit For
			End If
		Next


		For Each bt As DevExpress.XtraEditors.ButtonPanel.IBaseButton In Me.ui_buttons_2.Buttons
			iter += 1
			If bt.Properties.Enabled AndAlso bt.Properties.Checked Then
				steps = iter
				Exit For
			End If
		Next


		If sender Is btn_back Then
			steps -= 2
		End If

		proccess_step(-1)

	End Sub
	''' <summary>
	''' evaluate_steps first restores the button states the click changed. The clicked button's
	''' 0-based position across both panels is then the step to run.
	''' </summary>
	Private Sub ui_buttons_ButtonChecked(sender As Object, e As ButtonEventArgs) Handles ui_buttons_1.ButtonChecked, ui_buttons_2.ButtonChecked
		Dim ui As WindowsUIButtonPanel = sender
		Me.evaluate_steps()
		If ui Is Me.ui_buttons_1 Then
			Me.proccess_step(Me.ui_buttons_1.Buttons.IndexOf(e.Button))
		ElseIf ui Is Me.ui_buttons_2 Then
			Me.proccess_step(ui_buttons_1.Buttons.Count + ui_buttons_2.Buttons.IndexOf(e.Button))
		End If
	End Sub
	Private Sub ui_buttons_ButtonUnChecked(sender As Object, e As ButtonEventArgs) Handles ui_buttons_1.ButtonUnchecked, ui_buttons_2.ButtonUnchecked

		Dim ui As WindowsUIButtonPanel = sender
		Me.evaluate_steps()
		If ui Is Me.ui_buttons_1 Then
			Me.proccess_step(Me.ui_buttons_1.Buttons.IndexOf(e.Button))
		ElseIf ui Is Me.ui_buttons_2 Then
			Me.proccess_step(ui_buttons_1.Buttons.Count + ui_buttons_2.Buttons.IndexOf(e.Button))
		End If
	End Sub
	''' <summary>
	''' Runs one step by 0-based index; -1 means the step at steps, which is the Next/Back path.
	''' </summary>
	Private Sub proccess_step(Optional step_to_go As Integer = -1)
		If Not form Is Nothing Then
			Me.errors("Please close all forms in order to continue.")
			Return
		End If

		If step_to_go < 0 Then
			step_to_go = steps
		End If

		' Steps 1, 2 and 11 need earlier work: at least one year added, an active year chosen, and
		' that year calculated.
		If step_to_go = 1 AndAlso Not PROJECT.has_years Then
			Me.errors("Please add at least one " & PROJECT.properties.EntityLabel & ".")
			Return
		ElseIf step_to_go = 2 AndAlso PROJECT.active_year Is Nothing Then
			Me.errors("Please select at least one " & PROJECT.properties.EntityLabel & ".")
			Return
		ElseIf step_to_go = 11 AndAlso Not PROJECT.active_year.has_ran Then
			Me.errors("Please calculate " & PROJECT.properties.EntityLabel & ".")
			Return
		End If

		' Steps 9 and 10 run calculations directly and leave form empty, so the wizard stays
		' usable afterwards.
		Select Case step_to_go
			Case 0
				form = FORMS.load_form(GetType(frm_year_add), Me.ParentForm, Nothing, "", Nothing)
			Case 1
				form = FORMS.load_form(GetType(frm_year_select), Me.ParentForm, Nothing, "", Nothing)
			Case 2
				form = FORMS.load_form(GetType(frm_properties_env), Me.ParentForm, Nothing, "", Nothing)
			Case 3
				form = FORMS.load_form(GetType(frm_fuel_specs), Me.ParentForm, Nothing, "", Nothing)
			Case 4
				form = FORMS.load_form(GetType(frm_fuel_lube_specs), Me.ParentForm, Nothing, "", Nothing)
			Case 5
				form = FORMS.load_form(GetType(frm_fuel_consum), Me.ParentForm, Nothing, "", Nothing)
			Case 6
				form = FORMS.load_form(GetType(frm_vehicles_stock), Me.ParentForm, Nothing, "", Nothing)
			Case 7
				form = FORMS.load_form(GetType(frm_vehicles_activity), Me.ParentForm, Nothing, "", Nothing)
			Case 8
				form = FORMS.load_form(GetType(frm_vehicles_circulation), Me.ParentForm, Nothing, "", Nothing)
			Case 9
				PROJECT.calc_fuel_balanced()
			Case 10
				PROJECT.calc_year()
			Case 11
				form = FORMS.load_form(GetType(frm_emissions), Me.ParentForm, New Object() {}, MAIN_FORM.frm_main_obj.menu_results_total.Name, Nothing)
		End Select

		If Not form Is Nothing Then
			AddHandler form.FormClosed, AddressOf Me.re_calc
		End If

		' Only the step at steps advances the counter, so reopening an earlier step keeps
		' progress. Example: steps = 0, Next opens frm_year_add and steps becomes 1.
		If step_to_go = steps Then
			steps += 1
		End If
		Me.evaluate_steps()

	End Sub

	''' <summary>
	''' FormClosed handler of the child form. It detaches itself and clears form so the next step
	''' can run.
	''' </summary>
	Public Sub re_calc(sender As Object, e As EventArgs)

		If Not form Is Nothing Then
			RemoveHandler form.FormClosed, AddressOf Me.re_calc
			form = Nothing
		End If

		Me.evaluate_steps()
	End Sub
	Private Sub evaluate_steps()

		' Handlers are detached while states are set, so that check changes made here do not reach
		' proccess_step.
		RemoveHandler Me.ui_buttons_1.ButtonChecked, AddressOf Me.ui_buttons_ButtonChecked
		RemoveHandler Me.ui_buttons_2.ButtonChecked, AddressOf Me.ui_buttons_ButtonChecked

		RemoveHandler Me.ui_buttons_1.ButtonUnchecked, AddressOf Me.ui_buttons_ButtonUnChecked
		RemoveHandler Me.ui_buttons_2.ButtonUnchecked, AddressOf Me.ui_buttons_ButtonUnChecked

		For i = 1 To Me.total_steps
			If i <= Me.ui_buttons_1.Buttons.Count Then
				Me.ui_buttons_1.Buttons(i - 1).Properties.Enabled = True
				Me.ui_buttons_1.Buttons(i - 1).Properties.Checked = steps = i
				Me.ui_buttons_1.Buttons(i - 1).Properties.Enabled = steps >= i
			ElseIf i > Me.ui_buttons_2.Buttons.Count AndAlso i <= (Me.ui_buttons_1.Buttons.Count + Me.ui_buttons_2.Buttons.Count) Then
				Me.ui_buttons_2.Buttons(i - Me.ui_buttons_1.Buttons.Count - 1).Properties.Enabled = True
				Me.ui_buttons_2.Buttons(i - Me.ui_buttons_1.Buttons.Count - 1).Properties.Checked = steps = i
				Me.ui_buttons_2.Buttons(i - Me.ui_buttons_1.Buttons.Count - 1).Properties.Enabled = steps >= i
			End If
		Next

		AddHandler Me.ui_buttons_1.ButtonChecked, AddressOf Me.ui_buttons_ButtonChecked
		AddHandler Me.ui_buttons_2.ButtonChecked, AddressOf Me.ui_buttons_ButtonChecked

		AddHandler Me.ui_buttons_1.ButtonUnchecked, AddressOf Me.ui_buttons_ButtonUnChecked
		AddHandler Me.ui_buttons_2.ButtonUnchecked, AddressOf Me.ui_buttons_ButtonUnChecked

		' Back needs steps > 1 because it subtracts 2 before running a step.
		Me.btn_back.Enabled = Me.steps > 1
		Me.btn_next.Enabled = Me.steps < Me.total_steps
		Me.btn_next.Text = IIf(Me.steps = 0, "Start", "Next")
	End Sub

	Private Sub errors(msg As String)
		XtraMessageBox.Show(msg, VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
	End Sub

	Private Sub btn_close_Click(sender As Object, e As EventArgs) Handles btn_close.Click
		Me.Close()
	End Sub
	Private ReadOnly Property total_steps As Integer
		Get
			Return Me.ui_buttons_1.Buttons.Count + Me.ui_buttons_2.Buttons.Count
		End Get
	End Property
	Private Sub frm_wizard_create_Shown(sender As Object, e As EventArgs) Handles Me.Shown
		Me.Location = New Point(10, 10)
	End Sub

	''' <summary>
	''' Detaches any open child form so that its later closing no longer calls re_calc.
	''' </summary>
	Private Sub frm_wizard_create_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
		If Not form Is Nothing Then
			RemoveHandler form.FormClosed, AddressOf Me.re_calc
			form = Nothing
		End If
		MAIN_FORM.frm_main_obj.main_menu.ItemLinks.ToList.
	   ForEach(Sub(x) x.Item.Enabled = True)
		MAIN_FORM.review_menu(True)
	End Sub
End Class

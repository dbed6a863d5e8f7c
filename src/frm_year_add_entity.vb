' Collects entity names: re_calc loads the existing names from PROJECT.tD_Entity into the records
' list and binds that list to the lookup, and each validated name typed in the text box is
' appended to the same list. The confirm button passes the whole list, existing and new names
' alike, to PROJECT.year_funcs.AddEntity. When entities already exist, it also passes a flag and
' the distinct ACTUAL_YEAR values from tD_YEAR. The form's Load runs re_calc, which must happen
' before either button handler because it creates the records list.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.DXErrorProvider


Public Class frm_year_add_entity
    ''' <summary>
    ''' Holds both the names read from the project and the names typed in this session, and is the
    ''' lookup's data source.
    ''' </summary>
    Private records As List(Of Entity)
    Private has_already_entities As Boolean
    Private years_actual_to_add() As Short

    Friend WithEvents validation_provider As DXValidationProvider

    Sub New()

        ' This call is required by the InitializeComponent
        '  method.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent()
        '  call.
        validation_provider = New DXValidationProvider()

        ' new instance of the method to apply
        validation_provider.SetIconAlignment(text_entity, ErrorIconAlignment.MiddleRight)
        validation_provider.SetValidationRule(text_entity, New rule_project_coutry_name(PROJECT.properties.EntityLabel & " name"))

    End Sub

    Private Sub frm_year_add_entity_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        re_calc()
    End Sub

    Friend Sub re_calc()
        ' add entities 
        records = New List(Of Entity)
        If (PROJECT.tD_Entity.Rows.Count() > 0) Then

            For Each row In PROJECT.tD_Entity.Rows
                records.Add(New Entity(row("ENTITY_NAME")))
            Next

        End If

        initLookUpEdit(lookupedit_entities)

        ' Both values are reset here, so running re_calc again clears what an earlier confirm
        ' computed.
        has_already_entities = False
        years_actual_to_add = Nothing

    End Sub

    Private Sub initLookUpEdit(ByRef lookupedit As LookUpEdit)

        lookupedit.Properties.ShowFooter = False
        lookupedit.Properties.ShowHeader = True
        lookupedit.Properties.ValidateOnEnterKey = True
        lookupedit.Properties.PopupFormMinSize = New Size(10, 10)

        lookupedit.Properties.DataSource = records
        lookupedit.Properties.PopulateColumns()
        lookupedit.Properties.DisplayMember = "EntityName"
        lookupedit.Properties.ValueMember = "EntityName"

        ' With an empty list the lookup shows the null text and nothing is selected; otherwise the
        ' first name is preselected.
        If records.Count() = 0 Then
            lookupedit.Properties.AllowNullInput = True
            lookupedit.Properties.NullText = "No entities"
        Else
            lookupedit.EditValue = records.Item(0).EntityName
        End If

    End Sub

    Private Sub btn_ok_Click(sender As System.Object, e As System.EventArgs) Handles btn_ok.Click

        ' A blank box is skipped before validation runs, so pressing OK with no text does nothing.
        If Not text_entity.Text.Equals("") AndAlso validation_provider.Validate(text_entity) Then

            Dim new_entity_name As String = text_entity.Text

            ' add an entity object
            Dim entity As Entity = New Entity(new_entity_name)
            records.Add(entity)


            text_entity.Text = ""
            ' This selects the first record, not the new one; records cannot be empty at this
            ' point because a name was just added.
            lookupedit_entities.EditValue = records.Item(0).EntityName

        End If

    End Sub


    Private Sub SimpleButton1_Click(sender As System.Object, e As System.EventArgs) Handles SimpleButton1.Click

        ' already exist entities? then we need to cooy year (params)
        If (PROJECT.tD_Entity.Rows.Count() > 0) Then

            years_actual_to_add = New Short() {}

            ' we need to carry on the number of years that will be added
            years_actual_to_add = (From x As DataRow In PROJECT.tD_YEAR.Rows Select Convert.ToInt16(x.Item("ACTUAL_YEAR"))).Distinct().ToArray()

            ' The flag is set only when entities exist and at least one year was found; for
            ' example, ACTUAL_YEAR values 2010, 2010 and 2015 become {2010, 2015}.
            If years_actual_to_add.Count() > 0 Then
                has_already_entities = True
            End If


        End If


        ' Add entities
        PROJECT.year_funcs.AddEntity(records, has_already_entities, years_actual_to_add)

        Me.Close()

    End Sub

    Private Sub btn_cancel_Click(sender As System.Object, e As System.EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub


End Class

''' <summary>
''' Wraps one name; the lookup uses EntityName as both its display member and its value member.
''' </summary>
Public Class Entity
    Sub New(ByVal name As String)
        Me._Name = name
    End Sub

    Private _Name As String

    Public Property EntityName() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            ' Set value
            _Name = Value
        End Set
    End Property
End Class

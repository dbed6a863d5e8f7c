' Stand-in for the UI library's editor parts (DevExpress.XtraEditors.Controls, .DXErrorProvider,
' .Mask, .ButtonPanel), which no registry serves: list items, editor buttons, event arguments,
' and the validation provider that runs ValidationRules and shows their errors.

Namespace DevExpress.XtraEditors.Controls
    ''' <summary>A list that tells its owner when items are added or removed.</summary>
    Public Class NotifyingCollection(Of T)
        Inherits ObjectModel.Collection(Of T)
        Friend Event Changed As EventHandler
        Public Sub AddRange(newItems As IEnumerable(Of T))
            For Each i In newItems
                Items.Add(i)
            Next
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ListBoxItem
        Public Sub New(value As Object)
            Me.Value = value
        End Sub
        Public Property Value As Object
        Public Overrides Function ToString() As String
            Return If(Value, "").ToString()
        End Function
    End Class

    Public Class CheckedListBoxItem
        Inherits ListBoxItem
        Friend Owner As CheckedListBoxControl, State As CheckState
        Public Sub New(value As Object, description As String, state As CheckState, enabled As Boolean)
            MyBase.New(value)
            Me.Description = description
            Me.State = state
            Me.Enabled = enabled
        End Sub
        Public Property Description As String
        Public Property Enabled As Boolean
        Public Property CheckState As CheckState
            Get
                Return State
            End Get
            Set(value As CheckState)
                State = value
                If Owner IsNot Nothing Then Owner.SetState(Me, value)
            End Set
        End Property
        Public Overrides Function ToString() As String
            Return If(Description, MyBase.ToString())
        End Function
    End Class

    Public Class CheckedListBoxItemCollection
        Implements IEnumerable(Of CheckedListBoxItem)
        Private ReadOnly box As CheckedListBoxControl
        Friend Sub New(box As CheckedListBoxControl)
            Me.box = box
        End Sub
        Private ReadOnly Property List As ListBox.ObjectCollection
            Get
                Return DirectCast(box, CheckedListBox).Items
            End Get
        End Property
        Public Function Add(value As Object, description As String, state As CheckState, enabled As Boolean) As Integer
            Dim item As New CheckedListBoxItem(value, description, state, enabled) With {.Owner = box}
            Dim i = List.Add(item)
            box.SetState(item, state)
            Return i
        End Function
        Public Sub Clear()
            List.Clear()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As CheckedListBoxItem
            Get
                Return DirectCast(List(index), CheckedListBoxItem)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of CheckedListBoxItem) Implements IEnumerable(Of CheckedListBoxItem).GetEnumerator
            Return List.Cast(Of CheckedListBoxItem)().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class RadioGroupItem
        Public Sub New(value As Object, description As String)
            Me.Value = value
            Me.Description = description
        End Sub
        Public Property Value As Object
        Public Property Description As String
    End Class

    ''' <summary>A column of a lookup editor's popup; a column given a sort order sorts the list.</summary>
    Public Class LookUpColumnInfo
        Private _sort As Data.ColumnSortOrder
        Friend Sorted As Boolean
        Public Sub New(fieldName As String)
            Me.FieldName = fieldName
        End Sub
        Public Property FieldName As String
        Public Property Visible As Boolean = True
        Public Property SortOrder As Data.ColumnSortOrder
            Get
                Return _sort
            End Get
            Set(value As Data.ColumnSortOrder)
                _sort = value
                Sorted = value = Data.ColumnSortOrder.Ascending
            End Set
        End Property
    End Class

    Public Class LookUpColumnInfoCollection
        Inherits ObjectModel.Collection(Of LookUpColumnInfo)
        Default Public Overloads ReadOnly Property Item(fieldName As String) As LookUpColumnInfo
            Get
                Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    Public Class EditorButton
        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub
        Public Sub New(kind As ButtonPredefines, caption As String, width As Integer, enabled As Boolean, visible As Boolean, isLeft As Boolean,
                       imageOptions As EditorButtonImageOptions, shortcut As Utils.KeyShortcut,
                       appearance As Utils.AppearanceObject, appearanceHovered As Utils.AppearanceObject,
                       appearancePressed As Utils.AppearanceObject, appearanceDisabled As Utils.AppearanceObject,
                       toolTip As String, tag As Object, superTip As Object, toolTipAnchor As Utils.ToolTipAnchor)
            Me.Kind = kind
            Me.Caption = caption
            Me.Width = width
            Me.Enabled = enabled
            Me.Visible = visible
            Me.IsLeft = isLeft
        End Sub
        Public Property Kind As ButtonPredefines
        Public Property Caption As String = ""
        Public Property Width As Integer = -1
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property IsLeft As Boolean
    End Class
    Public Class EditorButtonImageOptions
    End Class

    Public Class BaseContainerValidateEditorEventArgs
        Inherits EventArgs
        Public Sub New(value As Object)
            Me.Value = value
        End Sub
        Public Property Value As Object
        Public Property Valid As Boolean = True
        Public Property ErrorText As String = ""
    End Class
    Public Class InvalidValueExceptionEventArgs
        Inherits EventArgs
        Public Sub New(errorText As String, exception As Exception, value As Object)
            Me.ErrorText = errorText
            Me.Exception = exception
            Me.Value = value
        End Sub
        Public Property ErrorText As String
        Public ReadOnly Property Exception As Exception
        Public ReadOnly Property Value As Object
        Public Property ExceptionMode As ExceptionMode = ExceptionMode.DisplayError
    End Class

    Public Enum BestFitMode
        [None]
        [BestFitResizePopup]
    End Enum
    Public Enum BorderStyles
        [Default]
        [HotFlat]
        [NoBorder]
    End Enum
    Public Enum ButtonPredefines
        [Combo]
        [Glyph]
    End Enum
    Public Enum ExceptionMode
        [DisplayError]
        [ThrowException]
        [NoAction]
        [Ignore]
    End Enum
    Public Enum ProgressViewStyle
        [Broken]
        [Solid]
    End Enum
    Public Enum TextEditStyles
        [Standard]
        [DisableTextEditor]
    End Enum
End Namespace

Namespace DevExpress.XtraEditors.DXErrorProvider
    ''' <summary>Runs each control's ValidationRule on its edit value and shows the rule's error text beside an invalid control.</summary>
    Public Class DXValidationProvider
        Inherits ComponentModel.Component
        Private ReadOnly rules As New Dictionary(Of Control, ValidationRule)
        Private ReadOnly errors As New ErrorProvider() With {.BlinkStyle = ErrorBlinkStyle.NeverBlink, .Icon = New Icon(SystemIcons.Warning, 16, 16)}
        Public Sub New()
        End Sub
        Public Sub New(container As ComponentModel.IContainer)
            container.Add(Me)
        End Sub
        ''' <summary>A control that is not made yet (Nothing) is passed over.</summary>
        Public Sub SetValidationRule(control As Control, rule As ValidationRule)
            If control IsNot Nothing Then rules(control) = rule
        End Sub
        Public Sub SetIconAlignment(control As Control, alignment As ErrorIconAlignment)
            If control IsNot Nothing Then errors.SetIconAlignment(control, alignment)
        End Sub
        ''' <summary>Validates every control with a rule; False when any is invalid.</summary>
        Public Function Validate() As Boolean
            Dim ok = True
            For Each c In rules.Keys.ToList()
                If Not Validate(c) Then ok = False
            Next
            Return ok
        End Function
        Public Function Validate(control As Control) As Boolean
            Dim rule As ValidationRule = Nothing
            If Not rules.TryGetValue(control, rule) Then Return True
            Dim edit = TryCast(control, BaseEdit)
            Dim valid = rule.Validate(control, If(edit Is Nothing, control.Text, edit.EditValue))
            errors.SetError(control, If(valid, "", rule.ErrorText))
            Return valid
        End Function
    End Class
    Public Enum ErrorType
        [Warning]
    End Enum
    Public Class ValidationRule
        Public Property ErrorText As String = ""
        Public Property ErrorType As ErrorType = ErrorType.Warning
        Public Overridable Function Validate(control As Control, value As Object) As Boolean
            Return True
        End Function
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Mask
    Public Enum MaskType
        [None]
        [Numeric]
    End Enum
    Public Class MaskProperties
        Public Property EditMask As String = ""
        Public Property MaskType As MaskType
        Public Property UseMaskAsDisplayFormat As Boolean
    End Class
End Namespace

Namespace DevExpress.XtraEditors.ButtonPanel
    Public Interface IBaseButton
        ReadOnly Property Properties As IButtonProperties
    End Interface
    Public Interface IButtonProperties
        Property Caption As String
        Property Checked As Boolean
        Property Enabled As Boolean
    End Interface
End Namespace

' Stand-in for the UI library's editor settings (DevExpress.XtraEditors.Repository), which no
' registry serves. A repository item holds an editor's settings: it is the Properties object of a
' stand-alone editor (which applies the settings when PropertiesChanged is raised) or a grid
' column's in-place editor.

Namespace DevExpress.XtraEditors.Repository
    Public Class RepositoryItem
        Inherits ComponentModel.Component
        Implements ComponentModel.ISupportInitialize
        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property AutoHeight As Boolean = True
        Public Property AllowFocused As Boolean = True
        ''' <summary>
        ''' Setting ReadOnly, like the other auto-properties of this class, raises no
        ''' PropertiesChanged in this stub, unlike the library, whose setter notifies the owning
        ''' editor.
        ''' </summary>
        Public Property [ReadOnly] As Boolean
        Public Property BorderStyle As Controls.BorderStyles = Controls.BorderStyles.Default
        Public ReadOnly Property Appearance As New Utils.AppearanceObject()
        ''' <summary>Raised when a setting that the owning editor shows has changed.</summary>
        Public Event PropertiesChanged As EventHandler
        Public Sub New()
            AddHandler Appearance.Changed, Sub() OnPropertiesChanged()
        End Sub
        Protected Friend Sub OnPropertiesChanged()
            RaiseEvent PropertiesChanged(Me, EventArgs.Empty)
        End Sub
        ''' <summary>True between BeginInit and EndInit: the owning editor raises no value events then.</summary>
        Friend Property IsLoading As Boolean
        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
            IsLoading = True
        End Sub
        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
            IsLoading = False
            OnPropertiesChanged()
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem
        Private _maxLength As Integer
        Public Property MaxLength As Integer
            Get
                Return _maxLength
            End Get
            Set(value As Integer)
                _maxLength = value : OnPropertiesChanged()
            End Set
        End Property
        Public ReadOnly Property Mask As New Mask.MaskProperties()
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit
        Private _style As Controls.TextEditStyles = Controls.TextEditStyles.Standard
        Public ReadOnly Property Buttons As New Controls.NotifyingCollection(Of Controls.EditorButton)()
        Public Sub New()
            AddHandler Buttons.Changed, Sub() OnPropertiesChanged()
        End Sub
        Public Property TextEditStyle As Controls.TextEditStyles
            Get
                Return _style
            End Get
            Set(value As Controls.TextEditStyles)
                _style = value : OnPropertiesChanged()
            End Set
        End Property
    End Class

    ''' <summary>Settings shared by the lookup editors: the list they pick from and its members.</summary>
    Public Class RepositoryItemLookUpEditBase
        Inherits RepositoryItemButtonEdit
        Private _source As Object, _display, _value, _nullText As String
        Public Property DataSource As Object
            Get
                Return _source
            End Get
            Set(value As Object)
                _source = value : OnPropertiesChanged()
            End Set
        End Property
        Public Property DisplayMember As String
            Get
                Return _display
            End Get
            Set(value As String)
                _display = value : OnPropertiesChanged()
            End Set
        End Property
        Public Property ValueMember As String
            Get
                Return _value
            End Get
            Set(value As String)
                _value = value : OnPropertiesChanged()
            End Set
        End Property
        Public Property NullText As String
            Get
                Return _nullText
            End Get
            Set(value As String)
                _nullText = value : OnPropertiesChanged()
            End Set
        End Property
        ''' <summary>
        ''' The popup and prompt settings from here down are plain auto-properties that raise no
        ''' PropertiesChanged in this stub, while the library's setters report the change to the
        ''' editor.
        ''' </summary>
        Public Property PopupSizeable As Boolean = True
        Public Property PopupFormMinSize As Size
        Public Property PopupFormSize As Size
        Public Property ShowFooter As Boolean = True
        Public Property NullValuePrompt As String = ""
        Public Property ShowNullValuePromptWhenFocused As Boolean
        ''' <summary>Makes the editor read its list again.</summary>
        Public Sub ForceInitialize()
            OnPropertiesChanged()
        End Sub
    End Class

    Public Class RepositoryItemLookUpEdit
        Inherits RepositoryItemLookUpEditBase
        Public ReadOnly Property Columns As New Controls.LookUpColumnInfoCollection()
        Public Property ShowHeader As Boolean = True
        Public Property DropDownRows As Integer = 7
        Public Property BestFitMode As Controls.BestFitMode
        Public Property BestFitRowCount As Integer
        ''' <summary>
        ''' A plain Boolean in this stub, whereas the library types AllowNullInput as
        ''' DefaultBoolean, so its Default state cannot be set here.
        ''' </summary>
        Public Property AllowNullInput As Boolean
        Public Property ValidateOnEnterKey As Boolean
        ''' <summary>One column per field of the data source's rows.</summary>
        Public Sub PopulateColumns()
            Columns.Clear()
            If DataSource Is Nothing Then Return
            For Each pd As ComponentModel.PropertyDescriptor In ListBindingHelper.GetListItemProperties(DataSource)
                Columns.Add(New Controls.LookUpColumnInfo(pd.Name))
            Next
        End Sub
    End Class

    Public Class RepositoryItemGridLookUpEdit
        Inherits RepositoryItemLookUpEditBase
        Public Event EditValueChanged(sender As Object, e As System.EventArgs)
        Public Event QueryPopUp(sender As Object, e As ComponentModel.CancelEventArgs)
        Friend Sub RaiseEditValueChanged(sender As Object)
            RaiseEvent EditValueChanged(sender, EventArgs.Empty)
        End Sub
        Friend Sub RaiseQueryPopUp(sender As Object, e As ComponentModel.CancelEventArgs)
            RaiseEvent QueryPopUp(sender, e)
        End Sub
        ''' <summary>Fills the popup view's columns from the data source (the view belongs to the grid stand-in).</summary>
        Public Sub PopulateViewColumns()
            OnPopulateViewColumns()
        End Sub
        Partial Private Sub OnPopulateViewColumns()
        End Sub
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem
        Private _caption As String = ""
        Public Event EditValueChanged(sender As Object, e As System.EventArgs)
        Friend Sub RaiseEditValueChanged(sender As Object)
            RaiseEvent EditValueChanged(sender, EventArgs.Empty)
        End Sub
        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value : OnPropertiesChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemRadioGroup
        Inherits RepositoryItem
        Private _columns As Integer
        Public ReadOnly Property Items As New Controls.NotifyingCollection(Of Controls.RadioGroupItem)()
        Public Sub New()
            AddHandler Items.Changed, Sub() OnPropertiesChanged()
        End Sub
        ''' <summary>Number of columns the items are laid out in; 0 puts them all in one row.</summary>
        Public Property Columns As Integer
            Get
                Return _columns
            End Get
            Set(value As Integer)
                _columns = value : OnPropertiesChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemToggleSwitch
        Inherits RepositoryItem
        Private _on As String = "On", _off As String = "Off"
        Public Property OnText As String
            Get
                Return _on
            End Get
            Set(value As String)
                _on = value : OnPropertiesChanged()
            End Set
        End Property
        Public Property OffText As String
            Get
                Return _off
            End Get
            Set(value As String)
                _off = value : OnPropertiesChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem
        Public Property ShowMenu As Boolean = True
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem
        Private _min As Integer, _max As Integer = 100
        Public Property Minimum As Integer
            Get
                Return _min
            End Get
            Set(value As Integer)
                _min = value : OnPropertiesChanged()
            End Set
        End Property
        Public Property Maximum As Integer
            Get
                Return _max
            End Get
            Set(value As Integer)
                _max = value : OnPropertiesChanged()
            End Set
        End Property
        Public Property ProgressViewStyle As Controls.ProgressViewStyle
        Public Property ShowTitle As Boolean
        ''' <summary>A value as a bar position: rounded and kept between Minimum and Maximum.</summary>
        Public Function Position(value As Object) As Integer
            Dim d As Double = If(IsNumeric(value), CDbl(value), _min)
            Return CInt(Math.Max(_min, Math.Min(_max, Math.Round(d))))
        End Function
    End Class
End Namespace

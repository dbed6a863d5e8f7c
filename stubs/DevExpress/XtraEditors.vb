' Stand-in for the UI library's XtraEditors namespace (DevExpress.XtraEditors), which no registry serves.
' Declarations only so far; members come with the jobs that need them.

Namespace DevExpress.XtraEditors
    Public Class BaseControl
        Inherits Global.System.Windows.Forms.Control
    End Class
    Public Class BaseEdit
        Inherits Global.DevExpress.XtraEditors.BaseControl
    End Class
    Public Class ButtonEdit
        Inherits Global.DevExpress.XtraEditors.TextEdit
    End Class
    Public Class CheckButton
        Inherits Global.DevExpress.XtraEditors.SimpleButton
        Public Event CheckedChanged(sender As Object, e As System.EventArgs)
    End Class
    Public Class CheckEdit
        Inherits Global.DevExpress.XtraEditors.BaseEdit
        Public Event CheckedChanged(sender As Object, e As System.EventArgs)
    End Class
    Public Class CheckedListBoxControl
        Inherits Global.DevExpress.XtraEditors.BaseControl
    End Class
    Public Enum DropDownArrowStyle
        [Hide]
        [Show]
    End Enum
    Public Class DropDownButton
        Inherits Global.DevExpress.XtraEditors.SimpleButton
    End Class
    Public Class GridLookUpEdit
        Inherits Global.DevExpress.XtraEditors.ButtonEdit
    End Class
    Public Class GroupControl
        Inherits Global.DevExpress.XtraEditors.PanelControl
        Protected Overridable Function CreatePainter() As Global.DevExpress.Utils.Drawing.ObjectPainter
            Return New Global.DevExpress.Utils.Drawing.GroupObjectPainter()
        End Function
    End Class
    Public Enum ImageLocation
        [MiddleLeft]
        [MiddleRight]
    End Enum
    Public Enum LabelAutoSizeMode
        [Horizontal]
        [None]
        [Vertical]
    End Enum
    Public Class LabelControl
        Inherits Global.DevExpress.XtraEditors.BaseControl
    End Class
    Public Class LookUpEdit
        Inherits Global.DevExpress.XtraEditors.ButtonEdit
        Public Event EditValueChanged(sender As Object, e As System.EventArgs)
    End Class
    Public Class MemoEdit
        Inherits Global.DevExpress.XtraEditors.TextEdit
    End Class
    Public Class PanelControl
        Inherits Global.System.Windows.Forms.Control
    End Class
    Public Class PictureEdit
        Inherits Global.DevExpress.XtraEditors.BaseEdit
    End Class
    Public Class ProgressBarControl
        Inherits Global.DevExpress.XtraEditors.BaseEdit
    End Class
    Public Class RadioGroup
        Inherits Global.DevExpress.XtraEditors.BaseEdit
        Public Event SelectedIndexChanged(sender As Object, e As System.EventArgs)
    End Class
    Public Class SimpleButton
        Inherits Global.DevExpress.XtraEditors.BaseControl
    End Class
    Public Class SplitContainerControl
        Inherits Global.System.Windows.Forms.Control
    End Class
    Public Class TextEdit
        Inherits Global.DevExpress.XtraEditors.BaseEdit
    End Class
    Public Class ToggleSwitch
        Inherits Global.DevExpress.XtraEditors.BaseEdit
        Public Event Toggled(sender As Object, e As System.EventArgs)
    End Class
    Public Class XtraForm
        Inherits Global.System.Windows.Forms.Form
    End Class
    Public Class XtraMessageBox
    End Class
    Public Class XtraScrollableControl
        Inherits Global.System.Windows.Forms.ScrollableControl
    End Class
End Namespace

Namespace DevExpress.XtraEditors.ButtonPanel
    Public Interface IBaseButton
    End Interface
End Namespace

Namespace DevExpress.XtraEditors.Controls
    Public Class BaseContainerValidateEditorEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Enum BestFitMode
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
    Public Class CheckedListBoxItem
        Inherits Global.DevExpress.XtraEditors.Controls.ListBoxItem
    End Class
    Public Class EditorButton
    End Class
    Public Class EditorButtonImageOptions
    End Class
    Public Enum ExceptionMode
        [NoAction]
        [ThrowException]
    End Enum
    Public Class InvalidValueExceptionEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class ListBoxItem
    End Class
    Public Enum ProgressViewStyle
        [Broken]
        [Solid]
    End Enum
    Public Class RadioGroupItem
    End Class
    Public Enum TextEditStyles
        [DisableTextEditor]
        [Standard]
    End Enum
End Namespace

Namespace DevExpress.XtraEditors.DXErrorProvider
    Public Class DXValidationProvider
        Inherits Global.System.ComponentModel.Component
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
        [Numeric]
    End Enum
End Namespace

' Stand-in for the host program's event arguments, as the parts' handlers declare them.
Namespace Foxtable

    Public Class DataColEventArgs
        Public DataTable As DataTable
        Public DataRow As DataRow
        Public DataCol As DataCol
        Public OldValue As Object
        Public NewValue As Object
        Public Cancel As Boolean
    End Class

    Public Class DataRowEventArgs
        Public DataTable As DataTable
        Public DataRow As DataRow
        Public Cancel As Boolean
    End Class

    Public Class TableEventArgs
        Public Table As Table
    End Class

    Public Class RowColEventArgs
        Inherits TableEventArgs
        Public Cancel As Boolean
    End Class

    Public Class KeyEventArgs
        Inherits TableEventArgs
        Public KeyCode As System.Windows.Forms.Keys
    End Class

    Public Class BeforeShowContextMenuEventArgs
        Public Cancel As Boolean
    End Class

    Public Class BeforeLoadInnerTableEventArgs
        Public DataTableName As String
        Public Cancel As Boolean
    End Class

    Public Class BeforeLoadOuterTableEventArgs
        Public DataTableName As String
        Public Cancel As Boolean
    End Class

    Public Class FormEventArgs
        Public Form As WinForm.Form
    End Class

    Public Class ControlEventArgs
        Public Form As WinForm.Form
        Public Sender As Object
    End Class

    Public Class ControlKeyEventArgs
        Inherits ControlEventArgs
        Public KeyCode As System.Windows.Forms.Keys
    End Class

    Public Class ControlMouseEventArgs
        Inherits ControlEventArgs
        Public Button As System.Windows.Forms.MouseButtons
        Public X As Integer
        Public Y As Integer
    End Class

    Public Class TreeViewEventArgs
        Inherits ControlEventArgs
        Public Node As WinForm.TreeNode
    End Class

    Public Class ListViewRowEventArgs
        Inherits ControlEventArgs
        Public Row As WinForm.ListViewRow
    End Class

    Public Class RibbonButtonEventArgs
        Public Sender As Object
    End Class

    Public Class RibbonToggleButtonEventArgs
        Inherits RibbonButtonEventArgs
    End Class

    Public Class RibbonTabEventArgs
        Public Tab As RibbonMenu.Tab
    End Class

    Public Class RibbonColorPickerEventArgs
        Inherits RibbonButtonEventArgs
        Public ColorPicker As RibbonMenu.ColorPicker
    End Class

    Public Class ContextCommandEventArgs
        Public Sender As Object
    End Class

    Public Class ContextMenuEventArgs
        Public ContextMenu As RibbonMenu.ContextMenu
    End Class

    Public Class ContextCommandMenuEventArgs
        Public CommandMenu As RibbonMenu.ContextCommandMenu
    End Class
End Namespace

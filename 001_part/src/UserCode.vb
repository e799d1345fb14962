' Keeps ledger rows in step when an account is renamed, and passes double-clicks to the open
' account form's edit button.
Option Compare Text
Imports Foxtable

Public Module UserCode

    Public Sub DataColChanged(ByVal e As DataColEventArgs)
        If e.DataCol.Name = "账户名称" Then

            ' Quotes in the old name are doubled to keep the filter valid, and a null old value
            ' becomes an empty string.
            DataTables("流水账").SQLReplaceFor("账户名称", e.NewValue, "[账户名称]='" & Replace(CStr(e.OldValue & ""), "'", "''") & "'", False)
            DataTables("流水账").SQLReplaceFor("收支基本类型", e.NewValue, "[收支基本类型]='" & Replace(CStr(e.OldValue & ""), "'", "''") & "' And [流水账类型] = 4 ", False)
        End If
    End Sub

    Public Sub DoubleClick(ByVal e As RowColEventArgs)
        If Forms("账户管理").Opened Then
            Dim btn As WinForm.Button = Forms("账户管理").Controls("Btn_修改")
            btn.PerformClick()
        End If
    End Sub


End Module

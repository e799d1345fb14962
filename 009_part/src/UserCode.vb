Imports Foxtable
Imports System.Windows.Forms

Public Module UserCode


    ''' <summary>
    ''' Setting Cancel on every prepare-edit event keeps cells in this table from being edited.
    ''' </summary>
    Sub PrepareEdit(ByVal e As Foxtable.RowColEventArgs)
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Any column value change clicks the Btn_按钮可用 button on the 通讯录管理 form, so that button's click
    ''' handler runs for each change.
    ''' </summary>
    Sub DataColChanging(ByVal e As Foxtable.DataColEventArgs)
        Dim Btn_按钮可用 As Foxtable.WinForm.Button = Forms("通讯录管理").Controls("Btn_按钮可用")
        Btn_按钮可用.PerformClick()

    End Sub

    Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        Dim 通讯录编号 As Integer
        ' With no current row there is no node number, so the handler exits before running either
        ' function.
        If e.Table.Current IsNot Nothing Then
            通讯录编号 = e.Table.Current("节点编号")
        Else
            Exit Sub
        End If

        ' 递归查找父节点 gets the node number first; 展开通讯录节点 then runs with no argument.
        Functions.Execute("递归查找父节点", 通讯录编号)
        Functions.Execute("展开通讯录节点")
        ' Unlike a single click, a double-click also clicks Btn_打开当前节点.
        Dim 打开当前节点 As Foxtable.WinForm.Button = Forms("通讯录管理").Controls("Btn_打开当前节点")
        打开当前节点.PerformClick()
    End Sub

    Sub Click(ByVal e As Foxtable.RowColEventArgs)
        Dim 通讯录编号 As Integer
        If e.Table.Current IsNot Nothing Then
            通讯录编号 = e.Table.Current("节点编号")
        Else
            Exit Sub
        End If

        Functions.Execute("递归查找父节点", 通讯录编号)
        Functions.Execute("展开通讯录节点")
    End Sub

    Sub KeyUp(ByVal e As Foxtable.KeyEventArgs)

        Dim 通讯录编号 As Integer
        If e.Table.Current IsNot Nothing Then
            通讯录编号 = e.Table.Current("节点编号")
        Else
            Exit Sub
        End If

        ' The lookup runs after any key is released, such as an arrow key that moves the current
        ' row.
        Functions.Execute("递归查找父节点", 通讯录编号)
        Functions.Execute("展开通讯录节点")
        ' Only Enter also clicks Btn_打开当前节点, which matches the double-click behaviour.
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            Dim 打开当前节点 As Foxtable.WinForm.Button = Forms("通讯录管理").Controls("Btn_打开当前节点")
            打开当前节点.PerformClick()
        End If

    End Sub


End Module

' Event handlers for a memo table on the "备忘录管理" form keep its rich text boxes in step with the
' selected node row. Selecting or clicking a row writes the row's "备忘录内容" field to the file named
' by Vars("MemoSaveFileName"), loads the boxes from that file, then empties it. Click and key
' handlers also run the named parent-search and expand functions first. Form buttons are triggered
' with PerformClick, so their own click code does the work.
Option Compare Text
Imports Foxtable
Imports System.Windows.Forms

Public Module UserCode
Public Sub PrepareEdit(ByVal e As RowColEventArgs)
    ' Cancelled unconditionally, so no cell of this table enters edit mode through this event.
    e.Cancel = True
End Sub
Public Sub DataColChanging(ByVal e As DataColEventArgs)
    Dim btnValid As WinForm.Button = Forms("备忘录管理").Controls("按钮可用")
    ' Every column change is routed to the click code of the form's "按钮可用" button.
    btnValid.PerformClick()
End Sub
Public Sub CurrentChanged(ByVal e As TableEventArgs)
    '当前行发生变化的代码,e.Table即为当前表格控件
    '获取变化后的行光标
    If e.Table.Current Is Nothing Then Return
    '获取变化后的一行数据
    Dim CurrentRow As Foxtable.DataRow = e.Table.Current.DataRow
    ' A detached row is not stored in the table, so there is nothing to load.
    If CurrentRow.RowState = Foxtable.DataRowState.Detached Then Return
    ' The controls below are looked up on the form, so nothing runs unless it is open.
    If Not Forms("备忘录管理").Opened Then Return
    Dim rtbMemoText As RichTextBox = Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
    Dim rtbMemoList As RichTextBox = Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
    ' Node numbers 0 and 1 and type "0" rows show no memo, so both boxes are cleared.
    If CurrentRow("节点编号") = 0 Or CurrentRow("节点编号") = 1 Or CurrentRow("节点类型") = "0" Then
        rtbMemoText.Clear()
        rtbMemoList.Clear()
    Else
        ' A True result means content was written to the shared file, which both boxes then read.
        If CurrentRow.SQLLoadFile("备忘录内容", Vars("MemoSaveFileName")) Then '内容不为空
            rtbMemoText.LoadFile(Vars("MemoSaveFileName"))
            rtbMemoList.LoadFile(Vars("MemoSaveFileName"))
            ' Truncating after loading leaves the file empty between selections.
            FileSys.WriteAllText(Vars("MemoSaveFileName"), "", False)
        Else
            rtbMemoText.Clear()
            rtbMemoList.Clear()
        End If
    End If

End Sub
Public Sub DoubleClick(ByVal e As RowColEventArgs)
    Dim 节点编号 As Integer
    If Not e.Table.Current Is Nothing Then
        节点编号 = e.Table.Current("节点编号")
    Else:Exit Sub
    End If
    '递归查找备忘录父节点并在树形列表中设置初始行光标
    Functions.Execute("递归查找备忘录父节点", 节点编号)
    ' Expansion follows the parent search, and the open-node button then acts on the node found.
    Functions.Execute("展开备忘录节点")
    Dim btnOpenCurrentNode As WinForm.Button = Forms("备忘录管理").Controls("打开当前节点")
    btnOpenCurrentNode.PerformClick()

End Sub
Public Sub Click(ByVal e As RowColEventArgs)
    Dim 节点编号 As Integer
    If Not e.Table.Current Is Nothing Then
        节点编号 = e.Table.Current("节点编号")
    Else:Exit Sub
    End If
    Dim CurrentRow As Foxtable.DataRow = e.Table.Current.DataRow
    '递归查找备忘录父节点并在树形列表中设置初始行光标
    Functions.Execute("递归查找备忘录父节点", 节点编号)
    Functions.Execute("展开备忘录节点")
    Dim rtbMemoList As RichTextBox = Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
    Forms("备忘录管理").StopRedraw()
    ' Unlike CurrentChanged, node 0 is not tested here, so it goes to the else branch unless its
    ' type is "0".
    If e.Table.Current("节点类型") = "0" Or e.Table.Current("节点编号") = 1 Then
        e.Table.AllowEdit = False
        rtbMemoList.Enabled = False
        rtbMemoList.Clear()
    Else
        e.Table.AllowEdit = True
        rtbMemoList.Enabled = True
        If CurrentRow.SQLLoadFile("备忘录内容", Vars("MemoSaveFileName")) Then 'SQL读取内容到textbox
            rtbMemoList.LoadFile(Vars("MemoSaveFileName"))
            FileSys.WriteAllText(Vars("MemoSaveFileName"), "", False)
        Else
            rtbMemoList.Clear()
        End If
    End If
    ' Every path after StopRedraw reaches this call, so drawing always resumes.
    Forms("备忘录管理").ResumeRedraw()
End Sub
Public Sub KeyUp(ByVal e As Foxtable.KeyEventArgs)
    ' Enter skips the tree steps and only opens the current node.
    If e.KeyCode = Keys.Enter Then
        Dim btnOpenCurrentNode As WinForm.Button = Forms("备忘录管理").Controls("打开当前节点")
        btnOpenCurrentNode.PerformClick()
    Else:
        Dim btnNotValid As WinForm.Button = Forms("备忘录管理").Controls("按钮不可用")
        Dim btnValid As WinForm.Button = Forms("备忘录管理").Controls("按钮可用")
        Dim rtbMemoList As RichTextBox = Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
        Dim 节点编号 As Integer
        If Not e.Table.Current Is Nothing Then
            节点编号 = e.Table.Current("节点编号")
        Else:Exit Sub
        End If
        '递归查找备忘录父节点并在树形列表中设置初始行光标

        Functions.Execute("递归查找备忘录父节点", 节点编号)
        Functions.Execute("展开备忘录节点")
        Forms("备忘录管理").StopRedraw()
        ' Only type "1" nodes unlock the table and the list box.
        If e.Table.Current("节点类型") = "1" Then
            e.Table.AllowEdit = True
            rtbMemoList.Enabled = True
        Else
            e.Table.AllowEdit = False
            rtbMemoList.Enabled = False
        End If
        If Tables("备忘录").Current IsNot Nothing Then '全选节点用窗体currentchanged，取消选中就用此处的点击事件
            ' A row with unsaved changes clicks "按钮不可用", otherwise "按钮可用".
            If Tables("备忘录").Current.DataRow.RowState = Foxtable.DataRowState.Modified Then
                btnNotValid.PerformClick()
            Else:
                btnValid.PerformClick()
            End If
        End If

        Forms("备忘录管理").ResumeRedraw()
    End If
End Sub
End Module

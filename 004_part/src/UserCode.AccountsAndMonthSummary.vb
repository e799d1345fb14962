' Event handlers for several Foxtable forms: a memo tree's context menu, moving a contact node
' down, account editing, a monthly summary view, a memo search window and a column-settings list.
' The handlers share no fields. They communicate through controls looked up by name on e.Form,
' through DataTables and Tables looked up by name, and through Vars entries such as g_EditFlag.
' Many handlers do no work themselves and only call PerformClick on other buttons, so the buttons'
' names and the order of the clicks set what actually runs. Option Compare Text makes every string
' comparison here case-insensitive, including menu-name and node-type checks.
Option Compare Text
Imports Foxtable
Imports Foxtable.WinForm
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Partial Module UserCode

  ''' <summary>
  ''' On a right click, finds the row whose 节点编号 matches the selected node's Name. It then enables
  ''' or disables each item of "备忘录目录树菜单" for that node and shows the menu at the mouse position; a
  ''' left click or no selection does nothing.
  ''' </summary>
  Public Sub AE7fuzFS2p5eFXVDy(ByVal e As Foxtable.ControlMouseEventArgs)
    Dim treeNode As Foxtable.WinForm.TreeNode
    Dim tree As Foxtable.WinForm.TreeView = e.Form.Controls("备忘录树")
    treeNode = tree.SelectedNode
    If Not treeNode Is Nothing Then
      If e.Button = Windows.Forms.MouseButtons.Right Then
        Dim nodeId As Integer, nodeRow As Foxtable.DataRow
        ' The node's Name is converted implicitly to Integer, so a non-numeric Name throws here
        ' instead of reaching the Find filter.
        nodeId = treeNode.Name	'节点编号
        nodeRow = DataTables("备忘录").Find("节点编号 = " & nodeId)
        ' With no matching row the user sees the number and no menu is shown.
        If nodeRow Is Nothing Then
          MessageBox.Show("没有找到NodeID:" & nodeId)
          Exit Sub
        End If

        Dim hasMenu As Boolean = False
        For Each contextMenu As Foxtable.RibbonMenu.ContextMenu In ContextMenus
          If contextMenu.Name = "备忘录目录树菜单" Then
            hasMenu = True
            Exit For
          End If
        Next

        If hasMenu = False Then
          Exit Sub
        End If

        '新增备忘录  , 删除备忘录
        Dim menuNewMemo As Foxtable.RibbonMenu.ContextCommand = ContextMenus.Items("备忘录目录树菜单").Items("新增备忘录")
        Dim menuDelMemo As Foxtable.RibbonMenu.ContextCommand = ContextMenus.Items("备忘录目录树菜单").Items("删除备忘录")

        '新增文件夹  , 删除文件夹
        Dim menuNewFolder As Foxtable.RibbonMenu.ContextCommand = ContextMenus.Items("备忘录目录树菜单").Items("新增文件夹")
        Dim menuDelFolder As Foxtable.RibbonMenu.ContextCommand = ContextMenus.Items("备忘录目录树菜单").Items("删除文件夹")

        Dim menuRename As Foxtable.RibbonMenu.ContextCommand = ContextMenus.Items("备忘录目录树菜单").Items("重命名")
        Dim menuUp As Foxtable.RibbonMenu.ContextCommand = ContextMenus.Items("备忘录目录树菜单").Items("上移")
        Dim menuDown As Foxtable.RibbonMenu.ContextCommand = ContextMenus.Items("备忘录目录树菜单").Items("下移")
        ' Node 0 allows only 新增备忘录 and 新增文件夹, and node 1 disables every item. Any other node
        ' depends on its row's 节点类型 value, where "0" takes the first branch and every other value
        ' takes the second.
        Select Case nodeId	'点击父节点
          Case 0
            menuNewMemo.Enabled = True
            menuDelMemo.Enabled = False

            menuNewFolder.Enabled = True
            menuDelFolder.Enabled = False

            menuRename.Enabled = False
            menuUp.Enabled = False
            menuDown.Enabled = False
          Case 1
            '收件箱根节点
            menuNewMemo.Enabled = False
            menuDelMemo.Enabled = False

            menuNewFolder.Enabled = False
            menuDelFolder.Enabled = False

            menuRename.Enabled = False
            menuUp.Enabled = False
            menuDown.Enabled = False
          Case Else
            If nodeRow("节点类型") = "0" Then
              menuNewMemo.Enabled = True
              menuDelMemo.Enabled = False

              menuNewFolder.Enabled = True
              menuDelFolder.Enabled = True
              menuRename.Enabled = True

              '上移
              If treeNode.Index > 0 Then
                menuUp.Enabled = True
              Else
                menuUp.Enabled = False
              End If
              '下移
              If treeNode.Index < treeNode.ParentNode.Nodes.Count - 1 AndAlso treeNode.ParentNode.Nodes.Count > 1 Then
                menuDown.Enabled = True
              Else
                menuDown.Enabled = False
              End If
            Else	'点击文件
              menuNewMemo.Enabled = False
              menuDelMemo.Enabled = True
              menuNewFolder.Enabled = False
              menuDelFolder.Enabled = False
              menuRename.Enabled = True

              '上移
              If treeNode.Index > 0 Then
                menuUp.Enabled = True
              Else
                menuUp.Enabled = False
              End If
              '下移
              If treeNode.Index < treeNode.ParentNode.Nodes.Count - 1 AndAlso treeNode.ParentNode.Nodes.Count > 1 Then
                menuDown.Enabled = True
              Else
                menuDown.Enabled = False
              End If
            End If
        End Select
        ' X and Y come from the mouse event, so the menu opens where the click happened on
        ' e.Sender.
        ContextMenus.Items("备忘录目录树菜单").Show(e.Sender, e.X, e.Y)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Routes this action through the "取消" button so both paths run the same cancel code.
  ''' </summary>
  Public Sub AmgiaHxEvcr4Y2mzc(ByVal e As Foxtable.ControlEventArgs)
    Dim btnCancel As Foxtable.WinForm.Button = e.Form.Controls("取消")
    btnCancel.PerformClick()
  End Sub

  ''' <summary>
  ''' The folder dialog starts at the text box's current path. Only OK writes the chosen folder
  ''' back, so Cancel leaves the value unchanged.
  ''' </summary>
  Public Sub AgkXSFYbcLYXxD0qm(ByVal e As Foxtable.ControlEventArgs)
    ''定义文本框
    Dim txtBackupPath As Foxtable.WinForm.TextBox = e.Form.Controls("Txt_数据库备份目录")

    ''新建一个选择文件夹对话框
    Dim dlg As New System.Windows.Forms.FolderBrowserDialog()
    ''设置对话框属性小标题
    dlg.Description = "设置数据库文件备份缺省目录"
    ''设置对话框属性，目录
    dlg.SelectedPath = txtBackupPath.Value

    If dlg.ShowDialog() = DialogResult.OK Then
      ''把选择结果的目录显示到文本框
      txtBackupPath.Value = dlg.SelectedPath
    End If

  End Sub

  ''' <summary>
  ''' Discards unsaved edits in both 流水账 and 账户名称, locks 流水账 against editing and resets g_EditFlag
  ''' to 0 before closing the form.
  ''' </summary>
  Public Sub ASPIIyZxEVsZff56B(ByVal e As Foxtable.ControlEventArgs)
    Dim strTableName As String = "流水账"

    If DataTables(strTableName).HasChanges Then
      DataTables(strTableName).RejectChanges()
    End If
    If DataTables("账户名称").HasChanges Then
      DataTables("账户名称").RejectChanges()
    End If
    '禁止编辑
    Tables(strTableName).AllowEdit = False
    Vars.Var("g_EditFlag") = 0
    e.Form.Close()

  End Sub

  Public Sub AnyntwIBZFu30wzHo(ByVal e As Foxtable.ControlEventArgs)
    Forms("系统导航窗口").Show(Int32.MaxValue, Int32.MaxValue)
  End Sub

  ''' <summary>
  ''' Runs the three table buttons and then the three pie buttons, in this fixed order.
  ''' </summary>
  Public Sub AT4UNqNot0Z4gDkaP(ByVal e As Foxtable.ControlEventArgs)
    Dim btnCreateTable As Foxtable.WinForm.Button = e.Form.Controls("Btn_生成统计表")
    Dim btnCreateTableA As Foxtable.WinForm.Button = e.Form.Controls("Btn_生成统计表A")
    Dim btnCreateTableB As Foxtable.WinForm.Button = e.Form.Controls("Btn_生成统计表B")
    btnCreateTable.PerformClick()
    btnCreateTableA.PerformClick()
    btnCreateTableB.PerformClick()
    Dim btn_生成饼图1 As Foxtable.WinForm.Button = e.Form.Controls("Btn_生成饼图1")
    Dim btn_生成饼图2 As Foxtable.WinForm.Button = e.Form.Controls("Btn_生成饼图2")
    Dim btn_生成饼图3 As Foxtable.WinForm.Button = e.Form.Controls("Btn_生成饼图3")
    btn_生成饼图1.PerformClick()
    btn_生成饼图2.PerformClick()
    btn_生成饼图3.PerformClick()
  End Sub

  ''' <summary>
  ''' Moves the selected node of 通讯录树 on 系统导航窗口 down one place, rewrites 节点索引 for the rows under its
  ''' parent and saves 通讯录.
  ''' </summary>
  Public Sub AccDlCGXozDBDyA4e(ByVal e As Foxtable.ControlEventArgs)
    Dim strFind As String
    Dim dr As Foxtable.DataRow
    Dim tree As Foxtable.WinForm.TreeView = Forms("系统导航窗口").Controls("通讯录树")
    Dim par As Foxtable.WinForm.TreeNode
    Dim curNode As Foxtable.WinForm.TreeNode
    curNode = tree.SelectedNode
    If Not curNode Is Nothing Then
      par = curNode.ParentNode
    End If

    ' Only a node with a parent, Level above 0 and a following sibling moves. Example: among 4
    ' siblings, index 3 gives 3 < 3 false, so the handler returns without saving.
    If Not curNode Is Nothing AndAlso Not par Is Nothing AndAlso curNode.Level > 0 AndAlso curNode.Index < par.Nodes.Count - 1 Then
      curNode.MoveDown()
    Else
      Return
    End If

    ' Gives focus back to the tree after the move.
    tree.Select()
    If Not par Is Nothing Then
      ' Each visited node's Index is its position among its own siblings, so after MoveDown both
      ' swapped rows receive their new order numbers.
      For Each currentNode As Foxtable.WinForm.TreeNode In par.AllNodes
        If currentNode.Name > "" Then
          strFind = "[节点编号] = " & CInt(currentNode.Name)
          dr = DataTables("通讯录").Find(strFind)
          If Not dr Is Nothing Then
            dr("节点索引") = currentNode.Index
          Else
            MessageBox.Show("没有找到" & strFind)
            ' A missing row is shown to the user and also logged through 运行时_写日志; the loop
            ' continues with the remaining nodes.
            Functions.Execute("运行时_写日志", 1, "通讯录向下移动", "没有找到" & strFind)
          End If
        End If
      Next
    End If
    ' Saves whatever rows were updated, even if some nodes had no row.
    DataTables("通讯录").Save()

  End Sub

  Public Sub AArm0TbNy3zv256Pn(ByVal e As Foxtable.ControlEventArgs)
    e.Form.Close()
  End Sub

  ''' <summary>
  ''' The first time, loads 行政区域 with its load filter cleared and fills both province combos from
  ''' the distinct 省 values. Later calls refill only 家庭 and only while it has no value; 公司 is left
  ''' as is.
  ''' </summary>
  Public Sub AZACiQjepT93ozMaV(ByVal e As Foxtable.ControlEventArgs)
    Dim tableName As String = "行政区域"
    Dim comb_公司_省 As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_公司地址省")
    Dim comb_家庭_省 As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_家庭地址省")
    If Not DataTables.Contains(tableName) Then
      DataTables.Load(tableName)
      DataTables(tableName).LoadFilter = ""
      DataTables(tableName).Load()
      comb_公司_省.ComboList = DataTables("行政区域").GetComboListString("省")
      comb_家庭_省.ComboList = DataTables("行政区域").GetComboListString("省")
    Else
      If comb_家庭_省.Value Is Nothing Then
        comb_家庭_省.Items.Clear()
        comb_家庭_省.ComboList = DataTables("行政区域").GetComboListString("省")
      End If
    End If
  End Sub

  ''' <summary>
  ''' The Down key opens the drop-down and selects the first item, provided the list is not empty.
  ''' </summary>
  Public Sub Aeh6eNrErpTchVSNK(ByVal e As Foxtable.ControlKeyEventArgs)
    If (e.KeyCode = Keys.Down) Then
      e.Sender.OpenDropDown()
      If e.Sender.Items.Count > 0 Then
        e.Sender.SelectedIndex = 0
      End If
    End If
  End Sub

  Public Sub A2CZQVaZ6GpBd25KW(ByVal e As Foxtable.ControlEventArgs)
    e.Form.Controls("Btn_保存").Enabled = False
    e.Form.Controls("Btn_取消").Enabled = False
    e.Form.Controls("Btn_个人信息保存").Enabled = False
    e.Form.Controls("Btn_个人信息取消").Enabled = False
    e.Form.Controls("Btn_公司信息保存").Enabled = False
    e.Form.Controls("Btn_公司信息取消").Enabled = False
    e.Form.Controls("Btn_其他信息保存").Enabled = False
    e.Form.Controls("Btn_其他信息取消").Enabled = False
  End Sub

  Public Sub AqPDvzR78fbFdgGsh(ByVal e As Foxtable.ControlEventArgs)
    e.Form.Controls("Btn_保存").Enabled = True
    e.Form.Controls("Btn_取消").Enabled = True
    e.Form.Controls("Btn_个人信息保存").Enabled = True
    e.Form.Controls("Btn_个人信息取消").Enabled = True
    e.Form.Controls("Btn_公司信息保存").Enabled = True
    e.Form.Controls("Btn_公司信息取消").Enabled = True
    e.Form.Controls("Btn_其他信息保存").Enabled = True
    e.Form.Controls("Btn_其他信息取消").Enabled = True
  End Sub

  ''' <summary>
  ''' Needs both a year and a month chosen. It then runs setup, filter, table, count and both pie
  ''' buttons with redrawing suspended, so the form repaints once at the end.
  ''' </summary>
  Public Sub AlZjsz5RjVGVqDa2j(ByVal e As Foxtable.ControlEventArgs)
    Dim comb_年 As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_年")
    Dim comb_月 As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_月")
    Dim btnSetData As Foxtable.WinForm.Button
    Dim btnFilterData As Foxtable.WinForm.Button
    Dim btnCount As Foxtable.WinForm.Button
    Dim btnCreateTable As Foxtable.WinForm.Button

    Dim btnPie1 As Foxtable.WinForm.Button
    Dim btnPie As Foxtable.WinForm.Button
    If comb_年.Value Is Nothing Then
      Exit Sub
    End If
    If comb_月.Value Is Nothing Then
      Exit Sub
    End If
    btnSetData = e.Form.Controls("Btn_数据设置")
    btnFilterData = e.Form.Controls("Btn_数据筛选")
    btnCount = e.Form.Controls("Btn_数据统计")
    btnCreateTable = e.Form.Controls("Btn_生成统计表")
    btnPie = e.Form.Controls("Btn_生成饼图")

    btnPie1 = e.Form.Controls("Btn_生成饼图1")

    e.Form.StopRedraw()

    btnSetData.PerformClick()
    btnFilterData.PerformClick()
    btnCreateTable.PerformClick()
    btnCount.PerformClick()
    btnPie.PerformClick()

    btnPie1.PerformClick()
    e.Form.ResumeRedraw()

  End Sub

  ''' <summary>
  ''' Deletes the current row of whichever table is current, only after the user answers Yes.
  ''' </summary>
  Public Sub AEybst1lVKS7F2EOL(ByVal e As Foxtable.ControlEventArgs)
    If MessageBox.Show("是否删除?", "请确认", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
      CurrentTable.Current.Delete()
    End If

  End Sub

  Public Sub AFuZi3VijZwxE3Ubf(ByVal e As Foxtable.ControlEventArgs)
    Dim btnCancel As Foxtable.WinForm.Button = e.Form.Controls("Btn_取消")
    btnCancel.PerformClick()
  End Sub

  ''' <summary>
  ''' Restores the browsing state of the account form. It discards edits to 账户名称, disables the input
  ''' fields, swaps 确定 and 取消 for 增加, 删除 and 修改, re-enables the list and locks the table.
  ''' </summary>
  Public Sub AviP165yHvIKyntIU(ByVal e As Foxtable.ControlEventArgs)
    DataTables("账户名称").RejectChanges()
    e.Form.Controls("Txt_初始金额").Enabled = False
    e.Form.Controls("Txt_当前金额").Enabled = False
    e.Form.Controls("Txt_账户名称").Enabled = False
    e.Form.Controls("Comb_基本账户").Enabled = False
    e.Form.Controls("Comb_账户币种").Enabled = False
    e.Form.Controls("Txt_备注").Enabled = False

    e.Form.Controls("Btn_确定").Visible = False
    e.Form.Controls("Btn_取消").Visible = False


    e.Form.Controls("Btn_增加").Visible = True
    e.Form.Controls("Btn_删除").Visible = True
    e.Form.Controls("Btn_修改").Visible = True

    e.Form.Controls("LstViewAccount").Enabled = True
    Tables("账户名称").AllowEdit = False

  End Sub

  Public Sub AnyRRknSIDxEt0lwM(ByVal e As Foxtable.FormEventArgs)
    ' Shows AppVersion and SoftVersion joined by one space.
    e.Form.Controls("LblVersion").Text = Vars.Var("AppVersion") & " " & Vars.Var("SoftVersion")

  End Sub

  ''' <summary>
  ''' Clearing the selection does not refilter; any chosen value reruns 数据筛选.
  ''' </summary>
  Public Sub AF780iqKBoz5vOz1E(ByVal e As Foxtable.ControlEventArgs)
    If e.Sender.Value Is Nothing Then
      Return
    End If
    Dim btnFilterData As Foxtable.WinForm.Button = e.Form.Controls("Btn_数据筛选")
    btnFilterData.PerformClick()
  End Sub

  Public Sub AlOd2uuqtPvkKz7ey(ByVal e As Foxtable.ControlEventArgs)
    Dim Chart As Foxtable.WinForm.Chart = e.Form.Controls("ChartCount")
    Chart.Print()
  End Sub

  Public Sub AZ2LLWR0Yu30HxQs0(ByVal e As Foxtable.ControlEventArgs)
    If e.Sender.Value Is Nothing Then
      Return
    End If
    Dim btnFilterData As Foxtable.WinForm.Button = e.Form.Controls("Btn_数据筛选")
    Dim btnCount As Foxtable.WinForm.Button = e.Form.Controls("Btn_数据统计")
    Dim btnCreateTable As Foxtable.WinForm.Button = e.Form.Controls("Btn_生成统计表")
    Dim btnPie As Foxtable.WinForm.Button = e.Form.Controls("Btn_生成饼图")
    Dim btnPie1 As Foxtable.WinForm.Button = e.Form.Controls("Btn_生成饼图1")
    e.Form.StopRedraw()
    btnFilterData.PerformClick()
    btnCount.PerformClick()
    btnCreateTable.PerformClick()
    btnPie.PerformClick()
    btnPie1.PerformClick()
    e.Form.ResumeRedraw()

  End Sub


  ''' <summary>
  ''' Prepares the memo search form: white tabs, a field chooser, the result table's connection and
  ''' its icon column, then focus on the search box.
  ''' </summary>
  Public Sub AEGz6WFlHG4S7UGMB(ByVal e As Foxtable.FormEventArgs)
    Dim tabControl As Foxtable.WinForm.TabControl = e.Form.Controls("备忘录搜索页面集合")
    Dim page As Foxtable.WinForm.TabPage
    For Each page In tabControl.TabPages
      page.TabBackColor = Color.White
      page.TabBackColorSelected = Color.White
    Next


    Dim cbxColName As Foxtable.WinForm.ComboBox = e.Form.Controls("搜索字段组合框")
    ' Takes the captions from 表列宽设置 rows whose 表名称 is 备忘录, ordered by _Identify.
    cbxColName.ComboList = DataTables("表列宽设置").GetComboListString("列标题", "[表名称]='备忘录'", "_Identify")
    ' Inserted after the list is filled, so "所有字段" sits at index 0 ahead of the captions and
    ' becomes the default.
    cbxColName.Items.Insert(0, "所有字段")
    cbxColName.SelectedIndex = 0

    ' Points the result table at the connection named in Vars AppDBConnectName.
    DataTables("备忘录搜索_搜索结果表").ChangeConnection(Vars.Var("AppDBConnectName"))

    '数据区域不显示
    DataTables("备忘录搜索_搜索结果表").SysStyles("EmptyArea").BackColor = Color.White
    With DataTables("备忘录搜索_搜索结果表")
      .DataCols("节点类型").Caption = "〓"
      ' Rebuilds the header so the new caption of 节点类型 takes effect.
      .BuildHeader()
    End With
    Dim im As Foxtable.ImageMap = New Foxtable.ImageMap()
    ' Values "0" and "1" in 节点类型 are drawn as these icons instead of as text.
    im.Add("0", "MemoFolder_16.png")
    im.Add("1", "MemoNote_16.png")
    Tables("备忘录搜索_搜索结果表").Cols("节点类型").ImageMap = im
    Tables("备忘录搜索_搜索结果表").ExtendLastCol = True


    '设置焦点
    e.Form.Controls("搜索内容文本框").Select()
  End Sub

  Public Sub AHvnnt1UoUd6FoGt8(ByVal e As Foxtable.ControlEventArgs)
    If e.Sender.Value Is Nothing Then
      Return
    End If
    Dim btnFilterData As Foxtable.WinForm.Button = e.Form.Controls("Btn_数据筛选")
    Dim btnCount As Foxtable.WinForm.Button = e.Form.Controls("Btn_数据统计")
    Dim btnCreateTable As Foxtable.WinForm.Button = e.Form.Controls("Btn_生成统计表")
    Dim btnPie As Foxtable.WinForm.Button = e.Form.Controls("Btn_生成饼图")
    Dim btnPie1 As Foxtable.WinForm.Button = e.Form.Controls("Btn_生成饼图1")
    e.Form.StopRedraw()
    btnFilterData.PerformClick()
    btnCount.PerformClick()
    btnCreateTable.PerformClick()
    btnPie.PerformClick()
    btnPie1.PerformClick()
    e.Form.ResumeRedraw()

  End Sub

  Public Sub A8Gu41qs3HQa0bRMd(ByVal e As Foxtable.ControlEventArgs)
  End Sub

  ''' <summary>
  ''' Moves 账户名称 to the row behind the selected list item, whose Tag holds its DataRow. A negative
  ''' FindRow result, meaning the row is not in the table's view, leaves the position unchanged.
  ''' </summary>
  Public Sub AzDZ2FCeFi25hzlko(ByVal e As Foxtable.ListViewRowEventArgs)
    Dim list As Foxtable.WinForm.ListView = e.Form.Controls("LstViewAccount")
    Dim r As Foxtable.WinForm.ListViewRow
    Dim dr As Foxtable.DataRow
    Dim RecordIndex As Integer
    r = list.Current
    If r Is Nothing Then
      Exit Sub
    End If
    dr = r.Tag
    ' 在表中查找列表项所映射的数据行
    RecordIndex = Tables("账户名称").FindRow(dr)
    If RecordIndex >= 0 Then
      Tables("账户名称").Position = RecordIndex
    End If
  End Sub

  ''' <summary>
  ''' Routes this action through Btn_修改 so editing starts the same way from both places.
  ''' </summary>
  Public Sub ASNgI7GxySuswi2Kd(ByVal e As Foxtable.ControlEventArgs)
    Dim btnEdit As Foxtable.WinForm.Button = e.Form.Controls("Btn_修改")
    btnEdit.PerformClick()
  End Sub

  ''' <summary>
  ''' Moves the current settings row down by swapping its four fields with the next row instead of
  ''' moving rows. It then advances Position so the selection follows and saves. Example: at
  ''' Position 2 of 5, rows 2 and 3 trade values and Position becomes 3; on the last row nothing
  ''' happens.
  ''' </summary>
  Public Sub A2iX4maH5tkoe7oDK(ByVal e As Foxtable.ControlEventArgs)
    If CurrentTable.Position = (CurrentTable.Rows.Count - 1) Then
      Return
    End If
    Dim row As Foxtable.Row = CurrentTable.Current
    Dim nextrow As Foxtable.Row = CurrentTable.Rows(CurrentTable.Current.Index + 1)

    ' The next row's values are copied out first because they are overwritten before row takes
    ' them.
    Dim colName As String = nextrow.Item("列名")
    Dim caption As String = nextrow.Item("列标题")
    Dim visible As Boolean = nextrow.Item("显隐")
    Dim width As Integer = nextrow.Item("宽度")

    nextrow.Item("列名") = row.Item("列名")
    nextrow.Item("列标题") = row.Item("列标题")
    nextrow.Item("显隐") = row.Item("显隐")
    nextrow.Item("宽度") = row.Item("宽度")

    row.Item("列名") = colName
    row.Item("列标题") = caption
    row.Item("显隐") = visible
    row.Item("宽度") = width
    '保存位置
    CurrentTable.Position += 1
    CurrentTable.DataTable.Save()
  End Sub

End Module

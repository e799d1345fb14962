' Event handlers for several Foxtable forms. One handler puts the 往来关系 editor into add mode. Two
' ledger form loads set a current-month date range and format the 流水账 columns, and the 货币类型 form
' load reloads its table and applies saved column widths. Another handler fills a 备忘录 tree one
' level at a time as nodes expand. The rest move grid, list and tree positions or open and close
' forms. State is shared through the global Vars (g_EditFlag, AppDBConnectName), CurrentTable and
' MainTable, and Option Compare Text makes string comparisons here, such as the LoadFilter test,
' ignore case.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Adds a new 往来关系 row and switches the form to entry mode. The add, edit and delete buttons
    ''' are hidden and confirm and cancel are shown. Every input is unlocked and blanked, and the
    ''' grid is disabled while the new row is being filled.
    ''' </summary>
    Public Sub AwnzjK6mmTSCK2W37(ByVal e As Foxtable.ControlEventArgs)
        Dim strRelationTn As String
        Dim r As Row

        strRelationTn = "往来关系"
        ' The table is made editable before AddNew; nothing in this handler sets it back.
        Tables(strRelationTn).AllowEdit = True
        r = Tables(strRelationTn).AddNew
        e.Form.Controls("Btn_增加").Visible = False
        e.Form.Controls("Btn_修改").Visible = False
        e.Form.Controls("Btn_删除").Visible = False
        e.Form.Controls("Btn_确定").Visible = True
        e.Form.Controls("Btn_取消").Visible = True
        e.Form.Controls("Txt_关系名").Enabled = True
        e.Form.Controls("Comb_关系").Enabled = True
        e.Form.Controls("Txt_手机").Enabled = True
        e.Form.Controls("Txt_电话").Enabled = True
        e.Form.Controls("Txt_传真").Enabled = True
        e.Form.Controls("Txt_邮件").Enabled = True
        e.Form.Controls("Txt_地址").Enabled = True
        e.Form.Controls("Txt_关系名").Value = ""
        e.Form.Controls("Comb_关系").Value = ""
        e.Form.Controls("Txt_手机").Value = ""
        e.Form.Controls("Txt_电话").Value = ""
        e.Form.Controls("Txt_传真").Value = ""
        e.Form.Controls("Txt_邮件").Value = ""
        e.Form.Controls("Txt_地址").Value = ""
        e.Form.Controls("Tbl_往来关系").Enabled = False

        ' Only 创建时间 is written to the new row here; the other fields are left to the inputs that
        ' were just cleared.
        r("创建时间") = Now
        Vars("g_EditFlag") = 1 '0-查看状态，1-增加，2-修改
        e.Form.Controls("Txt_关系名").Select()
    End Sub

    ''' <summary>
    ''' Opens 系统开发工作台 and makes 通讯录 the main table.
    ''' </summary>
    Public Sub AokEEZJlVOERRXqaN(ByVal e As Foxtable.ControlEventArgs)

        Forms("系统开发工作台").Show(Int32.MaxValue, Int32.MaxValue)
        MainTable = Tables("通讯录")
    End Sub

    ''' <summary>
    ''' Moves the current row up by swapping only its 类别 and 名称 with the row above; every other
    ''' column stays where it was. For example, at position 3 the values are swapped with row 2 and
    ''' the position becomes 2, so the selection follows the moved values.
    ''' </summary>
    Public Sub A8SFjYWzrMzHH628r(ByVal e As Foxtable.ControlEventArgs)

        Dim r, r1 As Row, s_类别, s_名称 As String

        ' The first row has nothing above it to swap with.
        If CurrentTable.Position = 0 Then Return

        r = CurrentTable.Current
        r1 = CurrentTable.Rows(CurrentTable.Current.Index - 1)
        s_类别 = r1("类别")
        s_名称 = r1("名称")
        r1("类别") = r("类别")
        r1("名称") = r("名称")
        r("类别") = s_类别
        r("名称") = s_名称
        CurrentTable.Position -= 1
    End Sub

    Public Sub AuAqAPIANyTRhIuuu(ByVal e As Foxtable.ControlEventArgs)

        Dim r As Foxtable.DataRow, tx As Table

        ' The rows of tables marked to load are deleted and the deletion saved before the list is
        ' rebuilt from the open tables; a row marked not to load is kept with its setting.
        DataTables("系统表列表").DeleteFor("[装载] = True")
        DataTables("系统表列表").Save()
        ' For each open table, the row found by name (one kept because its 装载 was False) gets its
        ' type and data source refreshed; otherwise a new row is added and marked to load. Each
        ' row is saved as soon as it is filled.
        For Each tx In Tables
            r = DataTables("系统表列表").Find("表名称 = " & "'" & tx.Name & "'", "", 0)
            If Not r Is Nothing Then
                r("表类型") = DataTables(tx.Name).Type
                r("数据源名") = DataTables(tx.Name).ConnectionName
            Else
                r = DataTables("系统表列表").AddNew(1)
                r("表名称") = tx.Name
                r("表类型") = DataTables(tx.Name).Type
                r("数据源名") = DataTables(tx.Name).ConnectionName
                r("装载") = True
            End If
            r.Save()
        Next
    End Sub

    ''' <summary>
    ''' Closes the form the clicked control belongs to.
    ''' </summary>
    Public Sub AvYhQFmtx7l3gvZOq(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Load handler of the ledger form: sizes the splitters, sets the date range to the current
    ''' month, makes 流水账 read-only with date, time and currency formats, and paints the two total
    ''' grids white.
    ''' </summary>
    Public Sub AoRSvptEyV8Q0v0Ic(ByVal e As Foxtable.FormEventArgs)

        Dim dtBegin, dtEnd As Foxtable.WinForm.DateTimePicker
        Dim g As C1.Win.C1FlexGrid.C1FlexGrid
        Dim d As Date
        Dim t As Table
        Dim strTableName As String

        e.Form.Controls("SplitWin1").SplitterDistance = 60 '搜索布局边距
        e.Form.Controls("SplitWin3").SplitterDistance = 342 '搜索布局边距
        e.Form.Controls("SplitWin4").SplitterDistance = 342 '搜索布局边距
        e.Form.Controls("SplitWin5").SplitterDistance = 342 '搜索布局边距
        dtBegin = e.Form.Controls("DatePk_开始日期")
        dtEnd = e.Form.Controls("DatePk_结束日期")
        d = Date.Today
        dtBegin.Value = New Date(d.Year, d.Month, 1)
        ' DaysInMonth gives the last day, so the range covers the whole month; in February of a
        ' leap year it runs from the 1st to the 29th.
        dtEnd.Value = New Date(d.Year, d.Month, Date.DaysInMonth(d.Year, d.Month))

        '表格属性
        strTableName = "流水账"
        Tables(strTableName).AllowEdit = False
        ' Redraw is stopped around the style and format changes so the grid repaints once at
        ' ResumeRedraw.
        Tables(strTableName).StopRedraw()
        Tables(strTableName).DataTable.SysStyles("EmptyArea").BackColor = Color.Transparent '表主体区颜色
        Tables(strTableName).DataTable.DataCols("发生日期").SetFormat("yyyy年MM月dd日")
        Tables(strTableName).DataTable.DataCols("记账时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")
        Tables(strTableName).DataTable.DataCols("更新时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")
        ' "C" is the standard .NET currency format string.
        Tables(strTableName).DataTable.DataCols("收入").SetFormat("C")
        Tables(strTableName).DataTable.DataCols("支出").SetFormat("C")
        Tables(strTableName).ResumeRedraw()

        '本月合计
        t = e.Form.Controls("Tbl_BaseCount").Table
        g = t.Grid
        g.BackColor = Color.White '设置整个表格颜色
        g.Styles.EmptyArea.BackColor = Color.White '设置表格主题区颜色
        t = e.Form.Controls("Tbl_Count").Table
        g = t.Grid
        g.BackColor = Color.White '设置整个表格颜色
        g.Styles.EmptyArea.BackColor = Color.White '设置表格主题区颜色

    End Sub

    ''' <summary>
    ''' Runs the filter button and then the statistics button, in that order, with the form's redraw
    ''' stopped so it repaints once after both.
    ''' </summary>
    Public Sub AGrQluLq5pYp2S1KQ(ByVal e As Foxtable.ControlEventArgs)

        Dim btnSearch As Foxtable.WinForm.Button = e.Form.Controls("Btn_数据筛选")
        Dim btnCount As Foxtable.WinForm.Button = e.Form.Controls("Btn_数据统计")

        e.Form.StopRedraw()
        btnSearch.PerformClick()
        btnCount.PerformClick()
        e.Form.ResumeRedraw()

    End Sub

    Public Sub AjqQe2aUt0ugZdXNj(ByVal e As Foxtable.ControlEventArgs)

        ' The account names come sorted by _SortKey; "全部" is then inserted at index 0 so it is the
        ' first choice.
        e.Sender.ComboList = DataTables("账户名称").SQLGetComboListString("账户名称", "", "_SortKey")
        e.Sender.Items.Insert(0, "全部")
    End Sub

    Public Sub ASd2wJGGJIWoD3Cy0(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Load handler of the 货币类型 form: makes sure every currency row is loaded, applies the column
    ''' widths saved in 表列宽设置, and leaves all inputs locked in a read-only view.
    ''' </summary>
    Public Sub AcfFO3eSzmsN7LU3y(ByVal e As Foxtable.FormEventArgs)

        Dim sqlCmd As Foxtable.SQLCommand
        Dim dt As Foxtable.DataTable
        Dim sColHeaderWidth, strTableName As String
        Dim txtCreateTime, txtUpdateTime As Foxtable.WinForm.TextBox
        Dim rColumn As Foxtable.DataRow

        e.Form.Controls("SplitWin1").SplitterDistance = 60 '搜索布局边距

        '表格预处理
        strTableName = "货币类型"
        Tables(strTableName).DataTable.SysStyles("EmptyArea").BackColor = Color.Transparent '表主体区颜色
        ' A non-empty load filter means only some rows are in memory, so it is cleared and the
        ' table reloaded; with no filter the load is skipped.
        If DataTables(strTableName).LoadFilter > "" Then
            DataTables(strTableName).LoadFilter = "" '加载所有
            DataTables(strTableName).Load(True)
        End If

        '设置表头
        sqlCmd = New Foxtable.SQLCommand
        ' The connection name comes from the global Vars, the same entry the 备忘录 tree query uses.
        sqlCmd.ConnectionName = Vars("AppDBConnectName")
        sqlCmd.CommandText = "Select * from {表列宽设置} Where [表名称]='货币类型' Order By [_SortKey]"
        dt = sqlCmd.ExecuteReader(False)
        sColHeaderWidth = ""
        ' Builds name|width pairs from the visible rows only. For example, A 80 shown, B 100
        ' hidden and C 60 shown give "A|80|C|60|", and the trim below drops the trailing bar. With
        ' no visible rows the string stays empty.
        For Each rColumn In dt.DataRows
            If rColumn("显隐") = True Then
                sColHeaderWidth = sColHeaderWidth & rColumn("列名") & "|" & rColumn("宽度") & "|"
            End If
        Next
        sColHeaderWidth = sColHeaderWidth.Trim("|"c)

        Tables(strTableName).SetColVisibleWidth(sColHeaderWidth)
        Tables(strTableName).ExtendLastCol = True

        e.Form.Controls("Tbl_货币类型").Select()

        ' The inputs start disabled, so the form opens in view mode.
        e.Form.Controls("Txt_货币名称").Enabled = False
        e.Form.Controls("Txt_货币代码").Enabled = False
        e.Form.Controls("Txt_汇率").Enabled = False
        e.Form.Controls("Txt_创建时间").Enabled = False
        e.Form.Controls("Txt_更新时间").Enabled = False

        txtCreateTime = e.Form.Controls("Txt_创建时间")
        txtUpdateTime = e.Form.Controls("Txt_更新时间")
        '设置只读模式下控件显示方式
        txtCreateTime.FormatString = "yyyy年MM月dd日 HH:mm:ss" '设置文本框时间格式
        txtUpdateTime.FormatString = "yyyy年MM月dd日 HH:mm:ss" '设置文本框时间格式
        '表格属性
        Tables(strTableName).DataTable.DataCols("创建时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")
        Tables(strTableName).DataTable.DataCols("更新时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")

    End Sub

    ''' <summary>
    ''' Moves the selected tree node one place up among its siblings and writes the new order back
    ''' to 表列宽设置. Each node's Index is stored in 节点索引 on the rows whose 表名称 equals that node's text.
    ''' </summary>
    Public Sub AtHRkQizEgY60HpHn(ByVal e As Foxtable.ControlEventArgs)

        Dim treeView As Foxtable.WinForm.TreeView = e.Form.Controls("Trv_列宽设置目录表")
        Dim n As Foxtable.WinForm.TreeNode = treeView.SelectedNode
        Dim nParent As Foxtable.WinForm.TreeNode = If(n Is Nothing, Nothing, n.ParentNode)

        ' Nothing happens for no selection, a top-level node or a node that is already first; the
        ' parent is needed below to renumber the nodes.
        If Not n Is Nothing AndAlso Not nParent Is Nothing AndAlso n.Level > 0 AndAlso n.Index > 0 Then
            n.MoveUp() '向上移动节点
        Else
            Exit Sub
        End If

        For Each node As Foxtable.WinForm.TreeNode In nParent.AllNodes
            ' Single quotes in the node text are doubled so the filter string stays valid. For
            ' siblings X, Y and Z with Y moved up, the order becomes Y, X, Z, and Y, X and Z get
            ' 0, 1 and 2.
            DataTables("表列宽设置").SQLReplaceFor("节点索引", node.Index, "[表名称] = '" & node.Text.Replace("'", "''") & "'", False)
        Next

    End Sub

    Public Sub A5CAXLXbIs9Q27AOa(ByVal e As Foxtable.ControlEventArgs)

        ' Fills the combo with currency names sorted by _SortKey.
        e.Sender.ComboList = DataTables("货币类型").SQLGetComboListString("货币名称", "", "_SortKey")
    End Sub

    Public Sub Ah38TTuVxAUUgB7Mg(ByVal e As Foxtable.ControlEventArgs)

    End Sub

    ''' <summary>
    ''' When a list row is chosen, the 收入支出类型 grid moves to the data row kept in that list row's
    ''' Tag. It reads the list's Current row rather than the event's.
    ''' </summary>
    Public Sub AFZfHviLdgKySqx7X(ByVal e As Foxtable.ListViewRowEventArgs)

        Dim p As Integer '表记录索引
        Dim r As Foxtable.DataRow '数据行
        Dim strTableName As String
        Dim lstView As Foxtable.WinForm.ListView
        Dim rview As Foxtable.WinForm.ListViewRow

        lstView = e.Form.Controls("LstView_收入支出类型")
        rview = lstView.Current
        If rview Is Nothing Then Return
        strTableName = "收入支出类型"
        r = rview.Tag
        ' A negative result means the row is not in the table view, and the grid position is then
        ' left unchanged.
        p = Tables(strTableName).FindRow(r)                '获取表格位置
        If p >= 0 Then
            Tables(strTableName).Position = p              '设置表格位置
        End If
    End Sub

    Public Sub AexdV9ANX2MdjgZxR(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()
    End Sub

    Public Sub A58dLArcYTSJiuLZy(ByVal e As Foxtable.ControlKeyEventArgs)

        ' Down arrow opens the combo's list and selects the first item; an empty list is only
        ' opened.
        If e.KeyCode = Keys.Down Then '下箭头
            e.Sender.OpenDropDown()
            If e.Sender.Items.Count > 0 Then
                e.Sender.SelectedIndex = 0
            End If
        End If
    End Sub

    Public Sub AWDbrz7B2OmZfIHk7(ByVal e As Foxtable.ControlEventArgs)

        ' Opens 数据源管理窗口.
        Forms("数据源管理窗口").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub

    ''' <summary>
    ''' Load handler of a second ledger form. It does the same month range and 流水账 formatting as the
    ''' first, with two splitters at 363 and no total grids.
    ''' </summary>
    Public Sub AwQR94VmesgUgKSEb(ByVal e As Foxtable.FormEventArgs)

        Dim dtBegin, dtEnd As Foxtable.WinForm.DateTimePicker
        Dim d As Date
        Dim strTableName As String

        e.Form.Controls("SplitWin1").SplitterDistance = 60 '搜索布局边距
        e.Form.Controls("SplitWin3").SplitterDistance = 363 '搜索布局边距
        dtBegin = e.Form.Controls("DatePk_开始日期")
        dtEnd = e.Form.Controls("DatePk_结束日期")
        d = Date.Today
        dtBegin.Value = New Date(d.Year, d.Month, 1)
        dtEnd.Value = New Date(d.Year, d.Month, Date.DaysInMonth(d.Year, d.Month))

        '表格属性
        strTableName = "流水账"
        Tables(strTableName).AllowEdit = False
        Tables(strTableName).StopRedraw()
        Tables(strTableName).DataTable.SysStyles("EmptyArea").BackColor = Color.Transparent '表主体区颜色
        Tables(strTableName).DataTable.DataCols("发生日期").SetFormat("yyyy年MM月dd日")
        Tables(strTableName).DataTable.DataCols("记账时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")
        Tables(strTableName).DataTable.DataCols("更新时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")
        Tables(strTableName).DataTable.DataCols("收入").SetFormat("C")
        Tables(strTableName).DataTable.DataCols("支出").SetFormat("C")
        Tables(strTableName).ResumeRedraw()

    End Sub

    ''' <summary>
    ''' Fills an expanding tree node with its 备忘录 children from the database, replacing whatever it
    ''' held. Children with 节点类型 "0" get an empty child so they can be expanded, and this handler
    ''' then loads them in turn.
    ''' </summary>
    Public Sub AghBR2ySHtFNb3e1D(ByVal e As Foxtable.TreeViewEventArgs)

        Dim sqlCmd As Foxtable.SQLCommand
        Dim dt As Foxtable.DataTable
        Dim n As Foxtable.WinForm.TreeNode
        Dim r As Foxtable.DataRow
        Dim strSQL As String

        ' Children are matched on the expanded node's Name, which is the 节点编号 given to every node
        ' added below. The name goes into the SQL unquoted, and rows are ordered by 节点类型, then
        ' 节点索引, then _Identify.
        strSQL = "Select " & " [节点编号], [节点名称] ,[节点类型] From {备忘录} Where [父节点编号] = " & e.Node.Name & " Order By [节点类型],[节点索引],[_Identify]"
        sqlCmd = New Foxtable.SQLCommand
        sqlCmd.ConnectionName = Vars("AppDBConnectName")
        sqlCmd.CommandText = strSQL
        dt = sqlCmd.ExecuteReader(False)
        ' With no result the node keeps its current children.
        If dt Is Nothing Then Return
        e.Sender.StopRedraw()
        ' Clearing first removes the empty child that made the node expandable, so nothing is
        ' listed twice.
        e.Node.Nodes.Clear()
        For Each r In dt.DataRows
            If r("节点类型") = "0" Then
                n = e.Node.Nodes.Add(r("节点编号"), r("节点名称"), "MemoFolderClose_16.ico")
                n.Nodes.Add("")
            Else
                n = e.Node.Nodes.Add(r("节点编号"), r("节点名称"), "MemoClose_16.ico")
            End If
        Next
        e.Sender.ResumeRedraw()
    End Sub
End Module

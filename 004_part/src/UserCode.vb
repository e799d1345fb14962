Option Compare Text

Imports Foxtable

Partial Public Module UserCode

#Region "<窗体管理>"

  '-----------------------------------------------
  'D4aRHzMCbe 窗体打开时
  'RZokRKWCf5 窗体销毁时
  '-----------------------------------------------

#Region "D4aRHzMCbe 窗体打开时"
    Public Sub AOQzJUjA0PMCLnzZ1(e as Foxtable.FormEventArgs)
'''<summary>
'''窗体打开时
'''</summary>
'''<remarks>
'''FileName: D4aRHzMCbe窗体打开时
'''FunctionID: D4aRHzMCbe
'''EventName: 窗体打开时 
'''Arguments: Form 当前窗体, ReturnValue Boolean
'''</remarks>


'调整几个分隔条的高度
e.Form.Controls("SplitWin1").SplitterDistance = 60

e.Form.Controls("SplitWin3").SplitterDistance = 342
e.Form.Controls("SplitWin4").SplitterDistance = 342
e.Form.Controls("SplitWin5").SplitterDistance = 342
e.Form.Controls("SplitWin6").SplitterDistance = 342
e.Form.Controls("SplitWin7").SplitterDistance = 342

e.Form.Controls("SplitWin10").SplitterDistance = 500
e.Form.Controls("SplitWin11").SplitterDistance = 400
e.Form.Controls("SplitWin12").SplitterDistance = 400
e.Form.Controls("SplitWin13").SplitterDistance = 400

Dim Comb_Year As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_年份")
Dim Date_Today As Date
Comb_Year.Items.Clear()
Date_Today = Date.Today
Dim Year_Now As Integer = Date_Today.Year

Dim I As Integer
' If the current year is Y, the list holds Y-5 through Y+3, nine entries.
For I = Year_Now - 5 To Year_Now + 3
    Comb_Year.Items.Add(CStr(I))
Next
' Set after the list is filled, so the current year is one of the choices.
Comb_Year.Value = Year_Now
 
Dim T As Foxtable.Table
Dim g As C1.Win.C1FlexGrid.C1FlexGrid

T = e.Form.Controls("Tbl_年基本汇总").Table
g = T.Grid
g.BackColor = Color.White
g.Styles.EmptyArea.BackColor = Color.White

T = e.Form.Controls("Tbl_年汇总").Table
g = T.Grid
g.BackColor = Color.White
g.Styles.EmptyArea.BackColor = Color.White

T = e.Form.Controls("Tbl_Count").Table
g = T.Grid
g.BackColor = Color.White
g.Styles.EmptyArea.BackColor = Color.White

T = e.Form.Controls("Tbl_CountBaseType").Table
g = T.Grid
g.BackColor = Color.White
g.Styles.EmptyArea.BackColor = Color.White

T = e.Form.Controls("Tbl_CountType").Table
g = T.Grid
g.BackColor = Color.White
g.Styles.EmptyArea.BackColor = Color.White

  End Sub
#End Region

#Region "RZokRKWCf5 窗体销毁时"
    Public Sub A86daaH6k9FsNZp9L(e as Foxtable.FormEventArgs)
'''<summary>
'''窗体销毁时
'''</summary>
'''<remarks>
'''FileName: RZokRKWCf5窗体销毁时
'''FunctionID: RZokRKWCf5
'''EventName: 窗体销毁时 
'''Arguments: Form 当前窗体
'''</remarks>

      e.Form.Controls("SplitWin1").SplitterDistance = 60

    OO_00oOO.Tables("往来关系").DataTable.SysStyles("EmptyArea").BackColor = Color.Transparent
    ' Reloads only when a load filter is active, so the table ends up holding all rows again.
    If OO_00oOO.DataTables("往来关系").LoadFilter > "" Then
      OO_00oOO.DataTables("往来关系").LoadFilter = ""
      OO_00oOO.DataTables("往来关系").Load(True, Nothing)
    End If

    Dim cmd As New Foxtable.SQLCommand
    cmd.ConnectionName = OO_00oOO.Vars.Var("AppDBConnectName")
    ' Rows come back in _SortKey order, which fixes the column order in the string built below.
    cmd.CommandText = "Select * from {表列宽设置} Where [表名称]='往来关系' Order By [_SortKey]"
    Dim dt As Foxtable.DataTable = cmd.ExecuteReader(False)

    Dim r As Foxtable.DataRow
    Dim str As String = ""
    For Each r In dt.DataRows
      ' Columns whose 显隐 is false are left out, so they are not shown.
      If r("显隐") = True Then
        str = str & r("列名") & "|" & r("宽度") & "|"
      End If
    Next
    ' Removes the trailing separator. For visible columns A at width 80 and B at width 120,
    ' "A|80|B|120|" becomes "A|80|B|120".
    str = str.Trim("|"c)
    OO_00oOO.Tables("往来关系").SetColVisibleWidth(str)
    OO_00oOO.Tables("往来关系").ExtendLastCol = True

    ' Restores view mode: the detail fields are read-only and the grid is enabled again.
    e.Form.Controls("Txt_关系名").Enabled = False
    e.Form.Controls("Comb_关系").Enabled = False
    e.Form.Controls("Txt_手机").Enabled = False
    e.Form.Controls("Txt_电话").Enabled = False
    e.Form.Controls("Txt_传真").Enabled = False
    e.Form.Controls("Txt_邮件").Enabled = False
    e.Form.Controls("Txt_地址").Enabled = False
    e.Form.Controls("Txt_创建时间").Enabled = False
    e.Form.Controls("Txt_更新时间").Enabled = False

    Dim _创建时间 As Foxtable.WinForm.TextBox = e.Form.Controls("Txt_创建时间")
    Dim _更新时间 As Foxtable.WinForm.TextBox = e.Form.Controls("Txt_更新时间")
    ' The text boxes and the table columns use the same format, so a time looks the same in both
    ' places.
    _创建时间.FormatString = "yyyy年MM月dd日 HH:mm:ss"
    _更新时间.FormatString = "yyyy年MM月dd日 HH:mm:ss"
    OO_00oOO.Tables("往来关系").DataTable.DataCols("创建时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")
    OO_00oOO.Tables("往来关系").DataTable.DataCols("更新时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")

    e.Form.Controls("Tbl_往来关系").Enabled = True
    e.Form.Controls("Tbl_往来关系").Select()


  End Sub
#End Region

#Region "AnQQjdNB4YZ18KIZq 取消"
  Public Sub AnQQjdNB4YZ18KIZq(e as Foxtable.ControlEventArgs)
'''<summary>
'''控件的Click事件
'''</summary>
'''<param name="e">包含控件,当前数据行等对象</param>
'''<remarks>
'''FileName: DOM_EVENT_CLICK取消
'''FunctionID: AnQQjdNB4YZ18KIZq
'''Module: button1
'''Event: Click
'''Arguments: Form 当前窗体, Sender 事件源
'''</remarks>
    Dim 基表 As String = "货币类型"
    ' Discards the table's pending changes, including a row started by the add handler.
    OO_00oOO.DataTables(基表).RejectChanges()
    e.Form.Controls("Btn_增加").Visible = True
    e.Form.Controls("Btn_修改").Visible = True
    e.Form.Controls("Btn_删除").Visible = True
    e.Form.Controls("Btn_确定").Visible = False
    e.Form.Controls("Btn_取消").Visible = False

    e.Form.Controls("Txt_货币名称").Enabled = False
    e.Form.Controls("Txt_货币代码").Enabled = False
    e.Form.Controls("Txt_汇率").Enabled = False

    e.Form.Controls("Txt_创建时间").Enabled = False
    e.Form.Controls("Txt_更新时间").Enabled = False

    ' Editing is turned off again, matching the add handler, which turns it on.
    OO_00oOO.Tables(基表).AllowEdit = False

    e.Form.Controls("Tbl_货币类型").Enabled = True
    e.Form.Controls("Tbl_货币类型").Select()


  End Sub
#End Region

#Region "AaEoOO7CMNKUCZsSV 增加"
    Public Sub AaEoOO7CMNKUCZsSV(e as Foxtable.ControlEventArgs)
'''<summary>
'''控件的Click事件
'''</summary>
'''<param name="e">包含控件,当前数据行等对象</param>
'''<remarks>
'''FileName: DOM_EVENT_CLICK增加
'''FunctionID: AaEoOO7CMNKUCZsSV
'''Module: button1
'''Event: Click
'''Arguments: Form 当前窗体, Sender 事件源
'''</remarks>
    Dim 基表 As String = "货币类型"
    OO_00oOO.Tables(基表).AllowEdit = True
        ' Must stay paired with ResumeRedraw at the end of this handler. Any exit added between
        ' the two has to resume redraw as well.
        OO_00oOO.Tables(基表).StopRedraw()

    ' The grid stays disabled while the new row is being filled in. Cancel enables it again.
    e.Form.Controls("Tbl_货币类型").Enabled = False
    Dim r As Foxtable.Row
    r = OO_00oOO.Tables(基表).AddNew()
    ' Only the creation time is stamped here. The update-time box is cleared below.
    r("创建时间") = Date.Now
    e.Form.Controls("Btn_增加").Visible = False
    e.Form.Controls("Btn_修改").Visible = False
    e.Form.Controls("Btn_删除").Visible = False
    e.Form.Controls("Btn_确定").Visible = True
    e.Form.Controls("Btn_取消").Visible = True

    e.Form.Controls("Txt_货币名称").Enabled = True
    e.Form.Controls("Txt_货币代码").Enabled = True
    e.Form.Controls("Txt_汇率").Enabled = True

    e.Form.Controls("Txt_货币名称").Text = ""
    e.Form.Controls("Txt_货币代码").Text = ""
    e.Form.Controls("Txt_汇率").Text = ""
    e.Form.Controls("Txt_更新时间").Text = ""

    e.Form.Controls("Txt_货币名称").Select()
    ' Edit-mode flag: this handler sets 1 and the family-member handler sets 2.
    OO_00oOO.Vars.Var("g_EditFlag") = 1
        OO_00oOO.Tables(基表).ResumeRedraw()

  End Sub
#End Region

#Region "ALJo9iWle1TIONXZK DOM_EVENT_CLICK下移动"
    Public Sub ALJo9iWle1TIONXZK(e as Foxtable.ControlEventArgs)
'''<summary>
'''控件的Click事件
'''</summary>
'''<param name="e">包含控件,当前数据行等对象</param>
'''<remarks>
'''FileName: DOM_EVENT_CLICK下移动
'''FunctionID: ALJo9iWle1TIONXZK
'''Module: button1
'''Event: Click
'''Arguments: Form 当前窗体, Sender 事件源
'''</remarks>
    Dim tvList As Foxtable.WinForm.TreeView
    tvList = e.Form.Controls("Trv_列宽设置目录表")
    Dim selectedNode As Foxtable.WinForm.TreeNode, parentNode As Foxtable.WinForm.TreeNode
    selectedNode = tvList.SelectedNode()
    If selectedNode IsNot Nothing Then parentNode = selectedNode.ParentNode
    ' Only child nodes can move: root-level nodes and the last child are refused, and nothing is
    ' written to the database in that case.
    If selectedNode IsNot Nothing AndAlso parentNode IsNot Nothing AndAlso selectedNode.Level > 0 AndAlso selectedNode.Index < (parentNode.Nodes.Count - 1) Then
      selectedNode.MoveDown()
    Else
      Exit Sub
    End If
    Dim n As Foxtable.WinForm.TreeNode
    Dim sCodes As String
    ' After the move, every node under the parent has its stored 节点索引 rewritten to its current
    ' position, so the saved order matches the tree. Rows are matched by the node's text against
    ' 表名称.
    For Each n In parentNode.AllNodes
      ' Doubling single quotes keeps a table name containing an apostrophe from breaking the
      ' condition string.
      sCodes = "[表名称] = '" & n.Text.Replace("'", "''") & "'"
      OO_00oOO.DataTables("表列宽设置").SQLReplaceFor("节点索引", n.Index, sCodes, False)
    Next

  End Sub
#End Region

#Region "AWnJrGkNP45eP87jy 保存"
    Public Sub AWnJrGkNP45eP87jy(e as Foxtable.ControlEventArgs)
'''<summary>
'''控件的Click事件
'''</summary>
'''<param name="e">包含控件,当前数据行等对象</param>
'''<remarks>
'''FileName: DOM_EVENT_CLICK保存
'''FunctionID: AWnJrGkNP45eP87jy
'''Module: button1
'''Event: Click
'''Arguments: Form 当前窗体, Sender 事件源
'''</remarks>
    e.Form.Controls("保存").Enabled = True
    e.Form.Controls("取消").Enabled = True
    e.Form.Controls("备忘录保存").Enabled = True
    e.Form.Controls("备忘录取消").Enabled = True
    e.Form.Controls("附加信息保存").Enabled = True
    e.Form.Controls("附件信息取消").Enabled = True

  End Sub
#End Region

#Region "AAaB4qP1fHMkK5XtM 通讯录向上移动"
    Public Sub AAaB4qP1fHMkK5XtM(e as Foxtable.ControlEventArgs)
'''<summary>
'''控件的Click事件
'''</summary>
'''<param name="e">包含控件,当前数据行等对象</param>
'''<remarks>
'''FileName: 通讯录向上移动
'''FunctionID: AAaB4qP1fHMkK5XtM
'''Module: button1
'''Event: Click
'''Arguments: Form 当前窗体, Sender 事件源
'''</remarks>
      Dim tvList As Foxtable.WinForm.TreeView
        Dim selectedNode As Foxtable.WinForm.TreeNode, parentNode As Foxtable.WinForm.TreeNode
        tvList = OO_00oOO.Forms("系统导航窗口").Controls("通讯录树")
        selectedNode = tvList.SelectedNode()
        If selectedNode IsNot Nothing Then parentNode = selectedNode.ParentNode
        ' The first child of a parent cannot move up; when the move is refused the handler exits
        ' before any index is saved.
        If selectedNode IsNot Nothing AndAlso parentNode IsNot Nothing AndAlso selectedNode.Level > 0 AndAlso selectedNode.Index > 0 Then
            selectedNode.MoveUp()
        Else
            Exit Sub
        End If
        tvList.Select()

        Dim n As Foxtable.WinForm.TreeNode
        Dim dr As Foxtable.DataRow
        Dim Filter As String
        If parentNode IsNot Nothing Then
            For Each n In parentNode.AllNodes
                ' Nodes with an empty Name are skipped. A non-empty Name must be numeric, because
                ' CInt raises an exception on other text.
                If n.Name > "" Then
                    Filter = "[节点编号] = " & CInt(n.Name)
                    ' A node with no matching row is reported and logged, and the loop goes on
                    ' with the remaining nodes.
                    dr = OO_00oOO.DataTables("通讯录").Find(Filter, "", 0)
                    If dr IsNot Nothing Then
                        dr("节点索引") = n.Index
                    Else
                        MessageBox.Show("没有找到" & Filter)
                        OO_00oOO.Functions.Execute("运行时_写日志", 1, "通讯录向上移动", "没有找到" & Filter)
                    End If
                End If
            Next n
        End If

        ' Saved once after all indexes are set, including when some nodes had no matching row.
        OO_00oOO.DataTables("通讯录").Save()

  End Sub
#End Region

#Region "AMk5hcBsfE6vXUyL8 DOM_EVENT_CLICK导入保存"
    Public Sub AMk5hcBsfE6vXUyL8(e as Foxtable.ControlEventArgs)
'''<summary>
'''控件的Click事件
'''</summary>
'''<param name="e">包含控件,当前数据行等对象</param>
'''<remarks>
'''FileName: DOM_EVENT_CLICK导入保存
'''FunctionID: AMk5hcBsfE6vXUyL8
'''Module: button1
'''Event: Click
'''Arguments: Form 当前窗体, Sender 事件源
'''</remarks>
Dim TblImport As Foxtable.Table = e.Form.Controls("TblImport").Table
        Dim sFile As String, sType As String
        sFile = e.Form.Controls("Txt_导入文件").Value
        sType = e.Form.Controls("Comb_表单").Value
        ' Both a file and a form type are required. Otherwise no row is added.
        If sFile = "" OrElse sType = "" Then
            Exit Sub
        End If
        TblImport.AddNew()
    End Sub
#End Region

#Region "AeurEM2nGLrDbmFBA 新建"
    Public Sub AeurEM2nGLrDbmFBA(e as Foxtable.ControlEventArgs)
'''<summary>
'''控件的Click事件
'''</summary>
'''<param name="e">包含控件,当前数据行等对象</param>
'''<remarks>
'''FileName: 新建
'''FunctionID: AeurEM2nGLrDbmFBA
'''Module: button1
'''Event: Click
'''Arguments: Form 当前窗体, Sender 事件源
'''</remarks>
    Dim 基表 As String = "家庭成员"

    Dim r As Foxtable.Row
    r = OO_00oOO.Tables(基表).Current
    ' Without a current row, nothing is switched into edit mode.
    If r Is Nothing Then Return
    OO_00oOO.Tables(基表).AllowEdit = True

    e.Form.Controls("Tbl_家庭成员").Enabled = False
    e.Form.Controls("Txt_家庭成员").Enabled = True
    e.Form.Controls("Txt_备注").Enabled = True
    e.Form.Controls("Comb_性别").Enabled = True
    e.Form.Controls("DatePk_生日").Enabled = True

    e.Form.Controls("Btn_确定").Visible = True
    e.Form.Controls("Btn_取消").Visible = True
    e.Form.Controls("Btn_增加").Visible = False
    e.Form.Controls("Btn_删除").Visible = False
    e.Form.Controls("Btn_修改").Visible = False

    OO_00oOO.Vars.Var("g_EditFlag") = 2
    e.Form.Controls("Txt_家庭成员").Select()

  End Sub
#End Region

#Region "AR92sZBqhOfv3tEAt 关闭窗口"
    Public Sub AR92sZBqhOfv3tEAt(e as Foxtable.ControlEventArgs)
'''<summary>
'''控件的Click事件
'''</summary>
'''<param name="e">包含控件,当前数据行等对象</param>
'''<remarks>
'''FileName: 关闭窗口
'''FunctionID: AR92sZBqhOfv3tEAt
'''Module: button1
'''Event: Click
'''Arguments: Form 当前窗体, Sender 事件源
'''</remarks>
    e.Form.Close()
  End Sub
#End Region

#Region "AN8vQd2WzKfT5hLxR 导航按钮"
    Public Sub AN8vQd2WzKfT5hLxR(e as Foxtable.ControlEventArgs)
'''<summary>
'''控件的Click事件
'''</summary>
'''<param name="e">包含控件,当前数据行等对象</param>
'''<remarks>
'''FileName: 导航按钮
'''FunctionID: AN8vQd2WzKfT5hLxR
'''Module: button1
'''Event: Click
'''Arguments: Form 当前窗体, Sender 事件源
'''</remarks>
    ' Shared by the navigation buttons: Btn_收入管理 opens the form 收入管理, and so on.
    OO_00oOO.Forms(e.Sender.Name.Substring(4)).Open(Int32.MaxValue, Int32.MaxValue)
  End Sub
#End Region

#End Region


End Module

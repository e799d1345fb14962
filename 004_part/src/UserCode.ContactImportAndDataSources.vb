' Event handlers for Foxtable forms: they switch editors between browse and edit layouts, print
' charts, add grand totals to statistic tables, reorder column-setting rows, export data-source
' settings to Excel, import contacts from a workbook and fill company fields. Handlers share state
' through OO_00oOO.Vars entries such as "g_EditFlag" and "AppDBConnectName", and through named
' tables. The import steps depend on order: the path in Txt_导入文件 must be set before sheet names
' are listed, and picking a sheet builds the field-mapping rows. Option Compare Text makes = and >
' string comparisons here case-insensitive, but String.Contains stays ordinal.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Cancels an edit and restores the browse layout: unsaved edits are dropped, inputs are
    ''' locked, the confirm and cancel buttons are hidden, and the add, delete and modify buttons
    ''' and the list are shown again.
    ''' </summary>
    Sub A4cC7sZzRrMTm9d7c(ByVal e As Foxtable.ControlEventArgs)
        Dim TblName As String = "收入支出类型"
        ' RejectChanges runs before AllowEdit is cleared, so any row added or changed while
        ' editing is thrown away, not left pending.
        OO_00oOO.DataTables(TblName).RejectChanges()
        OO_00oOO.Tables(TblName).AllowEdit = False
        e.Form.Controls("Txt_收入支出类型").Enabled = False '输入框不可编辑
        e.Form.Controls("Comb_基本收支类型").Enabled = False ' 下拉框不可编辑
        e.Form.Controls("Txt_备注").Enabled = False '输入框不可编辑
        e.Form.Controls("Btn_确定").Visible = False ' 确定不可见
        e.Form.Controls("Btn_取消").Visible = False ' 取消不可见
        e.Form.Controls("Btn_增加").Visible = True ' 增加可见
        e.Form.Controls("Btn_删除").Visible = True ' 删除可见
        e.Form.Controls("Btn_修改").Visible = True ' 修改可见
        e.Form.Controls("LstView_收入支出类型").Enabled = True ' 置true
    End Sub

    Sub AaKhmKYBpDzj1WfkK(ByVal e As Foxtable.ControlEventArgs)
        Dim ChartType As Foxtable.WinForm.Chart = e.Form.Controls("ChartType")
        ChartType.Print(False, True)
    End Sub

    Sub AqQl1BPcUhZe633En(ByVal e As Foxtable.ControlEventArgs)
        Dim ChartBaseCount As Foxtable.WinForm.Chart = e.Form.Controls("ChartBaseCount")
        ChartBaseCount.Print(False, True)
    End Sub

    Sub AS0eaA7mz0fwJ6aXh(ByVal e As Foxtable.ControlEventArgs)
        Dim TmpBtn As Foxtable.WinForm.Button = e.Form.Controls("Btn_保存")
        ' Triggers Btn_保存's own click handler, so this path runs exactly the same save logic as
        ' the button.
        TmpBtn.PerformClick()
    End Sub

    Sub ArM4ZqeAqYNAgb3Z5(ByVal e As Foxtable.ControlEventArgs)
        ' Reloads every table with a filter that keeps only rows whose [_Identify] is null,
        ' replacing whatever rows each table held before.
        For Each OtherTable As Foxtable.Table In OO_00oOO.Tables
            OO_00oOO.DataTables(OtherTable.Name).LoadFilter = "[_Identify] Is Null"
            OO_00oOO.DataTables(OtherTable.Name).Load()
        Next
    End Sub

    Sub AnYEhogeR46dJG8xY(ByVal e As Foxtable.ControlEventArgs)
        Dim group As SubtotalGroup
        '历史收支统计分析_Tbl_BaseCount
        Dim TmpTable As Table = OO_00oOO.Tables("历史收支统计分析_Tbl_BaseCount")
        ' Groups are cleared first, so running this again does not stack a second total row.
        ' GroupOn "*" yields one grand-total row, captioned 总计, that sums 金额 over all rows.
        TmpTable.SubtotalGroups.Clear()
        TmpTable.GroupAboveData = False
        TmpTable.TreeVisible = False '显示树状节点控制
        TmpTable.SpillNode = True '树状缩进
        group = New SubtotalGroup
        group.Aggregate = AggregateEnum.Sum
        group.GroupOn = "*"
        group.TotalOn = "金额"
        group.Caption = "总计"
        TmpTable.SubtotalGroups.Add(group)
        ' 计算分组项
        TmpTable.Subtotal()

        '历史收支统计分析_Tbl_Count
        TmpTable = OO_00oOO.Tables("历史收支统计分析_Tbl_Count")
        TmpTable.SubtotalGroups.Clear()
        TmpTable.GroupAboveData = False
        TmpTable.TreeVisible = False '显示树状节点控制
        TmpTable.SpillNode = True '树状缩进
        group = New SubtotalGroup
        group.Aggregate = AggregateEnum.Sum
        group.GroupOn = "*"
        group.TotalOn = "金额"
        group.Caption = "总计"
        TmpTable.SubtotalGroups.Add(group)
        TmpTable.Subtotal()
    End Sub

    Sub Arm9Q8faDvAqiBC6K(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.Forms("关于我们窗口").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub

    Sub A78kAGK1KOu8aLuA4(ByVal e As Foxtable.ControlEventArgs)
        ' The flag is set before Open, so code in the opened window can read the edit mode when it
        ' runs.
        OO_00oOO.Vars.Var("g_EditFlag") = 1 ' 设置编辑状态 1. 编辑
        OO_00oOO.Forms("数据源编辑窗口").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub

    Sub ASRdPJN21GjVybOsT(ByVal e As Foxtable.ControlEventArgs)
        ' The prompt appears only when 词典 has pending changes. Yes saves them and No discards
        ' them, and either way the form then closes.
        If OO_00oOO.DataTables("词典").HasChanges Then
            If MessageBox.Show("数据尚未保存,是否要保存?", "请确认", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                OO_00oOO.DataTables("词典").Save()
            Else
                OO_00oOO.DataTables("词典").RejectChanges()
            End If
        End If

        e.Form.Close()
    End Sub

    Sub AJ14EqyXpMCC8QRWT(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.TableCaptionVisible = False
    End Sub

    Sub ACA1LPOfu7e7n2oV7(ByVal e As Foxtable.ControlEventArgs)
        ' Without this guard, Index - 1 would be -1 on the first row.
        If OO_00oOO.CurrentTable.Position = 0 Then Exit Sub '第一行不能再上移
        Dim CurRow = OO_00oOO.CurrentTable.Current
        ' Rows are not moved. Instead the four fields of the upper row are held in locals and the
        ' two rows trade values. Example: row 2 holds A and the current row 3 holds B; afterwards
        ' row 2 holds B and row 3 holds A. Columns other than these four stay where they were.
        Dim UpRow = OO_00oOO.CurrentTable.Rows(OO_00oOO.CurrentTable.Current.Index - 1)
        Dim colName As String = UpRow("列名")
        Dim caption As String = UpRow("列标题")
        Dim visible As Boolean = UpRow("显隐")
        Dim width As Integer = UpRow("宽度")
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''下行数据复制到上行
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        UpRow("列名") = CurRow("列名")
        UpRow("列标题") = CurRow("列标题")
        UpRow("显隐") = CurRow("显隐")
        UpRow("宽度") = CurRow("宽度")
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''上行数据复制到下行
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        CurRow("列名") = colName
        CurRow("列标题") = caption
        CurRow("显隐") = visible
        CurRow("宽度") = width
        ''''''&当前行上移'''''''
        OO_00oOO.CurrentTable.Position -= 1
        OO_00oOO.CurrentTable.DataTable.Save()
    End Sub

    Sub Ae8Tcr3otC12435LJ(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.ShowHelpWindow("通讯录使用说明\通讯录导入.htm")
    End Sub

    Sub A9yStPVY3ulm5X6zE(ByVal e As Foxtable.ControlEventArgs)
        ' An empty sheet selection ends the handler before the workbook is opened.
        If e.Sender.value = "" Then Exit Sub '减少不必要的判断
        Dim sourceTable As Foxtable.Table = OO_00oOO.Tables("通讯录")
        Dim tbl As Foxtable.Table = e.Form.Controls("TblImport").Table
        ' The workbook is opened from the path in Txt_导入文件 each time a sheet is chosen.
        Dim TmpBook As New Foxtable.XLS.Book(e.Form.Controls("Txt_导入文件").Value)
        'Book.Sheets[0].Name 工作表下标可一样用工作表名 Book.Sheets("Sheet1").Name
        Dim TmpSource As Foxtable.XLS.Sheet = TmpBook.Sheets(e.Sender.Value)
        Dim I As Integer
        Dim w As Foxtable.Col
        Dim TmpStr As String
        Dim TmpSource_Col As String
        Dim TmpDest_Col As String
        Dim TmpRow As Foxtable.Row
        Dim ImportRow As Foxtable.Row
        ' StopRedraw is paired with ResumeRedraw below, so the grid is not repainted for every
        ' added row.
        tbl.StopRedraw()
        tbl.DataTable.DataRows.Clear(True)
        ' Each column of the sheet becomes one mapping row, and the value in the sheet's first row
        ' is taken as that column's header.
        For I = 0 To TmpSource.Cols.Count - 1
            TmpRow = tbl.AddNew()
            TmpRow("来源字段") = TmpSource(0, I).Value
        Next
        ' Builds a pipe-delimited list of the 通讯录 columns, leaving out the five node columns.
        ' TmpStr starts as Nothing, which concatenates as empty, so columns 姓名 and 电话 give
        ' "|姓名|电话" and then "|姓名|电话|" after the next line.
        For Each w In sourceTable.Cols
            If w.Name = "节点编号" OrElse w.Name = "节点类型" OrElse w.Name = "父节点编号" OrElse w.Name = "节点名称拼音" OrElse w.Name = "节点索引" Then
                Continue For
            End If
            TmpStr = TmpStr & "|" & w.Name
        Next
        ' The closing pipe wraps every name in pipes, which the match below relies on.
        TmpStr = TmpStr & "|"
        tbl.Cols("接收字段").ComboList = TmpStr
        tbl.ResumeRedraw()
        ' Save runs before the auto-matching, so the 接收字段 values filled in below remain unsaved
        ' changes.
        tbl.DataTable.Save()
        For Each ImportRow In tbl.Rows
            TmpSource_Col = ImportRow("来源字段")
            ' A lookup for "|电|" cannot match inside "|电话|", so only whole names match. Contains
            ' is ordinal, so this match is case-sensitive despite Option Compare Text.
            TmpDest_Col = "|" & ImportRow("来源字段") & "|"
            If TmpStr.Contains(TmpDest_Col) Then '包括可自动识别的相同列
                ImportRow("接收字段") = TmpSource_Col
            End If
        Next
    End Sub

    Sub Aej2Z59nWfxdyjFBV(ByVal e As Foxtable.ControlEventArgs)
        ' Lists the workbook's sheet names in index order, giving the sheet-selection handler its
        ' choices. The list is cleared first so names from an earlier file do not remain.
        If e.Form.Controls("Txt_导入文件").Value > "" Then
            Dim TmpBook As New Foxtable.XLS.Book(e.Form.Controls("Txt_导入文件").Value)
            e.Sender.Items.Clear()
            For I As Integer = 0 To TmpBook.Sheets.Count - 1
                e.Sender.Items.Add(TmpBook.Sheets(I).Name)
            Next
        End If
    End Sub

    Sub A8JqK8N8qhf6wOB3M(ByVal e As Foxtable.ControlEventArgs)
        Dim com As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_单位")
        Dim TmpStr As String = CStr(com.SelectedValue)
        ' If(TmpStr, "") turns a missing selection into an empty name, and doubling quotes keeps
        ' the filter valid. For example O'Brien becomes '单位名='O''Brien''.
        Dim CompanyRow As DataRow = OO_00oOO.DataTables("公司信息").Find("单位名='" & If(TmpStr, "").Replace("'", "''") & "'", "")
        If CompanyRow IsNot Nothing Then
            Dim Col As Foxtable.DataCol
            ' Copies every 公司信息 column into the current row of the current table by name, so each
            ' of those column names must exist there.
            For Each Col In OO_00oOO.DataTables("公司信息").DataCols
                OO_00oOO.CurrentTable.Current(Col.Name) = CompanyRow(Col.Name)
            Next
        End If
    End Sub

    Sub A9joplmzU8cJGMYoj(ByVal e As Foxtable.ControlEventArgs)
        Dim TmpCombo As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_单位")
        Dim TmpName As String = "公司信息"
        ' 公司信息 is loaded only when it is not yet present. Otherwise the rows already held are used
        ' as they are.
        If Not OO_00oOO.DataTables.Contains(TmpName) Then
            OO_00oOO.DataTables.Load(TmpName)
            OO_00oOO.DataTables(TmpName).LoadFilter = ""
            OO_00oOO.DataTables(TmpName).ChangeConnection(OO_00oOO.Vars.Var("AppDBConnectName"))
        End If
        TmpCombo.Items.Clear()
        ' Items are cleared so that the list of 单位名 values from 公司信息 is the only source of
        ' choices.
        TmpCombo.ComboList = OO_00oOO.DataTables(TmpName).GetComboListString("单位名", "", "")
    End Sub

    Sub AGxHi3sRKKJreZYil(ByVal e As Foxtable.ControlEventArgs)
        Dim TmpTblName As String = "数据库信息表"
        With OO_00oOO.Tables(TmpTblName).PrintInfo
            .Title = "数据源设置信息"
            .SubTitle = "导出时间:" & Format(Now(), "yyyy年MM月dd日 HH:mm:ss")
            .PageFooter = "第[PageNo]页,共[PageCount]页"
            .PageFooterLine = True '附页脚标时,是否显示脚标上面的线
            .LandScape = True
            .PaperKind = System.Drawing.Printing.PaperKind.A4
            .FitIntoPage = True '是否打印到一页
        End With
        Dim dlg As New SaveFileDialog
        dlg.Filter = "Excel 97-2003文件(*.xls)|*.xls|Excel 2007文件(*.xlsx)|*.xlsx"
        If dlg.ShowDialog() = DialogResult.OK Then
            ' Every row is written, hidden ones included, with a row-number column and the cell
            ' styles.
            Dim f As New SaveExcelFlags
            f.RowNumber = True '是否包含序号列
            f.CellStyle = True '是否包含单元格字体、颜色、背景色等样式
            f.VisibleOnly = False '是否只输出可见行
            OO_00oOO.Tables(TmpTblName).SaveExcel(dlg.FileName, "数据源设置信息", f)
            ' The saved file is then opened in whatever program is associated with its extension.
            Dim p As New Process '打开Excel文件
            p.File = dlg.FileName
            p.Start()
        End If
    End Sub

    Sub ACGE5tEHdOlgajWe7(ByVal e As Foxtable.FormEventArgs)
        ' Reads the 通讯录 column settings from 表列宽设置 in _SortKey order. These rows have the same 列名,
        ' 显隐 and 宽度 fields that the move-up handler swaps.
        Dim cmd As New Foxtable.SQLCommand
        cmd.ConnectionName = OO_00oOO.Vars.Var("AppDBConnectName")
        cmd.CommandText = "Select * from {表列宽设置} Where [表名称]='通讯录' Order By [_SortKey]"
        Dim dt As DataTable = cmd.ExecuteReader
        ' 节点类型 is always listed first at width 25. Example: 姓名 visible at 80 and 电话 hidden give
        ' "节点类型|25|姓名|80|", which is trimmed to "节点类型|25|姓名|80".
        Dim ColWidth As String = "节点类型|25|"
        For Each r As DataRow In dt.DataRows
            If r("显隐") = True Then ColWidth &= r("列名") & "|" & r("宽度") & "|"
        Next
        ColWidth = ColWidth.Trim("|"c) '去掉两边的竖线
        OO_00oOO.Tables("通讯录").SetColVisibleWidth(ColWidth)
        OO_00oOO.Tables("通讯录").ExtendLastCol = True
        OO_00oOO.DataTables("通讯录").SysStyles("EmptyArea").BackColor = Color.White
        Dim CreateTimeTextbox As Foxtable.WinForm.TextBox = e.Form.Controls("Txt_创建日期")
        Dim UpdateTimeTextBox As Foxtable.WinForm.TextBox = e.Form.Controls("Txt_更新日期")
        CreateTimeTextbox.FormatString = "yyyy年MM月dd日 HH:mm:ss"
        UpdateTimeTextBox.FormatString = "yyyy年MM月dd日 HH:mm:ss"

        e.Form.Controls("Tab_通讯录页面").BaseControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        e.Form.Controls("Tbl_通讯录表").BaseControl.BorderStyle = System.Windows.Forms.BorderStyle.None

    End Sub
    Sub AwRXDeTizvW816TCk(ByVal e As Foxtable.ControlKeyEventArgs)
        ' Writes the control's value straight to its bound field on this key event, without
        ' waiting for the control to lose focus.
        e.Sender.WriteValue()
    End Sub
    Sub APCrEVwz1wr4sbniE(ByVal e As Foxtable.ControlEventArgs)
        ' Turns off the save and cancel buttons on all three tabs, the main information, the memo
        ' and the extra information.
        e.Form.Controls("保存").Enabled = False '主信息按钮保存
        e.Form.Controls("取消").Enabled = False ' 主信息按钮取消
        e.Form.Controls("备忘录保存").Enabled = False '备忘录保存
        e.Form.Controls("备忘录取消").Enabled = False ' 备忘录取消
        e.Form.Controls("附加信息保存").Enabled = False '附加信息保存
        e.Form.Controls("附件信息取消").Enabled = False ' 附加信息取消
    End Sub
    Sub AV9QqjLBCFRDdMJmK(ByVal e As Foxtable.ControlEventArgs)
        Dim TmpBtn As Foxtable.WinForm.Button = e.Form.Controls("保存")
        TmpBtn.PerformClick()
    End Sub

    ''' <summary>
    ''' Enters add mode for an account. The list is disabled so the selection cannot leave the new
    ''' row, the row is added, the inputs are cleared and enabled, and the buttons are swapped for
    ''' confirm and cancel.
    ''' </summary>
    Sub APRgurqFht7pJr9OR(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("LstViewAccount").Enabled = False ' 置false
        OO_00oOO.Tables("账户名称").AllowEdit = True '可编辑
        Dim tempRow As Foxtable.Row = OO_00oOO.Tables("账户名称").AddNew
        e.Form.Controls("Txt_初始金额").Enabled = True
        e.Form.Controls("Txt_当前金额").Enabled = True
        e.Form.Controls("Txt_账户名称").Enabled = True
        e.Form.Controls("Comb_基本账户").Enabled = True ' 置true
        e.Form.Controls("Comb_账户币种").Enabled = True ' 置true
        e.Form.Controls("Txt_备注").Enabled = True '输入框可编辑
        e.Form.Controls("Btn_确定").Visible = True ' 确定可见
        e.Form.Controls("Btn_取消").Visible = True ' 取消可见
        e.Form.Controls("Btn_增加").Visible = False  ' 增加不可见
        e.Form.Controls("Btn_删除").Visible = False  ' 删除不可见
        e.Form.Controls("Btn_修改").Visible = False  ' 修改不可见
        e.Form.Controls("Txt_账户名称").Value = ""
        e.Form.Controls("Comb_基本账户").Value = ""
        e.Form.Controls("Comb_账户币种").Value = ""
        e.Form.Controls("Txt_初始金额").Value = ""
        e.Form.Controls("Txt_当前金额").Value = ""
        e.Form.Controls("Txt_备注").Value = ""
        ' The creation time is stamped on the new row as it is added, not when it is confirmed.
        tempRow("创建时间") = Now '赋创建时间
        OO_00oOO.Vars.Var("g_EditFlag") = 1 ' 设置编辑状态 1. 编辑
        ' 设置焦点
        e.Form.Controls("Txt_账户名称").Select()
    End Sub

    Sub ApiznWlNwqT8rnA5y(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.Forms("创建新数据库窗口").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub

End Module

Imports Foxtable
Imports Xunit

''' <summary>The account, ledger, statistics, dictionary, data-source and developer windows, used as a user would.</summary>
Public Class FormsTests
    ''' <summary>
    ''' Each test gets a fresh instance and so a freshly opened project.
    ''' </summary>
    Public Sub New()
        OpenProject()
    End Sub

    ''' <summary>
    ''' Returning Object means the tests call PerformClick, ComboList, Value and other members
    ''' through VB late binding, with no cast to the control's type.
    ''' </summary>
    Private Shared Function Ctl(form As String, name As String) As Object
        Return Forms(form).Controls(name)
    End Function

    ''' <summary>Counts the clicks a button gets.</summary>
    Private Shared Function Clicks(form As String, name As String) As Func(Of Integer)
        ' Both lambdas capture the same local n. Every click after the handler is added is
        ' counted, including clicks that other buttons' code raises through PerformClick. The
        ' handler is never removed.
        Dim n = 0
        AddHandler CType(Ctl(form, name), Button).Click, Sub() n += 1
        Return Function() n
    End Function

    Private Shared Sub UseTable(name As String)
        ' Raises Enter on the table's grid, which the tests do before pressing buttons that act on
        ' a table, such as moving rows or deleting.
        Fire(Tables(name).Grid, "Enter")
    End Sub

    <Fact>
    Public Sub J34_accounts_are_listed_by_base_account_and_chosen_from_the_list()
        ' Two accounts are added under different 基本账户 values. The list groups rows by that column
        ' and shows the amount formatted with the current culture's currency format.
        AddRow("账户名称", "账户名称", "钱包", "基本账户", "现金", "当前金额", 1234.5)
        AddRow("账户名称", "账户名称", "工资卡", "基本账户", "银行存款", "当前金额", 10)
        Forms("账户管理").Open()
        Dim list As WinForm.ListView = Ctl("账户管理", "LstViewAccount")
        Assert.Equal(2, list.Rows.Count)
        Assert.Equal("钱包", list.Rows(0)("账户名称"))
        Assert.Equal(Format(1234.5, "C"), list.Rows(0)("当前金额"))
        Assert.Equal("现金", list.Rows(0).Group)
        ' There are four groups although only two are in use, which matches the four entries in
        ' the 基本账户 list checked below.
        Assert.Equal(4, list.Groups.Count)
        ' Selecting a list row moves the table's current row to the same account.
        list.Rows(1).Selected = True
        Assert.Equal("工资卡", Tables("账户名称").Current("账户名称"))
        ' Each combo box fills its list when it is entered, not when the form opens.
        Fire(Ctl("账户管理", "Comb_账户币种"), "Enter")
        Assert.Equal("人民币", Ctl("账户管理", "Comb_账户币种").ComboList)
        Fire(Ctl("账户管理", "Comb_基本账户"), "Enter")
        Assert.Equal("现金|银行存款|信用卡|投资账户", Ctl("账户管理", "Comb_基本账户").ComboList)
    End Sub

    <Fact>
    Public Sub J34_adding_then_cancelling_an_account_leaves_the_table_as_it_was()
        AddRow("账户名称", "账户名称", "钱包")
        Forms("账户管理").Open()
        ' Adding puts a new row in the table and sets g_EditFlag to 1, while editing sets it to 2.
        Ctl("账户管理", "Btn_增加").PerformClick()
        Assert.Equal(2, Tables("账户名称").Rows.Count)
        Assert.True(Ctl("账户管理", "Btn_确定").Visible)
        Assert.Equal(1, Vars("g_EditFlag"))
        ' Cancelling removes the added row and leaves no pending changes. It also puts the buttons
        ' back and turns grid editing off again.
        Ctl("账户管理", "Btn_取消").PerformClick()
        Assert.Equal(1, Tables("账户名称").Rows.Count)
        Assert.False(DataTables("账户名称").HasChanges)
        Assert.True(Ctl("账户管理", "Btn_增加").Visible)
        Assert.False(Tables("账户名称").AllowEdit)
    End Sub

    <Fact>
    Public Sub J34_what_is_typed_into_the_form_reaches_the_new_account()
        Forms("账户管理").Open()
        Ctl("账户管理", "Btn_增加").PerformClick()
        Ctl("账户管理", "Txt_账户名称").Text = "钱包"
        ' The typed text reaches the current row only when the text box's Validated event runs.
        Fire(Ctl("账户管理", "Txt_账户名称"), "Validated")
        Assert.Equal("钱包", Tables("账户名称").Current("账户名称"))
    End Sub

    <Fact>
    Public Sub J1_double_clicking_an_account_clicks_the_edit_button_while_the_form_is_open()
        AddRow("账户名称", "账户名称", "钱包")
        Forms("账户管理").Open()
        Dim edits = Clicks("账户管理", "Btn_修改")
        ' A double-click on a grid cell forwards to the form's edit button while the form is open.
        ' After the form closes, the same double-click must not click it again.
        Fire(Tables("账户名称").Grid, "CellDoubleClick", New DataGridViewCellEventArgs(0, 0))
        Assert.Equal(1, edits())
        Forms("账户管理").Close()
        Fire(Tables("账户名称").Grid, "CellDoubleClick", New DataGridViewCellEventArgs(0, 0))
        Assert.Equal(1, edits())
    End Sub

    <Fact>
    Public Sub J35_choosing_a_type_in_the_list_moves_to_it_and_cancel_restores()
        AddRow("收入支出类型", "收入支出类型", "工资", "基本类型", "收入")
        AddRow("收入支出类型", "收入支出类型", "奖金", "基本类型", "收入")
        Forms("收入分类").Open()
        Dim list As WinForm.ListView = Ctl("收入分类", "LstView_收入支出类型")
        list.Rows(1).Selected = True
        Assert.Equal("奖金", Tables("收入支出类型").Current("收入支出类型"))
        ' The name is changed straight on the table and the list is disabled, as editing would do.
        ' Cancel must undo the name and restore the list and the buttons.
        Tables("收入支出类型").Current("收入支出类型") = "改名"
        list.Enabled = False
        Ctl("收入分类", "Btn_取消").PerformClick()
        Assert.Equal("奖金", Tables("收入支出类型").Current("收入支出类型"))
        Assert.True(list.Enabled)
        Assert.False(Ctl("收入分类", "Btn_确定").Visible)
    End Sub

    <Fact>
    Public Sub J36_currencies_show_their_columns_add_and_cancel()
        Forms("货币类型").Open()
        ' Opening the form shows 汇率 and hides 创建时间, and the grid is scrolled back to the left
        ' edge.
        Assert.True(Tables("货币类型").Cols("汇率").Visible)
        Assert.False(Tables("货币类型").Cols("创建时间").Visible)
        Assert.Equal(0, Tables("货币类型").Grid.HorizontalScrollingOffset)
        ' A new currency row gets a 创建时间 at once, and the name box becomes editable until cancel.
        Ctl("货币类型", "Btn_增加").PerformClick()
        Assert.Equal(2, Tables("货币类型").Rows.Count)
        Assert.NotNull(Tables("货币类型").Current("创建时间"))
        Assert.True(Ctl("货币类型", "Txt_货币名称").Enabled)
        Ctl("货币类型", "Btn_取消").PerformClick()
        Assert.Equal(1, Tables("货币类型").Rows.Count)
        Assert.False(Ctl("货币类型", "Txt_货币名称").Enabled)
    End Sub

    <Fact>
    Public Sub J37_family_members_add_edit_and_cancel()
        Forms("家庭成员").Open()
        ' With no row to edit, the edit button does nothing and leaves the confirm button hidden.
        Ctl("家庭成员", "Btn_修改").PerformClick()
        Assert.False(Ctl("家庭成员", "Btn_确定").Visible)
        Ctl("家庭成员", "Btn_增加").PerformClick()
        Assert.Equal(1, Tables("家庭成员").Rows.Count)
        Assert.Equal(1, Vars("g_EditFlag"))
        ' A new member starts with an empty birthday rather than a default date.
        Assert.Null(Ctl("家庭成员", "DatePk_生日").Value)
        Ctl("家庭成员", "Btn_取消").PerformClick()
        Assert.Equal(0, Tables("家庭成员").Rows.Count)
        AddRow("家庭成员", "家庭成员", "小明")
        Tables("家庭成员").Position = 0
        ' Editing an existing row sets g_EditFlag to 2, enables the fields and disables the grid,
        ' so the current row cannot change mid-edit.
        Ctl("家庭成员", "Btn_修改").PerformClick()
        Assert.Equal(2, Vars("g_EditFlag"))
        Assert.True(Ctl("家庭成员", "Txt_家庭成员").Enabled)
        Assert.False(Ctl("家庭成员", "Tbl_家庭成员").Enabled)
    End Sub

    <Fact>
    Public Sub J38_relations_load_add_and_edit()
        Forms("往来关系").Open()
        ' The creation time box uses this date format. The 传真 column is hidden.
        Assert.Equal("yyyy年MM月dd日 HH:mm:ss", Ctl("往来关系", "Txt_创建时间").FormatString)
        Assert.False(Tables("往来关系").Cols("传真").Visible)
        ' Edit on an empty table leaves the fields disabled, while add enables them.
        Ctl("往来关系", "Btn_修改").PerformClick()
        Assert.False(Ctl("往来关系", "Txt_关系名").Enabled)
        Ctl("往来关系", "Btn_增加").PerformClick()
        Assert.Equal(1, Vars("g_EditFlag"))
        Assert.True(Ctl("往来关系", "Txt_手机").Enabled)
        Tables("往来关系").Current("关系名") = "老王"
        ' Once a saved row exists, edit switches the flag to 2.
        Tables("往来关系").Current.Save()
        Ctl("往来关系", "Btn_修改").PerformClick()
        Assert.Equal(2, Vars("g_EditFlag"))
    End Sub

    <Fact>
    Public Sub J39_ledger_forms_set_the_month_list_accounts_and_refresh()
        AddRow("账户名称", "账户名称", "钱包")
        Forms("收入管理").Open()
        Dim today = Date.Today
        ' The start date defaults to the first day of the current month. The ledger grid is
        ' read-only until an edit begins.
        Assert.Equal(New Date(today.Year, today.Month, 1), Ctl("收入管理", "DatePk_开始日期").Value)
        Assert.False(Tables("流水账").AllowEdit)
        Fire(Ctl("收入管理", "Comb_账户名称"), "Enter")
        ' The account list is 全部 followed by each account.
        Assert.Equal("全部|钱包", Ctl("收入管理", "Comb_账户名称").ComboList)
        Ctl("收入管理", "Comb_收入支出类型").Text = "工资"
        Ctl("收入管理", "Btn_清除类型").PerformClick()
        Assert.Equal("", Ctl("收入管理", "Comb_收入支出类型").Text)
        Dim filters = Clicks("收入管理", "Btn_数据筛选")
        Dim counts = Clicks("收入管理", "Btn_数据统计")
        ' Refresh and a change of start date each press both the filter and the statistics button
        ' once, giving 2 and 2. Choosing an account presses only the filter button.
        Ctl("收入管理", "Btn_刷新").PerformClick()
        Ctl("收入管理", "DatePk_开始日期").Value = New Date(2020, 1, 1)
        Assert.Equal({2, 2}, {filters(), counts()})
        Ctl("收入管理", "Comb_账户名称").SelectedIndex = 1
        Assert.Equal(3, filters())
    End Sub

    <Fact>
    Public Sub J39_cancelling_a_ledger_form_rejects_its_changes_and_closes()
        AddRow("账户名称", "账户名称", "钱包", "当前金额", 100)
        Forms("收入管理").Open()
        ' An unsaved entry and a changed balance stand in for a half-done edit. Cancel must reject
        ' both, close the form and set g_EditFlag back to 0.
        DataTables("流水账").AddNew()
        DataTables("账户名称").DataRows(0)("当前金额") = 5
        Ctl("收入管理", "Btn_取消").PerformClick()
        Assert.False(DataTables("流水账").HasChanges)
        Assert.Equal(100.0, DataTables("账户名称").DataRows(0)("当前金额"))
        Assert.False(Forms("收入管理").Opened)
        Assert.Equal(0, Vars("g_EditFlag"))
        ' The second ledger form behaves the same way and leaves neither table with changes.
        Forms("收入支出流水账").Open()
        DataTables("流水账").AddNew()
        DataTables("账户名称").DataRows(0)("当前金额") = 5
        Ctl("收入支出流水账", "Btn_取消").PerformClick()
        Assert.False(DataTables("流水账").HasChanges)
        Assert.False(DataTables("账户名称").HasChanges)
        Assert.False(Forms("收入支出流水账").Opened)
    End Sub

    <Fact>
    Public Sub J3_double_clicking_an_entry_clicks_the_ledger_edit_button()
        AddRow("流水账", "流水账类型", 5, "账户名称", "钱包")
        Forms("收入支出流水账").Open()
        Dim edits = Clicks("收入支出流水账", "Btn_修改")
        ' Double-clicking an entry forwards to the ledger form's edit button. The entry's type 5
        ' moves no balance when the row is added.
        Fire(Tables("流水账").Grid, "CellDoubleClick", New DataGridViewCellEventArgs(0, 0))
        Assert.Equal(1, edits())
    End Sub

    <Fact>
    Public Sub J40_money_flow_sets_the_last_month_and_writes_a_PDF()
        AddRow("流水账", "流水账类型", 0, "账户名称", "钱包", "收入", 12.5, "发生日期", Date.Today)
        Forms("资金流动明细表").Open()
        ' The start date defaults to 31 days before today.
        Assert.Equal(Date.Today.AddDays(-31), Ctl("资金流动明细表", "DatePk_开始日期").Value)
        Dim g = Tables("流水账").Grid
        ' Finds the grid column bound to the named data column and returns row 0's formatted text.
        ' The DataGridView indexer takes the column index first and the row index second.
        Dim shown = Function(c As String) g(g.Columns.Cast(Of DataGridViewColumn).First(Function(x) x.DataPropertyName = c).Index, 0).FormattedValue
        ' Dates are shown as yyyy年MM月dd日 and amounts in the currency format.
        Assert.Equal({Format(Date.Today, "yyyy年MM月dd日"), Format(12.5, "C")}, {shown("发生日期"), shown("收入")})
        Dim pdf = IO.Path.Combine(ProjectPath, "明细.pdf")
        ' The PDF path is queued as the reply to the save dialog.
        Answer(pdf)
        Ctl("资金流动明细表", "Btn_导出PDF").PerformClick()
        Assert.StartsWith("%PDF", IO.File.ReadAllText(pdf).Substring(0, 4))
        ' The external PDF-to-text tool prints the PDF's text to standard output as UTF-8. That is
        ' how the printed amount, and the absence of a midnight time after the date, are checked.
        Dim read As New Diagnostics.ProcessStartInfo("pdftotext", """" & pdf & """ -") With {.RedirectStandardOutput = True, .UseShellExecute = False, .StandardOutputEncoding = Text.Encoding.UTF8}
        Dim printed = Diagnostics.Process.Start(read).StandardOutput.ReadToEnd()
        Assert.Contains(Format(12.5, "C"), printed)
        Assert.DoesNotContain("0:00:00", printed)
        Assert.Equal(pdf, Foxtable.Process.Started.Last())
        Assert.Equal("账户资金流动明细", Tables("流水账").PrintInfo.Title)
    End Sub

    <Fact>
    Public Sub J41_month_summary_lists_years_and_months_and_refreshes_on_a_choice()
        Forms("月汇总收支明细表").Open()
        Dim year As WinForm.ComboBox = Ctl("月汇总收支明细表", "Comb_年")
        ' The year list holds nine years and starts on the current year and month.
        Assert.Equal(9, year.Items.Count)
        Assert.Equal(CStr(Date.Today.Year), year.Text)
        Assert.Equal(CStr(Date.Today.Month), Ctl("月汇总收支明细表", "Comb_月").Text)
        Dim pies = Clicks("月汇总收支明细表", "Btn_生成饼图1")
        Dim settings = Clicks("月汇总收支明细表", "Btn_数据设置")
        ' Choosing a month and then a year each press both the pie and the settings button once,
        ' giving 2 and 2. Choosing an account presses only the pie button, which gives 3 and 2.
        Ctl("月汇总收支明细表", "Comb_月").SelectedIndex = 0
        year.SelectedIndex = 0
        Assert.Equal({2, 2}, {pies(), settings()})
        Ctl("月汇总收支明细表", "Comb_账户名称").Items.Add("钱包")
        Ctl("月汇总收支明细表", "Comb_账户名称").SelectedIndex = 0
        Assert.Equal({3, 2}, {pies(), settings()})
        ' Printing prints the summary chart exactly once.
        Ctl("月汇总收支明细表", "Btn_打印").PerformClick()
        Assert.Equal(1, CType(Ctl("月汇总收支明细表", "ChartCount"), WinForm.Chart).PrintCount)
    End Sub

    <Fact>
    Public Sub J42_statistics_list_the_years_total_the_amounts_and_print_charts()
        AddRow("收支汇总表", "金额", 10.0)
        AddRow("收支汇总表", "金额", 20.0)
        Forms("收入统计分析").Open()
        ' The totals button on the income analysis form is pressed only to check that it runs
        ' without error.
        Ctl("收入统计分析", "Btn_合计").PerformClick()
        Forms("历史收支统计分析").Open()
        Assert.Equal(9, Ctl("历史收支统计分析", "Comb_年份").Items.Count)
        Assert.Equal(Drawing.Color.White, Tables("历史收支统计分析_Tbl_Count").Grid.BackColor)
        ' The totals button sums 金额 into the footer text: 10 + 20 = 30. The base-type table then
        ' shows one row per added row.
        Ctl("历史收支统计分析", "Btn_合计").PerformClick()
        Assert.Equal("总计 金额: 30", Tables("历史收支统计分析_Tbl_Count").Grid.Footer.Text)
        Assert.Equal(2, Tables("历史收支统计分析_Tbl_BaseCount").Rows.Count)
        Dim pies = Clicks("历史收支统计分析", "Btn_生成饼图3")
        ' Choosing a year presses the third pie button once.
        Ctl("历史收支统计分析", "Comb_年份").SelectedIndex = 0
        Assert.Equal(1, pies())
        ' Each of the six print buttons prints one chart, three buttons per chart, which brings
        ' each of the two charts to two prints.
        For Each b In {"Btn_打印总计", "Btn_打印统计", "Btn_打印基本类型", "Btn_打印类型", "Btn_打印基本统计", "Btn_打印基本统计2"}
            Ctl("历史收支统计分析", b).PerformClick()
        Next
        Assert.Equal(2, CType(Ctl("历史收支统计分析", "ChartCount"), WinForm.Chart).PrintCount)
        Assert.Equal(2, CType(Ctl("历史收支统计分析", "ChartBaseCount"), WinForm.Chart).PrintCount)
    End Sub

    <Fact>
    Public Sub J42_totals_over_no_rows_are_zero()
        Forms("历史收支统计分析").Open()
        Ctl("历史收支统计分析", "Btn_合计").PerformClick()
        ' With no rows, both footers show a total of 0 instead of failing.
        Assert.Equal("总计 金额: 0", Tables("历史收支统计分析_Tbl_BaseCount").Grid.Footer.Text)
        Assert.Equal("总计 金额: 0", Tables("历史收支统计分析_Tbl_Count").Grid.Footer.Text)
        Dim g = Tables("历史收支统计分析_Tbl_Count").Grid
        ' The footer must sit below the column headers, not over them.
        Assert.True(g.Footer.Top > g.ColumnHeadersHeight)
    End Sub

    <Fact>
    Public Sub J43_companies_delete_with_confirmation_and_cancel()
        ' The company is inserted with SQL, so it exists only in the data source until the form
        ' loads it.
        Query("Insert Into {公司信息} ([单位名]) Values ('甲公司')")
        Forms("单位管理").Open()
        ' 创建日期 is read-only in the grid, while 单位电话 accepts typed text.
        Assert.False(TypeInto("公司信息", 0, "创建日期", "2020-01-01"))
        Assert.True(TypeInto("公司信息", 0, "单位电话", "123"))
        Tables("公司信息").Position = 0
        ' The No reply to the confirmation, which names the company, keeps the row. Yes deletes
        ' it. Cancel then brings it back and closes the form, so the delete was never saved.
        Answer(DialogResult.No)
        Ctl("单位管理", "Btn_删除").PerformClick()
        Assert.Equal(1, Tables("公司信息").Rows.Count)
        Assert.Contains("甲公司", Messages.Last())
        Answer(DialogResult.Yes)
        Ctl("单位管理", "Btn_删除").PerformClick()
        Assert.Equal(0, Tables("公司信息").Rows.Count)
        Ctl("单位管理", "Btn_取消").PerformClick()
        Assert.Equal(1, Tables("公司信息").Rows.Count)
        Assert.False(Forms("单位管理").Opened)
    End Sub

    <Fact>
    Public Sub J44_dictionary_tabs_filter_by_caption_and_rows_move()
        Forms("系统词典").Open()
        ' The first tab shows the four base accounts. Selecting another tab sets that table's
        ' filter from the tab's 类别, and a row added there gets the same 类别.
        Assert.Equal(4, Tables("系统词典_基本账户").Rows.Count)
        CType(Ctl("系统词典", "Tab_页签"), WinForm.TabControl).SelectedIndex = 1
        Assert.Equal("类别 = '关系'", Tables("系统词典_关系").Filter)
        Ctl("系统词典", "Btn_增加").PerformClick()
        Assert.Equal("关系", Tables("系统词典_关系").Current("类别"))
        CType(Ctl("系统词典", "Tab_页签"), WinForm.TabControl).SelectedIndex = 0
        Dim t = Tables("系统词典_基本账户")
        UseTable("系统词典_基本账户")
        t.Position = 0
        ' Moving the first row up changes nothing. Moving it down swaps the first two rows, and
        ' the position follows the moved row.
        Ctl("系统词典", "Btn_上移").PerformClick()
        Assert.Equal("现金", t.Rows(0)("名称"))
        Ctl("系统词典", "Btn_下移").PerformClick()
        Assert.Equal({"银行存款", "现金"}, {t.Rows(0)("名称"), t.Rows(1)("名称")})
        Assert.Equal(1, t.Position)
        ' Moving the last row down keeps it last.
        t.Position = 3
        Ctl("系统词典", "Btn_下移").PerformClick()
        Assert.Equal(3, t.Position)
        ' The Yes reply to the close prompt saves the dictionary. The new order is stored, as
        ' reading by _Identify shows.
        Answer(DialogResult.Yes)
        Ctl("系统词典", "Btn_关闭").PerformClick()
        Assert.False(DataTables("词典").HasChanges)
        Assert.Equal("银行存款", Query("Select [名称] From {词典} Where [类别] = '基本账户' Order By _Identify").DataRows(0)("名称"))
    End Sub

    <Fact>
    Public Sub J45_table_and_column_order_are_moved_and_saved()
        Forms("表列宽设置").Open()
        Dim tree As WinForm.TreeView = Ctl("表列宽设置", "Trv_列宽设置目录表")
        Dim root = tree.Nodes(0)
        ' Moving the second table up swaps the first two nodes and rewrites both 节点索引 values to 0
        ' and 1.
        tree.SelectedNode = root.Nodes(1)
        Ctl("表列宽设置", "Btn_表上移").PerformClick()
        Assert.Equal("通讯录", root.Nodes(0).Text)
        Assert.Equal(0, CInt(Query("Select * From {表列宽设置} Where [表名称] = '通讯录'").DataRows(0)("节点索引")))
        Assert.Equal(1, CInt(Query("Select * From {表列宽设置} Where [表名称] = '账户名称'").DataRows(0)("节点索引")))
        ' Moving the sixth table down leaves 家庭成员 in sixth place.
        tree.SelectedNode = root.Nodes(5)
        Ctl("表列宽设置", "Btn_表下移").PerformClick()
        Assert.Equal("家庭成员", root.Nodes(5).Text)
        Dim shown = Tables("表列宽设置_Tbl_显示")
        UseTable("表列宽设置_Tbl_显示")
        shown.Position = 1
        ' Moving the second visible column up swaps it with the first and saves the new order at
        ' once, as reading by _Identify shows.
        Ctl("表列宽设置", "Btn_列上移").PerformClick()
        Assert.Equal({"基本账户", "账户名称"}, {shown.Rows(0)("列名"), shown.Rows(1)("列名")})
        Assert.Equal("基本账户", Query("Select [列名] From {表列宽设置} Order By _Identify").DataRows(0)("列名"))
        Ctl("表列宽设置", "Btn_列下移").PerformClick()
        Assert.Equal("账户名称", shown.Rows(0)("列名"))
        ' Moving the last column down keeps it last.
        shown.Position = shown.Rows.Count - 1
        Ctl("表列宽设置", "Btn_列下移").PerformClick()
        Assert.Equal(shown.Rows.Count - 1, shown.Position)
        Tables("表列宽设置_Tbl_隐藏").Rows(0)("宽度") = 77
        ' Saving writes the width set on a hidden column and leaves no pending changes.
        Ctl("表列宽设置", "Btn_保存").PerformClick()
        Assert.False(DataTables("表列宽设置").HasChanges)
    End Sub

    <Fact>
    Public Sub J46_a_new_data_source_starts_blank_with_the_types_the_version_allows()
        Forms("数据源管理窗口").Open()
        ' Add opens the edit window in add mode. This version offers only the Access type, and the
        ' user name and version start from the defaults checked here.
        Ctl("数据源管理窗口", "Btn_增加").PerformClick()
        Assert.Equal(1, Vars("g_EditFlag"))
        Assert.True(Forms("数据源编辑窗口").Opened)
        Assert.Equal("Access数据库", Ctl("数据源编辑窗口", "Comb_数据源类型").ComboList)
        Assert.Equal("Admin", Ctl("数据源编辑窗口", "Txt_数据库用户名").Value)
        Assert.Equal("1.00", Ctl("数据源编辑窗口", "Txt_数据库版本").Value)
        Dim file = IO.Path.Combine(ProjectPath, "其他.mdb")
        IO.File.Copy(ProjectPath & "Data.db", file)
        ' The queued reply fills the file-browse and backup-folder dialogs, and each chosen path
        ' lands in its box.
        Answer(file)
        Ctl("数据源编辑窗口", "Btn_浏览").PerformClick()
        Assert.Equal(file, Ctl("数据源编辑窗口", "Txt_数据库名").Value)
        Answer(ProjectPath & "备份")
        Ctl("数据源编辑窗口", "Btn_备份目录").PerformClick()
        Assert.Equal(ProjectPath & "备份", Ctl("数据源编辑窗口", "Txt_数据库备份目录").Value)
    End Sub

    <Theory>
    <InlineData(1, "Access数据库", True)>
    <InlineData(2, "MSSQL数据库", False)>
    <InlineData(3, "Oracle数据库", False)>
    Public Sub J46_editing_a_data_source_shows_its_type(type As Integer, shown As String, passwordReadOnly As Boolean)
        Forms("数据源管理窗口").Open()
        ' With no data source selected, edit does not open the edit window.
        Ctl("数据源管理窗口", "Btn_修改").PerformClick()
        Assert.False(Forms("数据源编辑窗口").Opened)
        AddRow("数据库信息表", "数据源名称", "主库", "数据源类型", type, "数据库名", "主库.mdb", "创建日期", New Date(2024, 1, 2), "修改日期", New Date(2024, 1, 3), "最后访问日期", New Date(2024, 1, 4))
        Tables("数据库信息表").Position = 0
        Ctl("数据源管理窗口", "Btn_修改").PerformClick()
        Assert.Equal(2, Vars("g_EditFlag"))
        Assert.Equal("主库", Ctl("数据源编辑窗口", "Txt_数据源名称").Value)
        ' The stored type code is shown by name. The database password is read-only only for
        ' Access, and the user password is always read-only here.
        Assert.Equal(shown, Ctl("数据源编辑窗口", "Comb_数据源类型").Value)
        Assert.Equal(passwordReadOnly, Ctl("数据源编辑窗口", "Txt_数据库密码").ReadOnly)
        Assert.True(Ctl("数据源编辑窗口", "Txt_用户密码").ReadOnly)
        ' Date_Update shows the row's 修改日期, not its creation or last-access date.
        Assert.Equal(New Date(2024, 1, 3), Ctl("数据源编辑窗口", "Date_Update").Value)
    End Sub

    <Fact>
    Public Sub J47_developer_bench_lists_loads_and_empties_tables()
        ' The navigation window's button opens the developer bench, which makes 通讯录 the main
        ' table.
        CType(Forms("系统导航窗口").Controls("Btn_系统开发工作台"), WinForm.Button).PerformClick()
        Assert.True(Forms("系统开发工作台").Opened)
        Assert.Same(Tables("通讯录"), MainTable)
        ' Listing fills 系统表列表 with one row per table and marks 流水账 as Inner.
        Ctl("系统开发工作台", "Btn_系统表列表").PerformClick()
        Dim listed = Query("Select * From {系统表列表}").DataRows
        Assert.Equal(Tables.Count(), listed.Count)
        Assert.Equal("Inner", DataTables("系统表列表").Find("表名称 = '流水账'")("表类型"))
        Dim ledger = DataTables("系统表列表").Find("表名称 = '流水账'")
        ' A 装载 value saved as False must survive a second listing, not be reset.
        ledger("装载") = False
        ledger.Save()
        Ctl("系统开发工作台", "Btn_系统表列表").PerformClick()
        Assert.Equal(Tables.Count(), Query("Select * From {系统表列表}").DataRows.Count)
        Assert.Equal(False, DataTables("系统表列表").Find("表名称 = '流水账'")("装载"))
        ' Loading an unknown name shows the message 此表不存在 and answers with OK.
        Ctl("系统开发工作台", "Txt_加载表").Value = "无此表"
        Answer(DialogResult.OK)
        Ctl("系统开发工作台", "Btn_加载").PerformClick()
        Assert.Equal("此表不存在", Messages.Last())
        ' The empty view clears 通讯录, and loading it by name brings back its two rows.
        Ctl("系统开发工作台", "Btn_空视图").PerformClick()
        Assert.Equal(0, Tables("通讯录").Rows.Count)
        Ctl("系统开发工作台", "Txt_加载表").Value = "通讯录"
        Ctl("系统开发工作台", "Btn_加载").PerformClick()
        Assert.Equal(2, Tables("通讯录").Rows.Count)
        ' Hiding the captions and showing the system menu toggle TableCaptionVisible off and on.
        Ctl("系统开发工作台", "Btn_隐藏标题").PerformClick()
        Assert.False(TableCaptionVisible)
        Ctl("系统开发工作台", "Btn_系统菜单").PerformClick()
        Assert.True(TableCaptionVisible)
    End Sub

    <Fact>
    Public Sub J48_about_shows_the_version_and_opens_the_navigation_window()
        CType(Forms("系统导航窗口").Controls("Btn_关于我们"), WinForm.Button).PerformClick()
        ' The label must show the version text. The navigation button reopens the navigation
        ' window even after it was closed.
        Assert.Equal("v 1.00 Build1105 标准版", Ctl("关于我们窗口", "LblVersion").Text)
        Forms("系统导航窗口").Close()
        Ctl("关于我们窗口", "Btn_导航").PerformClick()
        Assert.True(Forms("系统导航窗口").Opened)
    End Sub

    <Fact>
    Public Sub J49_progress_form_hides_its_bar()
        Forms("进度窗口").Open()
        ' The bar and its label both start hidden.
        Assert.False(Ctl("进度窗口", "PrgBar").Visible)
        Assert.False(Ctl("进度窗口", "Lbl_进度提示").Visible)
    End Sub

    <Fact>
    Public Sub J50_close_buttons_close_their_forms()
        For Each f In {"账户管理", "收入分类", "支出分类", "货币类型", "家庭成员", "往来关系", "资金流动明细表", "月汇总收支明细表", "收入统计分析", "系统开发工作台", "通讯录导入"}
            Forms(f).Open()
            Ctl(f, If(f = "通讯录导入", "Btn_关闭", "Btn_关闭")).PerformClick()
            Assert.False(Forms(f).Opened, f)
        Next
        Forms("数据源编辑窗口").Open()
        ' The data source edit window closes through its 取消 button instead of Btn_关闭.
        Ctl("数据源编辑窗口", "取消").PerformClick()
        Assert.False(Forms("数据源编辑窗口").Opened)
    End Sub

    <Fact>
    Public Sub J50_forward_buttons_click_their_targets()
        ' Each entry holds the form, the button that is clicked, and the button that click must
        ' press exactly once.
        For Each f In {
            ({"数据源编辑窗口", "Btn_确定", "保存"}), ({"数据源编辑窗口", "Btn_放弃", "取消"}),
            ({"收入管理", "Btn_确定", "Btn_保存"}), ({"支出管理", "Btn_确定", "Btn_保存"}),
            ({"创建新数据库窗口", "Btn_确定", "保存"}), ({"创建新数据库窗口", "Btn_放弃", "取消"}),
            ({"账户管理", "Btn_放弃", "Btn_取消"}), ({"收入分类", "Btn_放弃", "Btn_取消"}),
            ({"支出分类", "Btn_放弃", "Btn_取消"}), ({"账户管理", "Btn_编辑", "Btn_修改"})}
            Forms(f(0)).Open()
            Dim target = Clicks(f(0), f(2))
            Ctl(f(0), f(1)).PerformClick()
            Assert.True(target() = 1, String.Join(" ", f))
        Next
    End Sub

    <Fact>
    Public Sub J50_delete_asks_first()
        AddRow("家庭成员", "家庭成员", "小明")
        Forms("家庭成员").Open()
        UseTable("家庭成员")
        ' The No reply keeps the row, and the Yes reply deletes it.
        Answer(DialogResult.No)
        Ctl("家庭成员", "Btn_删除").PerformClick()
        Assert.Equal(1, Tables("家庭成员").Rows.Count)
        Answer(DialogResult.Yes)
        Ctl("家庭成员", "Btn_删除").PerformClick()
        Assert.Equal(0, Tables("家庭成员").Rows.Count)
    End Sub

    <Fact>
    Public Sub View_every_form_opens_with_its_controls_whole_inside_its_window()
        Dim misplaced As New List(Of String)
        ' Every form named by a name attribute in view.xml is opened and checked.
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(IO.File.ReadAllText(IO.Path.Combine(ProjectPath, "view.xml")), "<form name=""([^""]+)""")
            Dim form = Forms(m.Groups(1).Value)
            form.Open()
            Dim window = form.BaseForm
            ' DoEvents lets layout finish before positions are read.
            Application.DoEvents()
            FindMisplaced(window, window, misplaced)
        Next
        Assert.Empty(misplaced)
    End Sub

    ''' <summary>Each shown control below c that lies outside the window, or outside a container that does not scroll; each page of a tab control in turn.</summary>
    Private Shared Sub FindMisplaced(window As Form, c As Control, misplaced As List(Of String))
        For Each child As Control In c.Controls
            If Not child.Visible Then Continue For
            ' The child is mapped through screen coordinates into the window. This catches
            ' controls lying past the window's client area at any depth.
            If Not window.ClientRectangle.Contains(New Rectangle(window.PointToClient(child.PointToScreen(Point.Empty)), child.Size)) Then misplaced.Add(window.Name & " " & child.Name & ": outside the window")
            ' A parent that scrolls cannot cut off a child. A tab control is skipped because its
            ' pages are checked in their own pass.
            If Not (TypeOf c Is ScrollableControl AndAlso CType(c, ScrollableControl).AutoScroll OrElse TypeOf c Is TabControl) AndAlso Not c.ClientRectangle.Contains(child.Bounds) Then misplaced.Add(window.Name & " " & child.Name & ": cut off by " & c.Name)
            ' A grid's inner parts are not checked.
            If TypeOf child Is DataGridView Then Continue For
            Dim tabs = TryCast(child, TabControl)
            If tabs Is Nothing Then
                FindMisplaced(window, child, misplaced)
                Continue For
            End If
            For i = 0 To tabs.TabCount - 1
                ' Only the selected page's controls are visible, so each page is selected and laid
                ' out before its controls are checked.
                tabs.SelectedIndex = i
                Application.DoEvents()
                FindMisplaced(window, child, misplaced)
            Next
        Next
    End Sub
End Class

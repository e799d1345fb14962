Imports Foxtable
Imports Xunit

''' <summary>The main window, its ribbon and menus, the host commands, the tray icon, used as a user would.</summary>
Public Class MenuTests
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts from a freshly opened
    ''' project.
    ''' </summary>
    Public Sub New()
        OpenProject()
    End Sub

    ''' <summary>A menu item of the main window or of a named context menu, by name.</summary>
    Private Shared Function Item(name As String) As ToolStripItem
        ' This is a breadth-first search over the main menu, the ConfigBar, the first ToolStrip of
        ' every ribbon tab and every context menu. A nested drop-down is queued behind the strips
        ' already waiting, so on duplicate names the item nearest the top of this order wins.
        Dim strips As New List(Of ToolStripItemCollection) From {BaseMainForm.MainMenuStrip.Items, ConfigBar.Strip.Items}
        For Each p As TabPage In BaseMainForm.Ribbon.TabPages
            strips.Add(CType(p.Controls(0), ToolStrip).Items)
        Next
        strips.AddRange(ContextMenus.Select(Function(m) m.Strip.Items))
        While strips.Count > 0
            Dim items = strips(0)
            strips.RemoveAt(0)
            For Each i As ToolStripItem In items
                If i.Name = name Then Return i
                If TypeOf i Is ToolStripDropDownItem Then strips.Add(CType(i, ToolStripDropDownItem).DropDownItems)
            Next
        End While
        ' Throwing makes a renamed or missing item fail the test at once, instead of a null click
        ' passing silently.
        Throw New ArgumentException(name)
    End Function

    Private Shared Function Memo() As RichTextBox
        ' The memo text box sits in the first panel of the split container; the memo window must
        ' be open before this is used.
        Return Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
    End Function

    <Fact>
    Public Sub J0_main_window_has_ribbon_menu_status_bar_and_tray_icon()
        Assert.Equal({"主菜单", "功能", "编辑", "配置", "工具"}, BaseMainForm.Ribbon.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray())
        Assert.Equal("隐藏菜单", ApplicationMenu.LeftItems("菜单控制").Text)
        Assert.Equal(3, BaseMainForm.StatusBar.Items.Count)
        Assert.Equal("奕新精英商务助理", NotifyIcon.Text)
        Assert.False(NotifyIcon.Visible)
    End Sub

    <Fact>
    Public Sub J13_main_window_setup_and_its_visual_styles()
        Assert.Equal("欢迎使用欢迎使用奕新精英商务助理  v 1.00 Build1105  标准版", ApplicationTitle)
        Assert.Equal(150, ApplicationMenu.DropdownWidth)
        Assert.False(QAT.Visible)
        Assert.False(TableCaptionVisible)
        Assert.Equal(VisualStyleEnum.Office2007Silver, VisualStyle)
        Vars("AppVisualStyle") = "Office2007Blue"
        ' Re-running the setup function reads Vars("AppVisualStyle") again, so each assignment
        ' here must show up in VisualStyle.
        Functions.Execute("自定义_主窗体初始设置")
        Assert.Equal(VisualStyleEnum.Office2007Blue, VisualStyle)
        Vars("AppVisualStyle") = "Office2007Black"
        Functions.Execute("自定义_主窗体初始设置")
        Assert.Equal(VisualStyleEnum.Office2007Black, VisualStyle)
    End Sub

    <Fact>
    Public Sub J6_J17_idle_time_refreshes_the_status_bar_time()
        ' The text is blanked first, so a match proves the Idle handler wrote a fresh timestamp.
        BtnShowDayTime.Text = ""
        BaseMainForm.RaiseIdle()
        Assert.Matches("^\d{4}年\d{2}月\d{2}日 \d{2}:\d{2}:\d{2}$", BtnShowDayTime.Text)
    End Sub

    <Fact>
    Public Sub J6_the_grid_context_menu_is_cancelled()
        Fire(Tables("流水账").Grid, "MouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        Assert.False(ContextMenus("表格编辑菜单").Strip.Visible)
        Dim e As New BeforeShowContextMenuEventArgs
        ' The method is called through reflection with no target, so the module's handler itself
        ' must set Cancel.
        Parts.PartModule("003_My").GetMethod("BeforeShowContextMenu").Invoke(Nothing, {e})
        Assert.True(e.Cancel)
    End Sub

    <Fact>
    Public Sub J28_the_tray_menu_brings_the_window_back()
        ' A Resize while the window is not minimised must leave it visible. The next lines then
        ' fake the window hidden in the tray.
        Fire(BaseMainForm, "Resize")
        Assert.True(BaseMainForm.Visible)
        BaseMainForm.Visible = False
        NotifyIcon.Visible = True
        ' Item 1 of the tray menu opens the about window. Item 0 closes it, brings the main window
        ' back and hides the tray icon again.
        NotifyContextMenu.Items(1).PerformClick()
        Assert.True(Forms("关于我们窗口").Opened)
        NotifyContextMenu.Items(0).PerformClick()
        Assert.False(Forms("关于我们窗口").Opened)
        Assert.True(BaseMainForm.Visible)
        Assert.False(NotifyIcon.Visible)
    End Sub

    <Fact>
    Public Sub J51_ribbon_tabs_pick_the_navigation_page_and_show_the_ConfigBar_on_page_2_only()
        Assert.True(ConfigBar.Items.All(Function(i) Not i.Available))
        ' Closing the navigation window first checks that selecting a ribbon tab reopens it, which
        ' is why the page is looked up again on every pass.
        Forms("系统导航窗口").Close()
        Dim page As WinForm.TabControl = Nothing
        ' Each tuple holds the ribbon index, the navigation page it must select, and whether the
        ' ConfigBar items are shown. Only ribbon 3, which maps to page 2, shows them.
        For Each t In {(3, 2, True), (0, 0, False), (1, 1, False)}
            BaseMainForm.Ribbon.SelectedIndex = t.Item1
            page = Forms("系统导航窗口").Controls("Tab_功能页面")
            Assert.Equal(t.Item2, page.SelectedIndex)
            Assert.True(ConfigBar.Items.All(Function(i) i.Available = t.Item3))
        Next
        ' With page 2 already chosen, ribbon 2 shows the ConfigBar. Ribbon 4 with page 0 hides it
        ' again.
        page.SelectedIndex = 2
        BaseMainForm.Ribbon.SelectedIndex = 2
        Assert.True(ConfigBar.Items.All(Function(i) i.Available))
        page.SelectedIndex = 0
        BaseMainForm.Ribbon.SelectedIndex = 4
        Assert.True(ConfigBar.Items.All(Function(i) Not i.Available))
    End Sub

    <Fact>
    Public Sub J52_the_menu_toggle_hides_and_shows_every_ribbon_tab()
        Item("菜单控制").PerformClick()
        Assert.Equal("显示菜单", ApplicationMenu.LeftItems("菜单控制").Text)
        Assert.True(RibbonTabs.All(Function(t) Not t.Visible))
        ' The second click must bring back all five tabs in their first order, not just unhide
        ' them.
        Item("菜单控制").PerformClick()
        Assert.Equal("隐藏菜单", ApplicationMenu.LeftItems("菜单控制").Text)
        Assert.Equal(5, BaseMainForm.Ribbon.TabPages.Count)
        Assert.Equal("主菜单", BaseMainForm.Ribbon.TabPages(0).Text)
    End Sub

    <Fact>
    Public Sub J53_ribbon_items_open_their_windows()
        ' Each pair is a menu item name and the window it opens. Some windows are reached from two
        ' items, and each window is closed so the next click opens it anew.
        For Each pair In {({"软件注册", "软件注册窗口"}), ({"参数设置", "参数设置"}), ({"表列宽设置", "表列宽设置"}), ({"二维码信息", "二维码信息"}),
                          ({"单位管理", "单位管理"}), ({"系统词典", "系统词典"}), ({"关于我们", "关于我们窗口"}), ({"切换数据源", "数据源管理窗口"}),
                          ({"创建新数据库", "创建新数据库窗口"}), ({"修改密码_70", "修改密码"}), ({"数据传输_85", "数据校验"}), ({"搜索_29", "通讯录搜索"}),
                          ({"导航搜索", "通讯录搜索"}), ({"备忘录搜索_2", "备忘录搜索"}), ({"搜索", "备忘录搜索"})}
            Item(pair(0)).PerformClick()
            Assert.True(Forms(pair(1)).Opened, pair(0))
            Forms(pair(1)).Close()
        Next
        Assert.True(DataTables.Contains("公司信息"))
    End Sub

    <Fact>
    Public Sub J54_navigation_shortcuts_work_only_while_the_navigation_window_is_open()
        Item("货币类型").PerformClick()
        Assert.True(Forms("货币类型").Opened)
        Forms("货币类型").Close()
        ' Once the navigation window is closed, the shortcut does nothing: it neither opens its
        ' target nor reopens the navigation window.
        Forms("系统导航窗口").Close()
        Item("货币类型").PerformClick()
        Assert.False(Forms("货币类型").Opened)
        Assert.False(Forms("系统导航窗口").Opened)
    End Sub

    <Fact>
    Public Sub J55_memo_text_editing_commands()
        Forms("备忘录管理").Open()
        Dim box = Memo()
        box.Text = "abc"
        Item("全选").PerformClick()
        Assert.Equal(3, box.SelectionLength)
        ' Picking Red adds a pure red entry to the RTF colour table.
        CType(Item("字体颜色_2"), ToolStripDropDownItem).DropDownItems("Red").PerformClick()
        Assert.Contains("\red255\green0\blue0", box.Rtf)
        Item("居中对齐").PerformClick()
        Assert.Equal(HorizontalAlignment.Center, box.SelectionAlignment)
        Item("增加缩进").PerformClick()
        Item("减少缩进").PerformClick()
        Item("清空").PerformClick()
        Assert.Equal("", box.Text)
        ' On another memo page, and after the window is closed, these commands must run without
        ' throwing; the test has no assertion beyond that.
        CType(Forms("备忘录管理").Controls("备忘录页面"), WinForm.TabControl).SelectedIndex = 1
        Item("全选").PerformClick()
        Forms("备忘录管理").Close()
        Item("清空").PerformClick()
    End Sub

    <Fact>
    Public Sub J56_memo_and_contact_commands_click_their_window_buttons()
        Item("新增备忘录_3").PerformClick()
        ' The first click switches the table area to the 备忘录 tab.
        Assert.Same(BaseMainForm.TableArea.TabPages("备忘录"), Tables("备忘录").Grid.Parent)
        Forms("备忘录管理").Open()
        Forms("通讯录管理").Open()
        For Each pair In {({"新增备忘录_3", "备忘录管理", "新增备忘录"}), ({"删除备忘录_1", "备忘录管理", "删除备忘录"}), ({"备忘录导出", "备忘录管理", "Btn_导出"}),
                          ({"通讯录新增联系人_1", "通讯录管理", "Btn_新增联系人"}), ({"通讯录导出", "通讯录管理", "Btn_导出"})}
            Dim n = 0
            ' A counter on the window's own button proves that the menu item raises that button's
            ' Click exactly once.
            AddHandler CType(Forms(pair(1)).Controls(pair(2)), Button).Click, Sub() n += 1
            Item(pair(0)).PerformClick()
            Assert.True(n = 1, pair(0))
        Next
    End Sub

    <Fact>
    Public Sub J57_row_commands_act_on_the_current_table()
        SelectCell("词典", 0, "名称")
        Item("新增行").PerformClick()
        ' 词典 starts with four rows, so one added row makes five.
        Assert.Equal(5, Tables("词典").Rows.Count)
        Item("删除行").PerformClick()
        Assert.Equal(4, Tables("词典").Rows.Count)
        Tables("词典").Position = 0
        Item("锁定行").PerformClick()
        Assert.Equal(True, Tables("词典").Current.DataRow("_Locked"))
        ' TypeInto returns False when the edit is refused; on a locked row it must be.
        Assert.False(TypeInto("词典", 0, "名称", "改"))
        Item("表格剪切_1").PerformClick()
        Item("删除行").PerformClick()
        ' Cut and delete on the locked first row leave it in place, and the table keeps four rows.
        Assert.Equal({"现金", "4"}, {Tables("词典").Rows(0)("名称"), CStr(Tables("词典").Rows.Count)})
        Item("解锁行").PerformClick()
        Assert.Equal(False, Tables("词典").Current.DataRow("_Locked"))
        Assert.True(TypeInto("词典", 0, "名称", "改"))
        SelectCell("词典", 1, "名称")
        Item("插入行").PerformClick()
        ' Inserting at row 1 puts a blank row there and pushes 银行存款 down to row 2, while the
        ' current position stays at 1.
        Assert.Equal({Nothing, "银行存款"}, {Tables("词典").Current("名称"), Tables("词典").Rows(2)("名称")})
        Assert.Equal(1, Tables("词典").Position)
        Forms("表列宽设置").Open()
        Dim n = 0
        AddHandler CType(Forms("表列宽设置").Controls("Btn_表上移"), Button).Click, Sub() n += 1
        Item("表上移").PerformClick()
        Assert.Equal(1, n)
    End Sub

    <Fact>
    Public Sub J57_inserted_rows_keep_their_places_after_a_save()
        For Each code In {"USD", "EUR", "JPY"}
            AddRow("货币类型", "货币代码", code)
        Next
        ' Row 2 is EUR, behind the CNY row that already exists and the three rows added above. HKD
        ' is inserted before it, then AUD before CNY.
        SelectCell("货币类型", 2, "货币代码")
        Item("插入行").PerformClick()
        Assert.True(TypeInto("货币类型", 2, "货币代码", "HKD"))
        SelectCell("货币类型", 0, "货币代码")
        Item("插入行").PerformClick()
        Assert.True(TypeInto("货币类型", 0, "货币代码", "AUD"))
        DataTables("货币类型").Save()
        DataTables("货币类型").Load()
        ' After a save and reload the inserted rows keep their places instead of moving to the
        ' end.
        Assert.Equal({"AUD", "CNY", "USD", "HKD", "EUR", "JPY"}, Tables("货币类型").Rows.Select(Function(r) CStr(r("货币代码"))).ToArray())
    End Sub

    <Fact>
    Public Sub J58_sort_by_the_selected_column_and_undo()
        SelectCell("词典", 0, "名称")
        Item("降序").PerformClick()
        Dim descending = Tables("词典").Rows.Select(Function(r) CStr(r("名称"))).ToArray()
        Assert.Equal("银行存款", descending(0))
        Item("升序_2").PerformClick()
        Assert.Equal(descending.Reverse().ToArray(), Tables("词典").Rows.Select(Function(r) CStr(r("名称"))).ToArray())
        Item("撤销排序").PerformClick()
        Assert.Equal("现金", Tables("词典").Rows(0)("名称"))
    End Sub

    <Fact>
    Public Sub J59_filters_on_number_date_and_text_columns()
        ' The three rows hold incomes 10, 20 and 30 with dates of today, three years ago and 40
        ' days ago.
        AddRow("流水账", "流水账类型", 5, "收入", 10.0, "发生日期", Date.Today, "备注", "早饭")
        AddRow("流水账", "流水账类型", 5, "收入", 20.0, "发生日期", Date.Today.AddYears(-3), "备注", "午饭")
        AddRow("流水账", "流水账类型", 5, "收入", 30.0, "发生日期", Date.Today.AddDays(-40), "备注", "晚饭")
        Dim t = Tables("流水账")
        SelectCell("流水账", 1, "收入")
        ' "More" filters on greater than the selected 20, leaving only 30.
        Item("More").PerformClick()
        Assert.Equal(1, t.Rows.Count)
        Item("取消过滤").PerformClick()
        Assert.Equal(3, t.Rows.Count)
        SelectCell("流水账", 1, "收入")
        ' The two queued answers are the bounds asked for by the range filter, and only 20 lies
        ' between 15 and 25.
        Answer("15", "25")
        Item("区间").PerformClick()
        Assert.Equal(20.0, t.Rows.Single()("收入"))
        Item("取消过滤").PerformClick()
        SelectCell("流水账", 0, "发生日期")
        Item("一年内").PerformClick()
        Assert.Equal(2, t.Rows.Count)
        Item("Month").PerformClick()
        ' The row from 40 days ago stays only when it falls in the current month. The quarter
        ' check below compares (month − 1) \ 3 in the same way.
        Assert.Equal(If(Date.Today.AddDays(-40).Month = Date.Today.Month, 2, 1), t.Rows.Count)
        Item("取消过滤").PerformClick()
        SelectCell("流水账", 0, "备注")
        Answer("饭")
        Item("以结尾").PerformClick()
        Assert.Equal(3, t.Rows.Count)
        Answer("午")
        Item("不包含").PerformClick()
        Assert.Equal(2, t.Rows.Count)
        ' Equal matches the selected cell, 早饭, among the two rows still shown.
        Item("Equal").PerformClick()
        Assert.Equal(1, t.Rows.Count)
        Item("筛选锁定").PerformClick()
        Assert.Equal(True, t.Rows(0).DataRow("_Locked"))
        Item("取消过滤").PerformClick()
        SelectCell("流水账", 0, "发生日期")
        Item("Quarter").PerformClick()
        Assert.Equal(If((Date.Today.AddDays(-40).Month - 1) \ 3 = (Date.Today.Month - 1) \ 3, 2, 1), t.Rows.Count)
    End Sub

    <Fact>
    Public Sub J59_like_takes_the_users_wildcards()
        For Each note In {"早饭", "午饭", "晚餐", Nothing}
            AddRow("流水账", "流水账类型", 5, "备注", note)
        Next
        Dim t = Tables("流水账")
        SelectCell("流水账", 0, "备注")
        ' * stands for any run of characters and ? for one character. The row with no 备注 counts as
        ' not matching "早*", which is how 不类似 reaches 3.
        For Each c In {("*饭", "类似", 2), ("?餐", "类似", 1), ("早*", "不类似", 3)}
            Answer(c.Item1)
            Item(c.Item2).PerformClick()
            Assert.True(c.Item3 = t.Rows.Count, c.Item1)
        Next
    End Sub

    <Fact>
    Public Sub J59_filter_menu_fits_the_selected_column()
        AddRow("流水账", "流水账类型", 5, "收入", 10.0)
        AddRow("系统表列表", "表名称", "流水账", "装载", True)
        Dim filter = CType(Item("Filter"), ToolStripMenuItem)
        ' Position is set again after the Enter event, so the grid has no current row when the
        ' menu opens and Filter is disabled.
        Tables("系统表列表").Position = -1
        BaseMainForm.TableArea.SelectedTab = BaseMainForm.TableArea.TabPages("系统表列表")
        Fire(Tables("系统表列表").Grid, "Enter")
        Tables("系统表列表").Position = -1
        CType(Item("表格"), ToolStripDropDownButton).ShowDropDown()
        Assert.False(filter.Enabled)
        CType(Item("表格"), ToolStripDropDownButton).HideDropDown()
        SelectCell("系统表列表", 0, "装载")
        filter.ShowDropDown()
        ' For a Boolean column the true and status filters are shown and Equal is hidden.
        Assert.True(Item("FilterTrue").Available)
        Assert.False(Item("Equal").Available)
        Assert.True(Item("StatusFilter").Available)
        filter.HideDropDown()
        SelectCell("流水账", 0, "备注")
        filter.ShowDropDown()
        ' On an empty text cell, Equal becomes "equals blank" and the number-only "More" is
        ' hidden.
        Assert.Equal("等于空白", Item("Equal").Text)
        Assert.False(Item("More").Available)
        Assert.True(Item("StringFilter").Available)
        filter.HideDropDown()
        SelectCell("流水账", 0, "收入")
        filter.ShowDropDown()
        Assert.Equal("大于 10", Item("More").Text)
        Assert.Equal("数值筛选", Item("ValueFilter").Text)
        filter.HideDropDown()
    End Sub

    <Fact>
    Public Sub J60_outside_programs_and_links_are_handed_to_the_system()
        For Each pair In {({"加入到群", "tencent://message/?uin=10000000"}), ({"联系我们", "mailto:service@company.example"}), ({"官方网站", "http://www.company.example"}),
                          ({"科学计算器_90", "calc.exe"}), ({"Word文本_204", "WINWORD.EXE"}), ({"Excel表格_205", "Excel.exe"}), ({"Notepad文本_206", "Notepad.exe"})}
            Item(pair(0)).PerformClick()
            ' Process.Started records each launch target, so the last entry shows what the click
            ' handed to the system.
            Assert.Equal(pair(1), Foxtable.Process.Started.Last())
        Next
    End Sub

    <Fact>
    Public Sub J3_J61_rows_typed_in_the_grids_are_saved_when_the_program_ends()
        Fire(Tables("账户名称").Grid, "Enter")
        Item("新增行").PerformClick()
        TypeInto("账户名称", 0, "账户名称", "钱包")
        TypeInto("账户名称", 0, "当前金额", "100")
        Fire(Tables("流水账").Grid, "Enter")
        Item("新增行").PerformClick()
        ' 收入 50 on the 钱包 account, saved at exit, must raise its 100 balance to 150 after the
        ' restart.
        For Each cell In {({"流水账类型", "0"}), ({"账户名称", "钱包"}), ({"收入", "50"})}
            TypeInto("流水账", 0, cell(0), cell(1))
        Next
        Item("退出系统").PerformClick()
        Start.Startup(ProjectPath)
        Assert.Equal(150.0, DataTables("账户名称").Find("[账户名称] = '钱包'")("当前金额"))
        Assert.Equal(50.0, DataTables("流水账").Find("[账户名称] = '钱包'")("收入"))
    End Sub

    <Fact>
    Public Sub J61_help_update_compact_and_exit()
        Item("帮助").PerformClick()
        Assert.Equal("", LastHelpPage)
        ' The queued OK answers the update dialog before the message is checked.
        Answer(DialogResult.OK)
        Item("项目更新").PerformClick()
        Assert.Equal("当前已是最新版本。", Messages.Last())
        DataTables("词典").DeleteFor("")
        DataTables("词典").Save()
        Item("压缩项目").PerformClick()
        ' The main window is kept in a local, so the assertion checks the same instance that exit
        ' disposed.
        Dim main = BaseMainForm
        Item("退出系统").PerformClick()
        Assert.True(main.IsDisposed)
    End Sub
End Class

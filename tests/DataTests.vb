Imports Foxtable
Imports Xunit

''' <summary>The table events of 001, 002 and 003, the loading of the tables, and the named functions
''' that work on the data, through the project opened as the start opens it.</summary>
Public Class DataTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test here starts from a
    ''' project opened afresh rather than from rows that another test left behind.
    ''' </summary>
    Public Sub New()
        OpenProject()
    End Sub

    ''' <summary>
    ''' Adds one 账户名称 row with the given name and 当前金额 and saves it at once. The row is returned so
    ''' that a test can later rename it or read it, and that change fires the table's own code.
    ''' </summary>
    Private Shared Function AddAccount(name As String, balance As Double) As Foxtable.DataRow
        Dim r = DataTables("账户名称").AddNew()
        r("账户名称") = name
        r("当前金额") = balance
        r.Save()
        Return r
    End Function

    ''' <summary>
    ''' Adds and saves one 流水账 row. The tests below show how the numeric type moves balances: 0 and
    ''' 2 add 收入 to 账户名称, 1 and 3 subtract 支出 from it, and 4 takes 支出 from 账户名称 and adds 收入 to the
    ''' account named in 收支基本类型. Types above 4 change nothing. 收入支出类型 is left empty unless kind is
    ''' given.
    ''' </summary>
    Private Shared Function AddEntry(type As Integer, account As String, baseType As String, income As Double, expense As Double, Optional kind As String = "") As Foxtable.DataRow
        Dim r = DataTables("流水账").AddNew()
        r("流水账类型") = type
        r("账户名称") = account
        r("收支基本类型") = baseType
        r("收入支出类型") = kind
        r("收入") = income
        r("支出") = expense
        r.Save()
        Return r
    End Function

    ''' <summary>
    ''' Finds the single account row by name with an SQL query and returns its 当前金额. DataRows(0)
    ''' throws when nothing matches, so the account must already exist.
    ''' </summary>
    Private Shared Function Balance(account As String) As Double
        Return CDbl(Query("Select [当前金额] From {账户名称} Where [账户名称] = '" & account & "'").DataRows(0)("当前金额"))
    End Function

    ''' <summary>
    ''' The first status-bar item must match the pattern four-digit year 年, two-digit month 月, day
    ''' 日, then a two-digit hh:mm:ss time, with nothing before or after. The first node of the
    ''' navigation tree must be the root 所有联系人.
    ''' </summary>
    <Fact>
    Public Sub J0_start_shows_the_main_window_with_title_status_time_and_navigation()
        Assert.True(BaseMainForm.Visible)
        Assert.StartsWith("欢迎使用", BaseMainForm.Text)
        Assert.Matches("^\d{4}年\d{2}月\d{2}日 \d{2}:\d{2}:\d{2}$", BaseMainForm.StatusBar.Items(0).Text)
        Assert.True(Forms("系统导航窗口").Opened)
        Assert.Equal("所有联系人", CType(Forms("系统导航窗口").Controls("通讯录树"), WinForm.TreeView).Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub J6_tables_cancelled_at_load_are_not_loaded()
        ' Passing the name as the assert message shows which table was loaded when it should not
        ' have been.
        For Each name In {"民族表", "行政区域", "公司信息", "表列宽设置"}
            Assert.False(DataTables.Contains(name), name)
        Next
        Assert.True(DataTables.Contains("流水账"))
        Assert.True(DataTables.Contains("通讯录"))
    End Sub

    <Fact>
    Public Sub J1_renaming_an_account_renames_its_ledger_entries()
        ' Three entries point at 现金A: one through 账户名称, and a type 4 and a type 1 entry through
        ' 收支基本类型. The assertions after the rename show that only the first two follow it.
        Dim a = AddAccount("现金A", 0)
        AddEntry(0, "现金A", "", 10, 0)
        AddEntry(4, "银行B", "现金A", 5, 5)
        AddEntry(1, "银行B", "现金A", 0, 3)
        ' The column is assigned but never saved. The rename still reaches the ledger entries, so
        ' it acts on the column change itself. The type 1 entry keeps 现金A because 收支基本类型 is
        ' treated as an account only for transfers.
        a("账户名称") = "现金C"
        Assert.Equal(1, Query("Select * From {流水账} Where [账户名称] = '现金C'").DataRows.Count)
        Assert.Equal(1, Query("Select * From {流水账} Where [收支基本类型] = '现金C' And [流水账类型] = 4").DataRows.Count)
        Assert.Equal(1, Query("Select * From {流水账} Where [收支基本类型] = '现金A' And [流水账类型] = 1").DataRows.Count)
        Assert.Equal(0, Query("Select * From {流水账} Where [账户名称] = '现金A'").DataRows.Count)
    End Sub

    <Fact>
    Public Sub J1_an_account_renamed_in_the_grid_stays_renamed_when_a_loaded_entry_is_saved()
        AddAccount("工资卡", 1000)
        AddEntry(0, "工资卡", "", 50, 0)
        ' TypeInto returns True here, so the grid accepted the edit. The rename must already reach
        ' the stored entry before any further save.
        Assert.True(TypeInto("账户名称", 0, "账户名称", "招行卡"))
        Assert.Equal("招行卡", Query("Select [账户名称] From {流水账}").DataRows(0)("账户名称"))
        ' The entry was loaded while it still held 工资卡. Saving it after an unrelated edit to 备注
        ' must not write the old account name back over the rename.
        TypeInto("流水账", 0, "备注", "加班")
        DataTables("流水账").Save()
        Assert.Equal("招行卡", Query("Select [账户名称] From {流水账}").DataRows(0)("账户名称"))
        Assert.Equal("加班", Query("Select [备注] From {流水账}").DataRows(0)("备注"))
    End Sub

    <Fact>
    Public Sub J2_renaming_a_type_renames_only_entries_of_its_base_type()
        Dim t = DataTables("收入支出类型").AddNew()
        t("收入支出类型") = "工资"
        t("基本类型") = "收入"
        t.Save()
        ' Both entries carry 工资, but only the first has the base type 收入 that matches the type
        ' row. The rename therefore reaches only that entry, and the 其他 entry keeps 工资.
        AddEntry(0, "现金", "收入", 1, 0, "工资")
        AddEntry(0, "现金", "其他", 1, 0, "工资")
        t("收入支出类型") = "薪水"
        Assert.Equal(1, Query("Select * From {流水账} Where [收入支出类型] = '薪水' And [收支基本类型] = '收入'").DataRows.Count)
        Assert.Equal(1, Query("Select * From {流水账} Where [收入支出类型] = '工资' And [收支基本类型] = '其他'").DataRows.Count)
        ' Changing the type's 基本类型 rewrites 收支基本类型 on the entries that now carry 薪水. The entry
        ' under 其他 is left as it was.
        t("基本类型") = "收益"
        Assert.Equal(1, Query("Select * From {流水账} Where [收入支出类型] = '薪水' And [收支基本类型] = '收益'").DataRows.Count)
        Assert.Equal(1, Query("Select * From {流水账} Where [收支基本类型] = '其他'").DataRows.Count)
    End Sub

    <Fact>
    Public Sub J3_an_entry_moves_its_account_on_add_edit_and_delete()
        AddAccount("钱包", 100)
        ' Worked numbers: the account starts at 100, so adding income of 50 gives 150. Raising the
        ' income to 80 applies only the difference of 30, which gives 180. Deleting and saving
        ' takes the whole 80 back off, which returns 100.
        Dim r = AddEntry(0, "钱包", "", 50, 0)
        Assert.Equal(150, Balance("钱包"))
        r("收入") = 80
        r.Save()
        Assert.Equal(180, Balance("钱包"))
        r.Delete()
        r.Save()
        Assert.Equal(100, Balance("钱包"))
        Assert.Equal(0, Query("Select * From {流水账}").DataRows.Count)
        ' A draft that is never saved and is then deleted must not move the balance, because it
        ' was never counted.
        Dim draft = DataTables("流水账").AddNew()
        draft("流水账类型") = 0
        draft("账户名称") = "钱包"
        draft("收入") = 40
        draft.Delete()
        Assert.Equal(100, Balance("钱包"))
    End Sub

    <Theory>
    <InlineData(0, 130)>
    <InlineData(1, 70)>
    <InlineData(2, 130)>
    <InlineData(3, 70)>
    Public Sub J3_each_type_adds_income_or_subtracts_expense(type As Integer, expected As Double)
        AddAccount("钱包", 100)
        ' Both columns hold 30, so the type alone decides the result: types 0 and 2 give 100 + 30
        ' = 130, and types 1 and 3 give 100 − 30 = 70. Deleting without a save still brings the
        ' balance back to 100.
        Dim r = AddEntry(type, "钱包", "", 30, 30)
        Assert.Equal(expected, Balance("钱包"))
        r.Delete()
        Assert.Equal(100, Balance("钱包"))
    End Sub

    <Fact>
    Public Sub J3_a_transfer_moves_both_accounts()
        AddAccount("A", 100)
        AddAccount("B", 10)
        ' A transfer of 40 takes A from 100 to 60 and B from 10 to 50. Raising both amounts to 50
        ' undoes the old 40 and applies the new amount, which gives A 50 and B 60.
        Dim r = AddEntry(4, "A", "B", 40, 40)
        Assert.Equal({60.0, 50.0}, {Balance("A"), Balance("B")})
        r("支出") = 50
        r("收入") = 50
        r.Save()
        Assert.Equal({50.0, 60.0}, {Balance("A"), Balance("B")})
        AddAccount("C", 0)
        ' Pointing the transfer at C takes the 50 back out of B, which returns B to 10, and adds
        ' it to C. Deleting the entry then restores all three opening balances.
        r("收支基本类型") = "C"
        r.Save()
        Assert.Equal({50.0, 10.0, 50.0}, {Balance("A"), Balance("B"), Balance("C")})
        r.Delete()
        Assert.Equal({100.0, 10.0, 0.0}, {Balance("A"), Balance("B"), Balance("C")})
    End Sub

    <Fact>
    Public Sub J3_moving_an_entry_to_another_account_moves_its_amount()
        AddAccount("A", 100)
        AddAccount("B", 100)
        ' A starts at 100, gains 30 and loses 20, ending at 110, while B stays at 100. Moving both
        ' entries to B undoes them on A, back to 100, and replays them on B, giving 110.
        Dim income = AddEntry(0, "A", "", 30, 0)
        Dim expense = AddEntry(1, "A", "", 0, 20)
        income("账户名称") = "B"
        expense("账户名称") = "B"
        ' The entries themselves are not saved. Saving 账户名称 is what lets Balance's query see the
        ' moved amounts.
        DataTables("账户名称").Save()
        Assert.Equal({100.0, 110.0}, {Balance("A"), Balance("B")})
    End Sub

    <Fact>
    Public Sub J3_unknown_accounts_and_types_above_4_leave_balances_alone()
        AddAccount("A", 100)
        ' An entry for an account that does not exist raises no error. A transfer from an unknown
        ' account leaves its target A untouched as well.
        AddEntry(0, "无此账户", "", 30, 0)
        AddEntry(4, "无此账户", "A", 30, 30)
        ' Type 5 is above the handled range. Adding it, editing it and deleting it must all leave
        ' A at 100.
        Dim r = AddEntry(5, "A", "", 30, 30)
        r("收入") = 60
        r.Save()
        r.Delete()
        Assert.Equal(100, Balance("A"))
    End Sub

    <Fact>
    Public Sub J8_lowest_free_node_number()
        ' The function returns the lowest node number not yet in use. The opened project holds
        ' contact nodes 0 and 1, so 2 is returned. An unsaved new contact that takes 3 still
        ' leaves 2 free. In 备忘录, taking 2 moves the answer to 3.
        Assert.Equal(2, CInt(Functions.Execute("计算最大节点编号")))
        Dim r = DataTables("通讯录").AddNew()
        r("节点编号") = 3
        Assert.Equal(2, CInt(Functions.Execute("计算最大节点编号")))
        r = DataTables("备忘录").AddNew()
        r("节点编号") = 2
        Assert.Equal(3, CInt(Functions.Execute("计算备忘录最大节点编号")))
    End Sub

    <Fact>
    Public Sub J9_copying_a_memo_folder_copies_its_subtree_and_content()
        ' Folder 2 holds a note (3) and a subfolder (4), and the subfolder holds 深处 (5). Folder 6
        ' is the empty target. Only the note gets stored content, which is written from a
        ' temporary file.
        AddNode("备忘录", 2, 0, "0", "旧文件夹")
        Dim leaf = AddNode("备忘录", 3, 2, "1", "便条")
        AddNode("备忘录", 4, 2, "0", "子文件夹")
        AddNode("备忘录", 5, 4, "1", "深处")
        AddNode("备忘录", 6, 0, "0", "新文件夹")
        Dim content = IO.Path.GetTempFileName()
        IO.File.WriteAllText(content, "{\rtf1 便条内容}")
        leaf.SQLInsertFile("备忘录内容", content)
        Dim tree As New WinForm.TreeView
        Dim target = tree.Nodes.Add("6", "新文件夹", "")
        ' The copy goes under 6 and gets new node numbers. The tree node passed in receives one
        ' child per copied row, and the child nodes are nested the same way as the rows.
        Functions.Execute("复制备忘录子节点", 2, 6, target)
        ' Sorting by name puts 便条 before 子文件夹. copies(1) is therefore the copied subfolder, and
        ' the copy of 深处 must hang under its new number.
        Dim copies = Query("Select * From {备忘录} Where [父节点编号] = 6 Order By [节点名称]").DataRows
        Assert.Equal({"便条", "子文件夹"}, copies.Select(Function(c) CStr(c("节点名称"))).ToArray())
        Assert.Equal(1, Query("Select * From {备忘录} Where [节点名称] = '深处' And [父节点编号] = " & copies(1)("节点编号")).DataRows.Count)
        ' The query matches both the original note and its copy. The second match must be the copy
        ' under 6, so the content was copied byte for byte.
        Assert.Equal(6, Query("Select * From {备忘录} Where [节点名称] = '便条' And [备忘录内容] = (Select [备忘录内容] From {备忘录} Where [节点编号] = 3)").DataRows(1)("父节点编号"))
        Assert.Equal(2, target.Nodes.Count)
        Assert.Equal("深处", target.Nodes(1).Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub J9_memos_without_content_are_copied_empty()
        AddNode("备忘录", 2, 0, "0", "文件夹")
        AddNode("备忘录", 3, 2, "1", "空便条一")
        AddNode("备忘录", 4, 2, "1", "空便条二")
        AddNode("备忘录", 5, 0, "0", "目标")
        Functions.Execute("复制备忘录子节点", 2, 5, New WinForm.TreeView().Nodes.Add("5", "目标", ""))
        Dim copies = Query("Select * From {备忘录} Where [父节点编号] = 5").DataRows
        Assert.Equal(2, copies.Count)
        ' A copied memo that had no content may come out either null or as a zero-length byte
        ' array, and both are accepted.
        Assert.All(copies, Sub(c) Assert.True(c.IsNull("备忘录内容") OrElse CType(c("备忘录内容"), Byte()).Length = 0))
    End Sub

    <Fact>
    Public Sub J9_copying_a_contact_folder_numbers_the_copies_anew()
        AddNode("通讯录", 2, 0, "0", "朋友")
        AddNode("通讯录", 3, 2, "1", "张三")
        AddNode("通讯录", 4, 0, "0", "同学")
        Dim tree As New WinForm.TreeView
        Dim target = tree.Nodes.Add("4", "同学", "")
        ' Numbers 0 to 4 are taken, so the single copied contact gets 5. The new tree node is
        ' named after that number.
        Functions.Execute("复制子节点", 2, 4, target)
        Dim copy = DataTables("通讯录").Find("[父节点编号] = 4")
        Assert.Equal("张三", copy("节点名称"))
        Assert.Equal(5, CInt(copy("节点编号")))
        Assert.Equal("5", target.Nodes(0).Name)
    End Sub

    <Fact>
    Public Sub J10_deleting_a_folder_deletes_its_subtree()
        AddNode("通讯录", 2, 0, "0", "朋友")
        AddNode("通讯录", 3, 2, "1", "张三")
        AddNode("通讯录", 4, 2, "0", "同事")
        AddNode("通讯录", 5, 4, "1", "李四")
        AddNode("通讯录", 6, 0, "1", "王五")
        Dim tree As New WinForm.TreeView
        Dim folder = tree.Nodes.Add("2", "朋友", "")
        folder.Nodes.Add("3", "张三", "")
        folder.Nodes.Add("4", "同事", "").Nodes.Add("5", "李四", "")
        tree.Nodes.Add("", "无编号", "")
        ' Deleting folder 2 removes 2, 3, 4 and the nested 5 from the table. 0, 1 and 6 remain.
        ' The folder's own tree node leaves the tree, and only the unnumbered node is left.
        Functions.Execute("删除子节点", folder, DataTables("通讯录"))
        Assert.Equal({0L, 1L, 6L}, Query("Select [节点编号] From {通讯录} Order By [节点编号]").DataRows.Select(Function(r) CLng(r("节点编号"))).ToArray())
        Assert.Equal(1, tree.Nodes.Count)
        ' A node with an empty name matches no row. The call still returns True and does not touch
        ' the tree.
        Assert.True(CBool(Functions.Execute("删除子节点", tree.Nodes(0), DataTables("通讯录"))))
        Assert.Equal(1, tree.Nodes.Count)
    End Sub

    <Fact>
    Public Sub J11_search_text_is_rebuilt_from_the_row()
        Dim r = AddNode("通讯录", 2, 0, "1", "张三")
        r("性别") = "男"
        r("生日") = New Date(1990, 1, 2)
        r("手机") = "13800000000"
        r("全部字段内容") = "旧的"
        ' The old text is replaced, not appended to. Each filled field is added after a single
        ' space, which gives the result its leading space, and the birthday is written as
        ' yyyy年MM月dd日.
        Functions.Execute("更新通讯录全部字段内容", r)
        Assert.Equal(" 张三 男 1990年01月02日 13800000000", r("全部字段内容"))
        Dim m = AddNode("备忘录", 2, 0, "1", "标题")
        m("备忘录文本内容") = "内容"
        Functions.Execute("更新备忘录全部字段内容", m)
        Assert.Equal(" 标题 内容", m("全部字段内容"))
        ' Nothing passed in place of a row makes the function return False instead of throwing.
        Assert.False(CBool(Functions.Execute("更新通讯录全部字段内容", New Object() {Nothing})))
    End Sub

    <Fact>
    Public Sub J12_an_Access_file_is_connected_and_closed()
        Dim file = IO.Path.Combine(ProjectPath, "其他.mdb")
        ' The project's own database file is copied under an .mdb name, so that the connection has
        ' a real database to open with rows in its 通讯录.
        IO.File.Copy(ProjectPath & "Data.db", file)
        Assert.True(CBool(Functions.Execute("连接Access数据库文件", "其他库", file, "")))
        Assert.True(Connections.Contains("其他库"))
        DataTables.Load("公司信息")
        ' 公司信息 is moved onto the new connection, so that closing the source must also take this
        ' table and its tab away.
        DataTables("公司信息").ChangeConnection("其他库")
        Dim cmd As New SQLCommand With {.ConnectionName = "其他库", .CommandText = "Select * From {通讯录}"}
        Assert.Equal(2, cmd.ExecuteReader().DataRows.Count)
        ' The OK reply answers the prompt raised while the data source is being closed.
        Answer(DialogResult.OK)
        Functions.Execute("系统_关闭数据源", "其他库")
        Assert.False(Connections.Contains("其他库"))
        Assert.False(DataTables.Contains("公司信息"))
        Assert.False(BaseMainForm.TableArea.TabPages.ContainsKey("公司信息"))
    End Sub

    <Fact>
    Public Sub J12_missing_files_and_SQL_Server_end_without_a_connection()
        ' The No reply given for the missing file ends the call with False, and no connection is
        ' left behind.
        Answer(DialogResult.No)
        Assert.False(CBool(Functions.Execute("连接Access数据库文件", "丢失库", ProjectPath & "无此文件.mdb", "")))
        Assert.False(Connections.Contains("丢失库"))
        Dim notDatabase = IO.Path.Combine(ProjectPath, "坏.mdb")
        IO.File.WriteAllText(notDatabase, "这不是数据库")
        Answer(DialogResult.OK)
        ' A file that is not a database fails on connecting. That failure is reported with the
        ' fixed message checked on the next line.
        Assert.False(CBool(Functions.Execute("连接Access数据库文件", "坏库", notDatabase, "")))
        Assert.Equal("数据库连接错误,请重新设置!", Messages.Last())
        Answer(DialogResult.OK, DialogResult.OK)
        ' The server cannot be reached, so two OK replies are queued for the prompts along the
        ' way. The password argument must not appear in any message that is shown.
        Assert.False(CBool(Functions.Execute("连接SQLServer数据库文件", "服务器库", "localhost", "库", "sa", "秘密")))
        Assert.False(Connections.Contains("服务器库"))
        Assert.DoesNotContain(Messages, Function(m) m.Contains("秘密"))
    End Sub

    <Fact>
    Public Sub J13_startup_sets_the_global_variables()
        ' The title, a record limit of 100, an empty connection name and the first-run flag are
        ' all set by the startup code before any test runs.
        Assert.Equal("欢迎使用奕新精英商务助理", Vars("AppTitle"))
        Assert.Equal(100, Vars("Trial_Max_Record"))
        Assert.Equal("", Vars("AppDBConnectName"))
        Assert.Equal(True, Vars("bFirstRun"))
    End Sub

    <Fact>
    Public Sub J14_one_log_file_a_day()
        ' Levels 0 and 4 produce the two tags checked below. The third call uses a function name
        ' far longer than the padded field, so writing that entry must not fail.
        Functions.Execute("运行时_写日志", 0, "测试函数", "第一条")
        Functions.Execute("运行时_写日志", 4, "测试函数", "第二条")
        Functions.Execute("运行时_写日志", 1, "名字长过二十个字的函数用来测试日志对齐是否正常", "第三条")
        ' One file per day, named yyyyMMdd.txt under Log. The three calls above append to it in
        ' the order they were made.
        Dim log = IO.File.ReadAllText(ProjectPath & "Log/" & Format(Date.Today, "yyyyMMdd") & ".txt")
        Assert.Contains("[提示信息]", log)
        Assert.Contains("[严重错误]", log)
        Assert.Contains("第一条", log)
        Assert.True(log.IndexOf("第一条") < log.IndexOf("第二条") AndAlso log.IndexOf("第二条") < log.IndexOf("第三条"))
        ' The name field is padded to 20 characters: the four-character name plus 16 spaces,
        ' followed by the closing bracket.
        Assert.Contains("  [测试函数" & Space(16) & "] 第一条", log)
        Assert.DoesNotContain(ChrW(0).ToString(), log)
        ' The timestamp starts after the first character and is 20 characters long in this format.
        ' It must fall within one minute before now.
        Dim written = Date.ParseExact(log.Substring(1, 20), "yyyy年MM月dd日 HH:mm:ss", Nothing)
        Assert.InRange((Date.Now - written).TotalMinutes, 0, 1)
    End Sub
End Class

Imports Foxtable
Imports Xunit

''' <summary>The contact, memo and navigation windows: the events of 008 and 009, the trees, and the
''' handlers of 通讯录管理, 备忘录管理, the import form and the search forms, used as a user would.</summary>
Public Class ContactMemoTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test opens the project here before it
    ''' adds its own rows.
    ''' </summary>
    Public Sub New()
        OpenProject()
    End Sub

    ''' <summary>
    ''' Both the contact tree and the memo tree are looked up on the navigation window by control
    ''' name.
    ''' </summary>
    Private Shared Function NavTree(name As String) As WinForm.TreeView
        Return Forms("系统导航窗口").Controls(name)
    End Function

    Private Shared Function Button(form As String, name As String) As WinForm.Button
        Return Forms(form).Controls(name)
    End Function

    ''' <summary>
    ''' Position is moved before the grid event is raised, as a real click would move it. The named
    ''' event, CellClick by default, is then raised with column 0 and the same row index.
    ''' </summary>
    Private Shared Sub ClickRow(table As String, position As Integer, Optional eventName As String = "CellClick")
        Tables(table).Position = position
        Fire(Tables(table).Grid, eventName, New DataGridViewCellEventArgs(0, position))
    End Sub

    ''' <summary>
    ''' Only the name MemoText picks the box inside PanelMemo. Any other name returns MemoListText
    ''' from the first panel of the split window.
    ''' </summary>
    Private Shared Function MemoBox(name As String) As RichTextBox
        If name = "MemoText" Then Return Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
        Return Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
    End Function

    ''' <summary>
    ''' The folder row has index 1 and the leaf row index 0, yet the folder comes first. So the
    ''' loader orders by node type before node index.
    ''' </summary>
    <Fact>
    Public Sub J7_children_of_a_node_are_loaded_folders_first()
        AddNode("通讯录", 2, 0, "1", "张三", 0)
        AddNode("通讯录", 3, 0, "0", "朋友", 1)
        ' The loader gets parent id 0 and a node on a detached TreeView, so it runs without the
        ' navigation window. Each child's Name holds its node id as text, as the check on "3"
        ' shows.
        Dim target = New WinForm.TreeView().Nodes.Add("0", "所有联系人", "")
        Functions.Execute("载入通讯录子节点", 0, target)
        Assert.Equal({"朋友", "张三"}, target.Nodes.Select(Function(n) n.Text).ToArray())
        Assert.Equal("3", target.Nodes(0).Name)
        ' The memo loader is driven the same way, with a detached root and parent id 0.
        Dim memo = New WinForm.TreeView().Nodes.Add("0", "所有备忘录", "")
        AddNode("备忘录", 2, 0, "1", "便条")
        Functions.Execute("载入备忘录子节点", 0, memo)
        Assert.Equal("便条", memo.Nodes(0).Text)
    End Sub

    ''' <summary>
    ''' Node 3 lies under folder 2. The test calls the lookup before the expand step and only then
    ''' checks that the selected node is node 3 under its folder.
    ''' </summary>
    <Fact>
    Public Sub J16_a_contact_is_found_up_to_the_root_and_selected_in_the_tree()
        AddNode("通讯录", 2, 0, "0", "朋友")
        AddNode("通讯录", 3, 2, "1", "张三")
        Assert.True(CBool(Functions.Execute("递归查找父节点", 3)))
        Functions.Execute("展开通讯录节点")
        Assert.Equal("3", NavTree("通讯录树").SelectedNode.Name)
        Assert.Equal("朋友", NavTree("通讯录树").SelectedNode.ParentNode.Text)
        ' An id with no row makes the lookup return False.
        Assert.False(CBool(Functions.Execute("递归查找父节点", 99)))
        ' For memos only the resulting selection is checked, not the lookup's return value.
        AddNode("备忘录", 2, 0, "1", "便条")
        Functions.Execute("递归查找备忘录父节点", 2)
        Functions.Execute("展开备忘录节点")
        Assert.Equal("便条", NavTree("备忘录树").SelectedNode.Text)
    End Sub

    ''' <summary>
    ''' A click on a contact row selects the matching tree node. Raising CellBeginEdit directly must
    ''' leave the grid out of edit mode.
    ''' </summary>
    <Fact>
    Public Sub J5_clicking_a_contact_row_selects_its_node()
        AddNode("通讯录", 2, 0, "0", "朋友")
        AddNode("通讯录", 3, 2, "1", "张三")
        Forms("通讯录管理").Open()
        ClickRow("通讯录", Tables("通讯录").FindRow(DataTables("通讯录").Find("节点编号 = 3")))
        Assert.Equal("张三", NavTree("通讯录树").SelectedNode.Text)
        Dim e As New RowColEventArgs With {.Table = Tables("通讯录")}
        Dim grid = Tables("通讯录").Grid
        Fire(grid, "CellBeginEdit", New DataGridViewCellCancelEventArgs(0, 0))
        Assert.False(grid.IsCurrentCellInEditMode)
    End Sub

    ''' <summary>
    ''' Down only moves the tree selection and opens nothing. Enter and a double-click each raise
    ''' the open button once, so the count ends at 2.
    ''' </summary>
    <Fact>
    Public Sub J5_Enter_opens_the_contact_other_keys_only_locate_it()
        AddNode("通讯录", 2, 0, "1", "张三")
        Forms("通讯录管理").Open()
        Dim opened = 0
        ' Counts every Click raised on the open button, however it is raised.
        AddHandler Button("通讯录管理", "Btn_打开当前节点").Click, Sub() opened += 1
        Tables("通讯录").Position = Tables("通讯录").FindRow(DataTables("通讯录").Find("节点编号 = 2"))
        Fire(Tables("通讯录").Grid, "KeyUp", New System.Windows.Forms.KeyEventArgs(Keys.Down))
        ' Count and node text are packed into one object array, so a single Equal checks both.
        Assert.Equal({0, "张三"}, {CObj(opened), NavTree("通讯录树").SelectedNode.Text})
        Fire(Tables("通讯录").Grid, "KeyUp", New System.Windows.Forms.KeyEventArgs(Keys.Enter))
        Fire(Tables("通讯录").Grid, "CellDoubleClick", New DataGridViewCellEventArgs(0, 0))
        Assert.Equal(2, opened)
    End Sub

    ''' <summary>
    ''' The save button starts enabled and is turned off by the disabling button. Changing a field
    ''' of the current row turns it back on, together with the cancel button.
    ''' </summary>
    <Fact>
    Public Sub J5_a_changed_contact_turns_the_save_buttons_on()
        Forms("通讯录管理").Open()
        Assert.True(Button("通讯录管理", "Btn_保存").Enabled)
        Button("通讯录管理", "Btn_按钮不可用").PerformClick()
        Assert.False(Button("通讯录管理", "Btn_保存").Enabled)
        Assert.False(Button("通讯录管理", "Btn_其他信息取消").Enabled)
        Tables("通讯录").Current("手机") = "13900000000"
        Assert.True(Button("通讯录管理", "Btn_保存").Enabled)
        Assert.True(Button("通讯录管理", "Btn_其他信息取消").Enabled)
    End Sub

    ''' <summary>
    ''' Node 2 gets content loaded from a temp file, while node 3 gets none.
    ''' </summary>
    <Fact>
    Public Sub J4_moving_to_a_memo_loads_its_content_or_clears_it()
        Dim m = AddNode("备忘录", 2, 0, "1", "便条")
        AddNode("备忘录", 3, 0, "1", "空便条")
        Dim file = IO.Path.GetTempFileName()
        ' The file holds minimal RTF, and both boxes are expected to show only its plain text,
        ' hence the Trim.
        IO.File.WriteAllText(file, "{\rtf1\ansi memo text}")
        m.SQLInsertFile("备忘录内容", file)
        Forms("备忘录管理").Open()
        Tables("备忘录").Position = Tables("备忘录").FindRow(m)
        Assert.Equal("memo text", MemoBox("MemoText").Text.Trim())
        Assert.Equal("memo text", MemoBox("MemoListText").Text.Trim())
        ' A memo without stored content must leave MemoText empty.
        Tables("备忘录").Position = Tables("备忘录").FindRow(DataTables("备忘录").Find("节点编号 = 3"))
        Assert.Equal("", MemoBox("MemoText").Text)
        ' Moving back to the memo with content first refills the list box. The empty result after
        ' moving to position 0 therefore shows the box being cleared, not a box that was never
        ' filled.
        Tables("备忘录").Position = Tables("备忘录").FindRow(m)
        Tables("备忘录").Position = 0
        Assert.Equal("", MemoBox("MemoListText").Text)
    End Sub

    ''' <summary>
    ''' Clicking a leaf memo allows editing, enables the list box and selects its tree node.
    ''' Clicking its type "0" parent turns both off.
    ''' </summary>
    <Fact>
    Public Sub J4_clicking_a_memo_sets_edit_permission_by_its_type()
        AddNode("备忘录", 2, 0, "0", "文件夹")
        Dim leaf = AddNode("备忘录", 3, 2, "1", "便条")
        Forms("备忘录管理").Open()
        ClickRow("备忘录", Tables("备忘录").FindRow(leaf))
        Assert.True(Tables("备忘录").AllowEdit)
        Assert.True(MemoBox("MemoListText").Enabled)
        Assert.Equal("便条", NavTree("备忘录树").SelectedNode.Text)
        ClickRow("备忘录", Tables("备忘录").FindRow(DataTables("备忘录").Find("节点编号 = 2")))
        Assert.False(Tables("备忘录").AllowEdit)
        Assert.False(MemoBox("MemoListText").Enabled)
    End Sub

    ''' <summary>
    ''' Renaming the row enables save, and the next Down key turns save off while edits stay
    ''' allowed.
    ''' </summary>
    <Fact>
    Public Sub J4_keys_on_a_changed_memo_turn_the_save_buttons_off()
        Dim leaf = AddNode("备忘录", 2, 0, "1", "便条")
        Forms("备忘录管理").Open()
        Tables("备忘录").Position = Tables("备忘录").FindRow(leaf)
        Tables("备忘录").Current("节点名称") = "改过的便条"
        Assert.True(Button("备忘录管理", "保存").Enabled)
        Fire(Tables("备忘录").Grid, "KeyUp", New System.Windows.Forms.KeyEventArgs(Keys.Down))
        Assert.False(Button("备忘录管理", "保存").Enabled)
        Assert.True(Tables("备忘录").AllowEdit)
        ' Once the row is saved, a further Down key leaves the save button enabled.
        Tables("备忘录").Current.Save()
        Fire(Tables("备忘录").Grid, "KeyUp", New System.Windows.Forms.KeyEventArgs(Keys.Down))
        Assert.True(Button("备忘录管理", "保存").Enabled)
    End Sub

    ''' <summary>
    ''' The buttons are disabled first, so save being enabled afterwards can only come from the
    ''' typing.
    ''' </summary>
    <Fact>
    Public Sub J27_typing_in_a_memo_box_writes_the_memo_text()
        Dim leaf = AddNode("备忘录", 2, 0, "1", "便条")
        Forms("备忘录管理").Open()
        Tables("备忘录").Position = Tables("备忘录").FindRow(leaf)
        Button("备忘录管理", "按钮不可用").PerformClick()
        Dim box = MemoBox("MemoListText")
        ' The box gets focus before its text changes, matching a user typing into it.
        box.Focus()
        box.Text = "新的内容"
        Assert.Equal("新的内容", Tables("备忘录").Current("备忘录文本内容"))
        Assert.True(Button("备忘录管理", "保存").Enabled)
        Fire(box, "LinkClicked", New LinkClickedEventArgs("www.example.com"))
        Assert.Equal("http://www.example.com", Foxtable.Process.Started.Last())
        Fire(box, "LinkClicked", New LinkClickedEventArgs("https://example.com/a"))
        Assert.Equal("https://example.com/a", Foxtable.Process.Started.Last())
    End Sub

    ''' <summary>
    ''' Expanding the root loads the folder and the contact. The folder has no child rows yet still
    ''' gets one child node, while the contact gets none.
    ''' </summary>
    <Fact>
    Public Sub J29_expanding_a_tree_node_loads_its_children()
        AddNode("通讯录", 2, 0, "0", "朋友")
        AddNode("通讯录", 3, 0, "1", "张三")
        Dim root = NavTree("通讯录树").Nodes(0)
        root.Expand()
        Assert.Equal({"朋友", "张三"}, root.Nodes.Select(Function(n) n.Text).ToArray())
        Assert.Equal(1, root.Nodes(0).Nodes.Count)
        Assert.Equal(0, root.Nodes(1).Nodes.Count)
        AddNode("备忘录", 2, 0, "1", "便条")
        NavTree("备忘录树").Nodes(0).Expand()
        Assert.Equal("便条", NavTree("备忘录树").Nodes(0).Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub J29_right_click_sets_the_tree_menu_by_node()
        ' Indexes 0 and 1 put the folder first and the contact last among the root's children.
        ' That order drives which move items are enabled.
        AddNode("通讯录", 2, 0, "0", "朋友", 0)
        AddNode("通讯录", 3, 0, "1", "张三", 1)
        Dim tree = NavTree("通讯录树")
        tree.Nodes(0).Expand()
        Dim menu = ContextMenus("通讯录目录树菜单")
        ' For the last child, move up is on and move down is off. For the first child, the reverse
        ' holds.
        tree.SelectedNode = tree.Nodes(0).Nodes(1)
        Fire(tree, "MouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        Assert.True(menu.Items("删除联系人").Enabled)
        Assert.False(menu.Items("新增文件夹").Enabled)
        Assert.True(menu.Items("上移").Enabled)
        Assert.False(menu.Items("下移").Enabled)
        ' The menu is closed after each check, so the next Visible check reflects only the next
        ' MouseUp.
        menu.Strip.Close()
        tree.SelectedNode = tree.Nodes(0).Nodes(0)
        Fire(tree, "MouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        Assert.True(menu.Items("新增文件夹").Enabled)
        Assert.False(menu.Items("上移").Enabled)
        Assert.True(menu.Items("下移").Enabled)
        menu.Strip.Close()
        ' On the root, adding a contact is allowed and deleting a folder is not.
        tree.SelectedNode = tree.Nodes(0)
        Fire(tree, "MouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        Assert.True(menu.Strip.Visible)
        Assert.True(menu.Items("新增联系人").Enabled)
        Assert.False(menu.Items("删除文件夹").Enabled)
        menu.Strip.Close()
        Dim memoTree = NavTree("备忘录树")
        memoTree.SelectedNode = memoTree.Nodes(0)
        Fire(memoTree, "MouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        Assert.True(ContextMenus("备忘录目录树菜单").Strip.Visible)
        Assert.True(ContextMenus("备忘录目录树菜单").Items("新增备忘录").Enabled)
        ContextMenus("备忘录目录树菜单").Strip.Close()
    End Sub

    ''' <summary>
    ''' Node "9" is added to the tree by hand, so no memo row backs it.
    ''' </summary>
    <Fact>
    Public Sub J29_a_memo_node_without_a_row_shows_no_menu()
        Dim tree = NavTree("备忘录树")
        tree.Nodes(0).Expand()
        tree.SelectedNode = tree.Nodes(0).Nodes.Add("9", "孤儿", "")
        ' The answer is queued before the MouseUp, so the message box that reports the missing
        ' node returns OK.
        Answer(DialogResult.OK)
        Fire(tree, "MouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        Assert.Equal("没有找到NodeID:9", Messages.Last())
        Assert.False(ContextMenus("备忘录目录树菜单").Strip.Visible)
    End Sub

    ''' <summary>
    ''' Each of the three buttons must open the form of the same name.
    ''' </summary>
    <Fact>
    Public Sub J29_navigation_buttons_and_the_test_page()
        For Each f In {"家庭成员", "收入支出流水账", "历史收支统计分析"}
            Button("系统导航窗口", "Btn_" & f).PerformClick()
            Assert.True(Forms(f).Opened, f)
        Next
        Dim tab As WinForm.TabControl = Forms("系统导航窗口").Controls("Tab_功能页面")
        ' The test button adds a fourth tab page and embeds the test window in it. The page must
        ' be that window's grandparent and at least 250 wide.
        Button("系统导航窗口", "Btn_系统测试").PerformClick()
        Assert.Equal(4, tab.TabPages.Count)
        Assert.Equal("测试窗口", tab.SelectedPage.Text)
        Assert.True(Forms("测试窗口").Opened)
        Assert.Same(tab.SelectedPage, Forms("测试窗口").BaseForm.Parent.Parent)
        Assert.True(tab.SelectedPage.Width >= 250)
        ' After switching away, a second click adds no page and only selects index 3 again.
        tab.SelectedIndex = 0
        Button("系统导航窗口", "Btn_系统测试").PerformClick()
        Assert.Equal(4, tab.TabPages.Count)
        Assert.Equal(3, tab.SelectedIndex)
    End Sub

    ''' <summary>
    ''' The visible columns are compared by DataPropertyName in display order, so hidden columns
    ''' such as 备注 are left out.
    ''' </summary>
    <Fact>
    Public Sub J30_contact_form_loads_columns_provinces_cities_and_postal_code()
        AddNode("通讯录", 2, 0, "1", "张三")
        Forms("通讯录管理").Open()
        Assert.False(Tables("通讯录").Cols("备注").Visible)
        Assert.Equal(100, Tables("通讯录").Cols("手机").Width)
        Dim shown = Tables("通讯录").Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex)
        Assert.Equal({"节点类型", "节点名称", "手机", "电话", "单位名", "电子邮件"}, shown.Select(Function(c) c.DataPropertyName).ToArray())
        Dim f = Forms("通讯录管理")
        Tables("通讯录").Position = Tables("通讯录").FindRow(DataTables("通讯录").Find("节点编号 = 2"))
        Dim province As WinForm.ComboBox = f.Controls("Comb_家庭地址省")
        ' Entering the home province box also fills the company province box, which is expected to
        ' list 31 items.
        Fire(province, "Enter")
        Assert.Equal(31, f.Controls("Comb_公司地址省").Items.Count)
        province.SelectedIndex = province.Items.IndexOf("浙江省")
        Fire(province, "Validated")
        Dim city As WinForm.ComboBox = f.Controls("Comb_家庭地址市")
        ' Once 浙江省 is validated, the city list holds just one entry.
        Fire(city, "Enter")
        Assert.Equal("杭州市", city.ComboList)
        ' The postal code is cleared first, so the value seen afterwards comes from the city's
        ' Validated handler.
        f.Controls("Txt_家庭地址邮政编码").Value = Nothing
        city.SelectedIndex = 0
        Fire(city, "Validated")
        Assert.Equal("310000", f.Controls("Txt_家庭地址邮政编码").Value)
        Assert.Equal({"浙江省", "杭州市", "310000"}, {"家庭地址省", "家庭地址市", "家庭地址邮政编码"}.Select(Function(c) Tables("通讯录").Current(c)).ToArray())
        ' A province with no match leaves the city list empty.
        province.Value = "无此省"
        Fire(city, "Enter")
        Assert.Equal("", city.ComboList)
    End Sub

    ''' <summary>
    ''' The company row inserted here is what the company combo offers and copies from.
    ''' </summary>
    <Fact>
    Public Sub J30_nation_company_and_lunar_birthday()
        Query("Insert Into {公司信息} ([单位名], [单位电话]) Values ('某公司', '0571-1234')")
        AddNode("通讯录", 2, 0, "1", "张三")
        Forms("通讯录管理").Open()
        Dim f = Forms("通讯录管理")
        ClickRow("通讯录", Tables("通讯录").FindRow(DataTables("通讯录").Find("节点编号 = 2")))
        Dim nation As WinForm.ComboBox = f.Controls("Comb_民族")
        Fire(nation, "Enter")
        Assert.Equal(56, nation.Items.Count)
        Assert.StartsWith("汉族|蒙古族|回族|藏族", nation.ComboList)
        ' Index 2 is the third entry of the nation list. It reaches the row only after Validated
        ' fires.
        nation.SelectedIndex = 2
        Fire(nation, "Validated")
        Assert.Equal("回族", Tables("通讯录").Current("民族"))
        Dim company As WinForm.ComboBox = f.Controls("Comb_单位")
        Fire(company, "Enter")
        ' Choosing a company copies its phone into the row at once, with no Validated event.
        company.SelectedIndex = 0
        Assert.Equal("0571-1234", Tables("通讯录").Current("单位电话"))
        ' With the checkbox on, an entered 2023-02-01 is expected to give 生日 2023-03-22. 农历生日
        ' keeps the date as entered.
        f.Controls("ChkBox_闰月").Checked = True
        f.Controls("Txt_农历生日").Value = New Date(2023, 2, 1)
        Fire(f.Controls("Txt_农历生日"), "Validated")
        Assert.Equal(New Date(2023, 3, 22), Tables("通讯录").Current("生日"))
        Assert.Equal(New Date(2023, 2, 1), Tables("通讯录").Current("农历生日"))
    End Sub

    ''' <summary>
    ''' Two leaf contacts with indexes 0 and 1 under the root.
    ''' </summary>
    <Fact>
    Public Sub J30_moving_a_contact_node_saves_the_new_order()
        AddNode("通讯录", 2, 0, "1", "甲", 0)
        AddNode("通讯录", 3, 0, "1", "乙", 1)
        Dim tree = NavTree("通讯录树")
        tree.Nodes(0).Expand()
        Forms("通讯录管理").Open()
        tree.SelectedNode = tree.Nodes(0).Nodes(1)
        Button("通讯录管理", "Btn_上移").PerformClick()
        Assert.Equal({"乙", "甲"}, tree.Nodes(0).Nodes.Select(Function(n) n.Text).ToArray())
        ' The stored index is read back through a query, so the check covers the database and not
        ' only the tree.
        Assert.Equal(0, CInt(Query("Select * From {通讯录} Where [节点编号] = 3").DataRows(0)("节点索引")))
        ' The node is already first, so a second move up changes nothing.
        Button("通讯录管理", "Btn_上移").PerformClick()
        Assert.Equal("乙", tree.Nodes(0).Nodes(0).Text)
        ' Moving down restores the order and stores index 1 again.
        Button("通讯录管理", "Btn_下移").PerformClick()
        Assert.Equal({"甲", "乙"}, tree.Nodes(0).Nodes.Select(Function(n) n.Text).ToArray())
        Assert.Equal(1, CInt(Query("Select * From {通讯录} Where [节点编号] = 3").DataRows(0)("节点索引")))
        ' Moving the root down leaves it in place.
        tree.SelectedNode = tree.Nodes(0)
        Button("通讯录管理", "Btn_下移").PerformClick()
        Assert.Equal("所有联系人", tree.Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub J30_Down_key_opens_a_combo_and_chooses_its_first_item()
        Forms("通讯录管理").Open()
        Dim combo As WinForm.ComboBox = Forms("通讯录管理").Controls("Comb_民族")
        combo.ComboList = "汉族|回族"
        combo.SelectedIndex = 1
        ' A key other than Down leaves the selection and the list unchanged.
        Fire(combo, "KeyDown", New System.Windows.Forms.KeyEventArgs(Keys.A))
        Assert.Equal(1, combo.SelectedIndex)
        Assert.False(combo.DroppedDown)
        Fire(combo, "KeyDown", New System.Windows.Forms.KeyEventArgs(Keys.Down))
        Assert.Equal(0, combo.SelectedIndex)
        Assert.True(combo.DroppedDown)
        ' Closes the list the Down key opened.
        combo.DroppedDown = False
    End Sub

    <Fact>
    Public Sub J30_typing_writes_the_value_to_the_current_contact()
        AddNode("通讯录", 2, 0, "1", "张三")
        Forms("通讯录管理").Open()
        Tables("通讯录").Position = Tables("通讯录").FindRow(DataTables("通讯录").Find("节点编号 = 2"))
        ' Setting Text on the name box writes the current row directly. The phone box is checked
        ' after a KeyUp is raised on it.
        Forms("通讯录管理").Controls("Txt_节点名称").Text = "张三丰"
        Assert.Equal("张三丰", Tables("通讯录").Current("节点名称"))
        Forms("通讯录管理").Controls("Txt_手机").Text = "13700000000"
        Fire(Forms("通讯录管理").Controls("Txt_手机"), "KeyUp", New System.Windows.Forms.KeyEventArgs(Keys.D0))
        Assert.Equal("13700000000", Tables("通讯录").Current("手机"))
    End Sub

    ''' <summary>
    ''' The enabling and disabling buttons toggle the cancel button. A double-click on the list box
    ''' copies its text into MemoText.
    ''' </summary>
    <Fact>
    Public Sub J31_memo_buttons_and_list_text_to_memo()
        Forms("备忘录管理").Open()
        Button("备忘录管理", "按钮不可用").PerformClick()
        Assert.False(Button("备忘录管理", "附件信息取消").Enabled)
        Button("备忘录管理", "按钮可用").PerformClick()
        Assert.True(Button("备忘录管理", "附件信息取消").Enabled)
        MemoBox("MemoListText").Text = "list text"
        Fire(MemoBox("MemoListText"), "DoubleClick")
        Assert.Equal("list text", MemoBox("MemoText").Text.Trim())
    End Sub

    <Fact>
    Public Sub J32_import_form_builds_its_table_and_adds_rows_only_with_a_file_and_sheet()
        Forms("通讯录导入").Open()
        Dim f = Forms("通讯录导入")
        Dim t As Foxtable.Table = f.Controls("TblImport").Table
        Assert.Equal({"来源字段", "接收字段"}, t.Cols.Select(Function(c) c.Name).ToArray())
        ' With no file and no sheet chosen, adding does nothing. With both set, one row is added.
        f.Controls("Btn_添加").PerformClick()
        Assert.Equal(0, t.Rows.Count)
        f.Controls("Txt_导入文件").Text = "通讯录.xls"
        f.Controls("Comb_表单").Text = "Sheet1"
        f.Controls("Btn_添加").PerformClick()
        Assert.Equal(1, t.Rows.Count)
        ' Help is expected to open the import page under the contact help folder.
        f.Controls("Btn_帮助").PerformClick()
        Assert.Equal("通讯录使用说明\通讯录导入.htm", LastHelpPage)
    End Sub

    <Fact>
    Public Sub J33_search_forms_list_the_searchable_columns()
        ' The field list starts on its first entry. The result table shows 〓 as the caption of the
        ' node type column.
        Forms("通讯录搜索").Open()
        Dim field As WinForm.ComboBox = Forms("通讯录搜索").Controls("搜索字段组合框")
        Assert.Equal("所有字段|姓名|手机|电话|单位|电子邮件|备注", field.ComboList)
        Assert.Equal(0, field.SelectedIndex)
        Assert.Equal("〓", DataTables("通讯录搜索_搜索结果表").DataCols("节点类型").Caption)
        ' The memo search form lists its own fields and stretches the last column of its result
        ' table.
        Forms("备忘录搜索").Open()
        Assert.Equal("所有字段|标题|内容|更新日期", Forms("备忘录搜索").Controls("搜索字段组合框").ComboList)
        Assert.True(Tables("备忘录搜索_搜索结果表").ExtendLastCol)
    End Sub
End Class

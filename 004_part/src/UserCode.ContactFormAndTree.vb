' Event handlers for several forms. A province-to-county combo chain loads the 行政区域 table on
' demand and copies a county's 邮编 into an empty zip-code box. A directory tree of 通讯录 rows is
' filled lazily by 父节点编号. A right-click handler enables entries of the 通讯录目录树菜单 context menu by
' node id and node type before showing it. The remaining handlers forward to a named button's
' PerformClick, close the form, print a chart, or fill a form's controls on load. Option Compare
' Text makes every string = and string Select Case here compare without regard to case.
Option Compare Text

Imports System.Data.OleDb
Imports Foxtable
Imports Foxtable.Entity
Imports Foxtable.Lib
Imports Foxtable.WinForm
Imports Foxtable.ControlTemplate
Imports 奕新精英商务助理.Form
Imports 奕新精英商务助理.Public


Partial Public Module UserCode

    ''' <summary>
    ''' On the Down arrow key, opens the sender combo's list and, when the list has any items,
    ''' selects the first so the arrow keys can move on from there; every other key is ignored.
    ''' </summary>
    Public Sub AEiA5zEzVUwdhYfCV(ByVal e As Foxtable.ControlKeyEventArgs)
        If e.KeyCode = Windows.Forms.Keys.Down Then
            e.Sender.OpenDropDown()
            If e.Sender.Items.Count > 0 Then
                e.Sender.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refills the county/city combo from 行政区域 rows whose 省 matches the province combo, sorted by
    ''' _Identify. The early exit comes before Items.Clear, so with no province chosen the old list
    ''' stays as it was.
    ''' </summary>
    Public Sub A9tgwIuGUjTPCXBrx(ByVal e As Foxtable.ControlEventArgs)
        Dim Cmb_Prov As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_家庭地址省"), Cmb_City As Foxtable.WinForm.ComboBox = e.Sender
        Dim ProvName As String = Cmb_Prov.Value

        If ProvName = "" Then Exit Sub
        Cmb_City.Items.Clear()
        Dim DTBName As String = "行政区域"
        ' Loads 行政区域 on first use with an empty LoadFilter so every region row is present. The
        ' next handler has the same guard, so whichever of the two runs first does the load.
        If Not OO_00oOO.DataTables.Contains(DTBName) Then
            OO_00oOO.DataTables.Load(DTBName)
            OO_00oOO.DataTables(DTBName).LoadFilter = ""
            OO_00oOO.DataTables(DTBName).Load(True, Nothing)
        End If

        ' Single quotes in the province name are doubled, so a value such as A'B becomes 省 =
        ' 'A''B' instead of ending the literal early.
        Cmb_City.ComboList = OO_00oOO.DataTables(DTBName).GetComboListString("县市", "省 = '" & Replace(ProvName, "'", "''") & "'", "_Identify")

    End Sub

    ''' <summary>
    ''' When a county is chosen, finds its 行政区域 row and copies that row's 邮编 into the zip-code box.
    ''' This happens only while the box has no value, so a code already entered is never
    ''' overwritten.
    ''' </summary>
    Public Sub Aw1dpWGfHajTQuC3g(ByVal e As Foxtable.ControlEventArgs)
        Dim Cmb_City As Foxtable.WinForm.ComboBox = e.Sender, Txt_ZipCode As Foxtable.WinForm.TextBox
        Dim DRowCity As Foxtable.DataRow

        If Cmb_City.Value = "" Then Exit Sub

        Dim DTBName As String = "行政区域"
        If Not OO_00oOO.DataTables.Contains(DTBName) Then
            OO_00oOO.DataTables.Load(DTBName)
            OO_00oOO.DataTables(DTBName).LoadFilter = ""
            OO_00oOO.DataTables(DTBName).Load(True, Nothing)
        End If

        ' Appending "" turns a null value into an empty string before the quotes are doubled. Find
        ' returns the first row matching 县市, so counties sharing a name all get that first row's
        ' code.
        DRowCity = OO_00oOO.DataTables("行政区域").Find("县市 ='" & Replace(Cmb_City.Value & "", "'", "''") & "'", "", 0)
        If DRowCity Is Nothing Then Exit Sub
        Txt_ZipCode = e.Form.Controls("Txt_家庭地址邮政编码")
        If Txt_ZipCode.Value Is Nothing Then
            Txt_ZipCode.Value = DRowCity("邮编")
            ' The 通讯录 record is also written directly, and only when the table has a current row,
            ' so an empty table is left untouched.
            If OO_00oOO.Tables("通讯录").Current IsNot Nothing Then
                OO_00oOO.Tables("通讯录").Current.Item("家庭地址邮政编码") = DRowCity("邮编")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same Down-key behaviour as the first handler: opens the list and selects item 0 when there
    ''' is one.
    ''' </summary>
    Public Sub AkAwea3U8pnog461P(ByVal e As Foxtable.ControlKeyEventArgs)
        If e.KeyCode = Windows.Forms.Keys.Down Then
            e.Sender.OpenDropDown()
            If e.Sender.Items.Count > 0 Then
                e.Sender.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filters the table named 系统词典_ plus the selected tab's caption to rows whose 类别 equals that
    ''' caption. For example, a tab titled 性别 filters 系统词典_性别 by 类别 = '性别', so a table with the
    ''' composed name must exist for every tab.
    ''' </summary>
    Public Sub AvC1uKuxT62PACxUp(ByVal e As Foxtable.ControlEventArgs)
        Dim Tab_页签 As Foxtable.WinForm.TabControl = e.Form.Controls("Tab_页签")
        Dim CurTabName As String, DTBName As String

        CurTabName = Tab_页签.SelectedPage.Text

        DTBName = "系统词典_" & CurTabName

        OO_00oOO.Tables(DTBName).Filter = "类别 = '" & CurTabName & "'"
    End Sub

    ''' <summary>
    ''' Forwards to the 保存 button so this event runs exactly what clicking that button runs.
    ''' </summary>
    Public Sub AYankW7xhZkyjpd3Z(ByVal e As Foxtable.ControlEventArgs)
        Dim Btn_保存 As Foxtable.WinForm.Button = e.Form.Controls("保存")
        Btn_保存.PerformClick()

    End Sub

    ''' <summary>
    ''' Forwards to the Btn_取消 button's click.
    ''' </summary>
    Public Sub AJCPFGx5Q7DIPHz41(ByVal e As Foxtable.ControlEventArgs)
        Dim Btn_取消 As Foxtable.WinForm.Button = e.Form.Controls("Btn_取消")
        Btn_取消.PerformClick()
    End Sub

    ''' <summary>
    ''' Prints the ChartCount chart; the next handler does the same for another event.
    ''' </summary>
    Public Sub AChO9ES68a08gQMZT(ByVal e As Foxtable.ControlEventArgs)
        Dim ChartCount As Foxtable.WinForm.Chart = e.Form.Controls("ChartCount")
        ChartCount.Print(False, True)

    End Sub


    Public Sub AORm4LJtKAlODi7rY(ByVal e As Foxtable.ControlEventArgs)
        Dim ChartCount As Foxtable.WinForm.Chart = e.Form.Controls("ChartCount")
        ChartCount.Print(False, True)

    End Sub

#Region "自动树型目录"


    ''' <summary>
    ''' Lazy expansion: rebuilds the expanding node's children from 通讯录 rows whose 父节点编号 equals the
    ''' node's Name, which is placed unquoted in the SQL, so names must be numeric ids. Rows of the
    ''' same 节点类型 stay together, ordered by 节点索引 and then _Identify.
    ''' </summary>
    Public Sub AufIaH8vwxSU0d6td(ByVal e As Foxtable.TreeViewEventArgs)
        Dim NodeName = e.Node.Name
        Dim SQLStr As String = "Select  [节点编号], [节点名称] ,[节点类型] From {通讯录} Where [父节点编号] = " & NodeName & " Order By [节点类型],[节点索引],[_Identify]"
        Dim SQLCmd As New SQLCommand, TempDTB As Foxtable.DataTable, TempNode As Foxtable.WinForm.TreeNode

        '设置SQL命令的连接字符串，连接到当前数据库
        SQLCmd.ConnectionName = OO_00oOO.Vars.Var("AppDBConnectName")
        '设置SQL命令文本
        SQLCmd.CommandText = SQLStr
        '执行SQL命令，获取结果表格
        TempDTB = SQLCmd.ExecuteReader(False)
        ' A missing result table ends the handler before anything is cleared, so the node keeps
        ' its current children.
        If TempDTB Is Nothing Then Exit Sub
        ' Redraw is paused around the clear-and-add loop so the tree repaints once and not once
        ' per node.
        e.Sender.StopRedraw()

        ' Clearing first removes the blank placeholder that was added when this folder node was
        ' created.
        e.Node.Nodes.Clear()
        For Each ChildDRow As Foxtable.DataRow In TempDTB.DataRows
            If ChildDRow("节点类型") = "0" Then
                TempNode = e.Node.Nodes.Add(ChildDRow("节点编号"), ChildDRow("节点名称"), "AddrCloseFolder_16.ico")
                ' Folders (节点类型 "0") get an empty child so the tree draws an expand mark;
                ' expanding the folder calls this handler again and replaces the placeholder with
                ' real children.
                TempNode.Nodes.Add("")
            Else
                TempNode = e.Node.Nodes.Add(ChildDRow("节点编号"), ChildDRow("节点名称"), "ContactClose_16.ico")
            End If
        Next

        e.Sender.ResumeRedraw()


    End Sub

#End Region


#Region "树型菜单设置"
    ''' <summary>
    ''' On a right click, looks up the selected node's 通讯录 row and sets which entries of the
    ''' 通讯录目录树菜单 are enabled from its id and 节点类型, then shows the menu at the cursor.
    ''' </summary>
    Public Sub A1kOlSDmKYtMlTZzi(ByVal e As Foxtable.ControlMouseEventArgs)

        Dim Tree_dir As Foxtable.WinForm.TreeView = e.Form.Controls("通讯录树")
        Dim Nod As Foxtable.WinForm.TreeNode = Tree_dir.SelectedNode
        Dim IsCMenu As Boolean
        Dim DNow As Foxtable.DataRow

        If Nod Is Nothing Then Exit Sub

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The node name is converted to Integer here, so the tree's node names must be
            ' numeric.
            Dim Nodename As Integer = Nod.Name
            Dim Cmenu_del_contact As Foxtable.RibbonMenu.ContextCommand, Cmenu_add_contact As Foxtable.RibbonMenu.ContextCommand, Cmenu_del_folder As Foxtable.RibbonMenu.ContextCommand
            Dim Cmenu_add_folder As Foxtable.RibbonMenu.ContextCommand, Cmenu_renamedir As Foxtable.RibbonMenu.ContextCommand, Cmenu_updir As Foxtable.RibbonMenu.ContextCommand
            Dim Cmenu_downdir As Foxtable.RibbonMenu.ContextCommand

            ' Confirms that a 通讯录 row still exists for this id; if none does, the id is reported
            ' and no menu is shown.
            DNow = OO_00oOO.DataTables("通讯录").Find("节点编号 = " & Nodename, "", 0)
            If DNow Is Nothing Then
                MessageBox.Show("没有找到NodeID:" & Nodename)
                Exit Sub
            End If

            ' The menu is looked up by scanning names first, so the Items lookups below only run
            ' when the menu exists.
            IsCMenu = False
            For Each CMnu As Foxtable.RibbonMenu.ContextMenu In OO_00oOO.ContextMenus
                If CMnu.Name = "通讯录目录树菜单" Then
                    IsCMenu = True
                    Exit For
                End If
            Next
            '没有该菜单，退出
            If IsCMenu = False Then Exit Sub

            Cmenu_add_contact = OO_00oOO.ContextMenus.Items("通讯录目录树菜单").Items("新增联系人")
            Cmenu_del_contact = OO_00oOO.ContextMenus.Items("通讯录目录树菜单").Items("删除联系人")
            Cmenu_add_folder = OO_00oOO.ContextMenus.Items("通讯录目录树菜单").Items("新增文件夹")
            Cmenu_del_folder = OO_00oOO.ContextMenus.Items("通讯录目录树菜单").Items("删除文件夹")
            Cmenu_renamedir = OO_00oOO.ContextMenus.Items("通讯录目录树菜单").Items("重命名")
            Cmenu_updir = OO_00oOO.ContextMenus.Items("通讯录目录树菜单").Items("上移")
            Cmenu_downdir = OO_00oOO.ContextMenus.Items("通讯录目录树菜单").Items("下移")

            ' Ids 0 and 1 are fixed special nodes; every other id is treated as a folder or a
            ' contact according to its row's 节点类型.
            Select Case Nodename
                Case 0  '所有联系人节点，只能新增节点
                    Cmenu_add_contact.Enabled = True
                    Cmenu_del_contact.Enabled = False
                    Cmenu_add_folder.Enabled = True
                    Cmenu_del_folder.Enabled = False
                    Cmenu_renamedir.Enabled = False
                    Cmenu_updir.Enabled = False
                    Cmenu_downdir.Enabled = False

                Case 1  '最近访问的联系人节点，不能增加删除，移动，重命名
                    Cmenu_add_contact.Enabled = False
                    Cmenu_del_contact.Enabled = False
                    Cmenu_add_folder.Enabled = False
                    Cmenu_del_folder.Enabled = False
                    Cmenu_renamedir.Enabled = False
                    Cmenu_updir.Enabled = False
                    Cmenu_downdir.Enabled = False
                Case Else   '其它文件夹
                    If DNow("节点类型") = "0" Then  '是否目录
                        Cmenu_add_contact.Enabled = True
                        Cmenu_del_contact.Enabled = False
                        Cmenu_add_folder.Enabled = True
                        Cmenu_del_folder.Enabled = True
                        Cmenu_renamedir.Enabled = True
                        ' Up is enabled unless the node is first among its siblings.
                        If Nod.Index > 0 Then
                            Cmenu_updir.Enabled = True
                        Else
                            Cmenu_updir.Enabled = False
                        End If
                        ' Down is enabled unless the node is last; for example, index 2 of 3
                        ' siblings gives 2 < 2, which is false, so Down stays disabled.
                        If Nod.Index < Nod.ParentNode.Nodes.Count - 1 AndAlso Nod.ParentNode.Nodes.Count > 1 Then
                            Cmenu_downdir.Enabled = True
                        Else
                            Cmenu_downdir.Enabled = False
                        End If
                    Else        '是节点，不能添加目录
                        ' Contacts can be deleted, renamed and moved, but nothing can be added
                        ' beneath them.
                        Cmenu_add_contact.Enabled = False
                        Cmenu_del_contact.Enabled = True
                        Cmenu_add_folder.Enabled = False
                        Cmenu_del_folder.Enabled = False
                        Cmenu_renamedir.Enabled = True
                        If Nod.Index > 0 Then
                            Cmenu_updir.Enabled = True
                        Else
                            Cmenu_updir.Enabled = False
                        End If
                        If Nod.Index < Nod.ParentNode.Nodes.Count - 1 AndAlso Nod.ParentNode.Nodes.Count > 1 Then
                            Cmenu_downdir.Enabled = True
                        Else
                            Cmenu_downdir.Enabled = False
                        End If
                    End If
            End Select
            ' The menu appears at the click position within the tree, with the enabled states just
            ' set.
            OO_00oOO.ContextMenus.Items("通讯录目录树菜单").Show(e.Sender, e.X, e.Y)
        End If
    End Sub

#End Region

    Public Sub AH2p1zCjXITgGQ4vq(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub AGgpU9FClbYYt355q(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.Forms("表列宽设置").Show(Int32.MaxValue, Int32.MaxValue)
    End Sub

    ''' <summary>
    ''' Does nothing while the sender has no value. Otherwise it clicks the filter button and then
    ''' the statistics button, so statistics run after filtering, with a single redraw pause around
    ''' both.
    ''' </summary>
    Public Sub Au4QlgZkcH7x2Cp6l(ByVal e As Foxtable.ControlEventArgs)
        Dim Btn_Filter As Foxtable.WinForm.Button, Btn_Count As Foxtable.WinForm.Button

        If e.Sender.Value Is Nothing Then Exit Sub
        Btn_Filter = e.Form.Controls("Btn_数据筛选")
        Btn_Count = e.Form.Controls("Btn_数据统计")
        e.Form.StopRedraw()
        Btn_Filter.PerformClick()
        Btn_Count.PerformClick()
        e.Form.ResumeRedraw()
    End Sub

    ''' <summary>
    ''' Clicks 打开当前节点 first, then copies the RTF of the memo list box into the memo editor on the
    ''' 备忘录管理 form. The copy happens after that click code has run, so the form and both boxes must
    ''' exist by then.
    ''' </summary>
    Public Sub APRMiTwLJhDq3cggq(ByVal e As Foxtable.ControlEventArgs)
        Dim btnfolder As Foxtable.WinForm.Button
        btnfolder = e.Form.Controls("打开当前节点")
        btnfolder.PerformClick()
        Dim temp_select As System.Windows.Forms.RichTextBox
        Dim temp_memo As System.Windows.Forms.RichTextBox
        ' Both boxes are reached through BaseControl and read as .NET RichTextBox controls, so the
        ' Rtf property carries the formatting across as well as the text.
        temp_select = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
        temp_memo = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
        temp_memo.Rtf = temp_select.Rtf

    End Sub

    Public Sub AmyWcncqKTFC8xp8h(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Sets each control in e.Form.Controls to 微软雅黑 9pt, then binds TblImport to a grid built in
    ''' memory with two editable string columns, 来源字段 and 接收字段, each of length 100.
    ''' </summary>
    Public Sub AiuldYNKvRczcd6Lb(ByVal e As Foxtable.FormEventArgs)


        For Each Ctr As Foxtable.WinForm.Control In e.Form.Controls
            Ctr.Font = New System.Drawing.Font("微软雅黑", 9)
        Next
        Dim DBuilder As New Foxtable.DataTableBuilder("导入数据表")


        DBuilder.AddDef("来源字段", GetType(String), 100)
        DBuilder.AddDef("接收字段", GetType(String), 100)

        Dim TempTb As Foxtable.Table = e.Form.Controls("TblImport").Table

        TempTb.ExtendLastCol = True

        With e.Form.Controls("TblImport").Table

            .DataSource = DBuilder.BuildDataSource()
            .AllowEdit = True
            .AllowResizeRow = False
            .DataTable.SysStyles("EmptyArea").BackColor = Color.Transparent   '空白区背景区设为透明


            ' The first column, 来源字段, is fixed at 200 wide, and ExtendLastCol lets 接收字段 fill the
            ' remaining width.
            .Cols(0).Width = 200

            .ExtendLastCol = True

        End With
    End Sub

    ''' <summary>
    ''' Prepares the database-source form. The edition in SoftVersion limits the type list, then
    ''' g_EditFlag chooses between blank defaults (1) and copying fields from the current 数据库信息表 row
    ''' (2). Any other flag value leaves the controls as designed.
    ''' </summary>
    Public Sub APhyWFGA91tMr2P1v(ByVal e As Foxtable.FormEventArgs)
        Dim DateTimePickerCreate As Foxtable.WinForm.DateTimePicker, DateTimePickerUpdate As Foxtable.WinForm.DateTimePicker
        Dim DateTimePickerAccess As Foxtable.WinForm.DateTimePicker, SelfTableName As String
        Dim Txt_DBName As Foxtable.WinForm.TextBox, Txt_DBUserName As Foxtable.WinForm.TextBox, Txt_DBPassWord As Foxtable.WinForm.TextBox
        Dim Txt_BackupPath As Foxtable.WinForm.TextBox, Txt_UserName As Foxtable.WinForm.TextBox, Txt_UserPassWord As Foxtable.WinForm.TextBox
        Dim Txt_DBVersion As Foxtable.WinForm.TextBox

        Dim Txt_DTBSourceName As Foxtable.WinForm.TextBox = e.Form.Controls("Txt_数据源名称")
        Dim Comb_DBType As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_数据源类型")
        Txt_DBName = e.Form.Controls("Txt_数据库名")
        Txt_DBUserName = e.Form.Controls("Txt_数据库用户名")
        Txt_DBPassWord = e.Form.Controls("Txt_数据库密码")
        Txt_BackupPath = e.Form.Controls("Txt_数据库备份目录")
        Txt_UserName = e.Form.Controls("Txt_用户名")
        Txt_UserPassWord = e.Form.Controls("Txt_用户密码")
        DateTimePickerCreate = e.Form.Controls("Date_Create")
        DateTimePickerUpdate = e.Form.Controls("Date_Update")
        DateTimePickerAccess = e.Form.Controls("Date_Access")
        Txt_DBVersion = e.Form.Controls("Txt_数据库版本")

        ' Only 企业版 offers MSSQL and Oracle; every other edition value, unknown ones included, gets
        ' Access only.
        Select Case OO_00oOO.Vars.Var("SoftVersion")
            Case "个人版"
                Comb_DBType.ComboList = "Access数据库"
            Case "标准版"
                Comb_DBType.ComboList = "Access数据库"
            Case "企业版"
                Comb_DBType.ComboList = "Access数据库|MSSQL数据库|Oracle数据库"
            Case Else
                Comb_DBType.ComboList = "Access数据库"
        End Select


        SelfTableName = "数据库信息表"
        Select Case OO_00oOO.Vars.Var("g_EditFlag")    'g_EditFlag:值=1表示添加数据,值=2表示编辑更新数据
            Case 1 '表示添加数据行 '数据在update设置，库信息表新建的时候，如果是mssql和oracle库，密码保存设置为只写，如果是access表，其他设置为不可用，并缺省选择
                Comb_DBType.Value = "请选择数据源库类型"
                Txt_DBPassWord.ReadOnly = Foxtable.BooleanEnum.False
                Txt_DBName.Value = ""
                Txt_DBPassWord.Value = ""
                Txt_DBUserName.Value = "Admin"
                Txt_DBVersion.Value = OO_00oOO.Vars.Var("DBVersion")
                Txt_UserName.Value = ""
                Txt_UserPassWord.Value = ""
                DateTimePickerCreate.Value = Now()
                DateTimePickerUpdate.Value = Now()
                DateTimePickerAccess.Value = Now()

            Case 2 '编辑更新数据
                Txt_DTBSourceName.Value = OO_00oOO.Tables(SelfTableName).Current("数据源名称")
                Txt_DBName.Value = OO_00oOO.Tables(SelfTableName).Current("数据库名")
                Txt_DBPassWord.Value = OO_00oOO.Tables(SelfTableName).Current("数据库密码")
                Txt_DBUserName.Value = OO_00oOO.Tables(SelfTableName).Current("数据库用户名")
                Txt_DBVersion.Value = OO_00oOO.Tables(SelfTableName).Current("数据库版本")
                Txt_BackupPath.Value = OO_00oOO.Tables(SelfTableName).Current("数据库备份目录")
                Txt_UserName.Value = OO_00oOO.Tables(SelfTableName).Current("用户名")
                Txt_UserPassWord.Value = OO_00oOO.Tables(SelfTableName).Current("用户密码")
                Txt_UserPassWord.ReadOnly = Foxtable.BooleanEnum.True
                DateTimePickerCreate.Value = OO_00oOO.Tables(SelfTableName).Current("创建日期")
                DateTimePickerUpdate.Value = OO_00oOO.Tables(SelfTableName).Current("修改日期")
                DateTimePickerAccess.Value = OO_00oOO.Tables(SelfTableName).Current("最后访问日期")
                ' 数据源类型 codes 1, 2 and 3 map to Access, MSSQL and Oracle. The database password
                ' box is read-only for Access and editable for the other two. Any other code
                ' leaves both the combo and that ReadOnly state unchanged.
                Select Case OO_00oOO.Tables(SelfTableName).Current("数据源类型")
                    Case 1
                        Comb_DBType.Value = "Access数据库"
                        Txt_DBPassWord.ReadOnly = Foxtable.BooleanEnum.True
                    Case 2
                        Comb_DBType.Value = "MSSQL数据库"
                        Txt_DBPassWord.ReadOnly = Foxtable.BooleanEnum.False
                    Case 3
                        Comb_DBType.Value = "Oracle数据库"
                        Txt_DBPassWord.ReadOnly = Foxtable.BooleanEnum.False
                End Select

        End Select


        Txt_DTBSourceName.Select() '改变焦点到第一个文件框

    End Sub

    ''' <summary>
    ''' Resets the 收入支出类型 combo to an empty value.
    ''' </summary>
    Public Sub AKT1DZwpEP4H45E5j(ByVal e As Foxtable.ControlEventArgs)
        Dim Comb_InOutType As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_收入支出类型")

        Comb_InOutType.Value = ""

    End Sub

    ''' <summary>
    ''' Lets the user pick an .mdb file. The full path goes into Txt_数据库名 only when the dialog
    ''' returns OK, so cancelling keeps the old value.
    ''' </summary>
    Public Sub AT33BPJFC9Km7bVDG(ByVal e As Foxtable.ControlEventArgs)
        Dim MsAccessfiledlg As New OpenFileDialog

        MsAccessfiledlg.Filter = "Access文件|*.mdb"
        If MsAccessfiledlg.ShowDialog = DialogResult.OK Then
            Dim Txt_DBName As Foxtable.WinForm.TextBox = e.Form.Controls("Txt_数据库名")
            Txt_DBName.Value = MsAccessfiledlg.FileName
        End If

    End Sub

    Public Sub AjvXn6ScUmtO5ZryA(ByVal e As Foxtable.ControlEventArgs)
    End Sub

    ''' <summary>
    ''' Forwards to the 取消 button's click.
    ''' </summary>
    Public Sub AztPgGt2mF6Kio8Ys(ByVal e As Foxtable.ControlEventArgs)
        Dim Btn_Cancel As Foxtable.WinForm.Button = e.Form.Controls("取消")
        Btn_Cancel.PerformClick()
    End Sub

    ''' <summary>
    ''' Goes two parents up from the form panel and widens that container's parent to at least 250,
    ''' so a width of 180 becomes 250 while 300 is left alone. The container is typed as Object, so
    ''' Parent and Width are resolved at run time.
    ''' </summary>
    Public Sub AmSedVrrZt6Zl6GY9(ByVal e As Foxtable.FormEventArgs)
        Dim DatePanel As Object = e.Form.Panel.Parent.Parent

        If DatePanel.Parent.Width < 250 Then
            DatePanel.Parent.Width = 250
        End If

    End Sub

    ''' <summary>
    ''' Forwards to the Btn_保存 button's click.
    ''' </summary>
    Public Sub AQKk8XSSDmgOsJ0pF(ByVal e As Foxtable.ControlEventArgs)

        Dim Btn_Save As Foxtable.WinForm.Button = e.Form.Controls("Btn_保存")
        Btn_Save.PerformClick()


    End Sub

    ''' <summary>
    ''' Prints the ChartBaseType chart.
    ''' </summary>
    Public Sub Apdo3QS65YNIFydz2(ByVal e As Foxtable.ControlEventArgs)
        Dim ChartData As Foxtable.WinForm.Chart = e.Form.Controls("ChartBaseType")
        ChartData.Print(False, True)

    End Sub

    ''' <summary>
    ''' Writes the sender's current value to its bound field as soon as this event fires.
    ''' </summary>
    Public Sub AaTjhYA05mrzP7DBh(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.WriteValue()
    End Sub

    ''' <summary>
    ''' Closes the form that raised the event.
    ''' </summary>
    Public Sub AJ1HiJcIlUX9olfjS(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

End Module

' Event handlers for several Foxtable forms: company information, family members, the income and
' expense summary, the ledger, the system dictionary, the contacts search and an Excel import
' form. Load handlers set splitter positions and date and currency formats, and lock the audit
' time columns. Button handlers close forms, discard pending edits with RejectChanges, delete or
' add rows, and embed one form inside a tab page. Every handler reaches tables, forms and shared
' variables through OO_00oOO. Under Option Compare Text, the string comparisons below ignore case,
' including the tab-title match.
Option Compare Text

Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports Foxtable
Imports Foxtable.WinForm

Partial Public Module UserCode
    ''' <summary>
    ''' The format is set on the DataCols so it applies at data level, while editing is blocked on
    ''' the table's Cols, so both columns show seconds but can only be changed by code.
    ''' </summary>
    Public Sub AC5YXJ6paiNyjkI8b(e As Foxtable.FormEventArgs)
        Dim TableName as string = "公司信息"
        OO_00oOO.DataTables(TableName).DataCols("创建日期").SetFormat("yyyy年MM月dd日 HH:mm:ss")
        OO_00oOO.DataTables(TableName).DataCols("更新日期").SetFormat("yyyy年MM月dd日 HH:mm:ss")
        OO_00oOO.Tables(TableName).Cols("创建日期").AllowEdit = false
        OO_00oOO.Tables(TableName).Cols("更新日期").AllowEdit = false
    End Sub

    ''' <summary>
    ''' Loads the summary form: fills the year and month pickers, formats the summary table, and
    ''' gives both statistics grids a white background.
    ''' </summary>
    Public Sub A7mJDlPlxtrp7yroz(e As Foxtable.FormEventArgs)
        e.Form.Controls("SplitWin1").SplitterDistance = 60
        e.Form.Controls("SplitWin4").SplitterDistance = 342
        e.Form.Controls("SplitWin5").SplitterDistance = 342

        dim combYear as WinForm.ComboBox = e.Form.Controls("Comb_年")
        dim combMonth as WinForm.ComboBox = e.Form.Controls("Comb_月")

        combYear.Items.Clear()
        combMonth.Items.Clear()

        dim today as date = date.Today

        'Year
        dim y As Integer = today.Year
        ' The year list runs from five years back to three ahead, so a current year Y yields Y-5
        ' through Y+3, nine entries in all.
        dim n As integer = y - 5

        dim m as integer = y + 3

        dim i as integer

        for i = n to m
            combYear.Items.Add(CStr(i))
        Next

        ' This preselects the current year, which always lies inside the range just added.
        combYear.Value  = y

        'Month
        for i = 1 to 12
            combMonth.Items.Add(CStr(i))
        Next

        combMonth.Value = today.Month

        dim tblName As string = "收支汇总表"
        OO_00oOO.Tables(tblName).AllowEdit = false
        ' The formatting is batched between StopRedraw and ResumeRedraw so the grid repaints once,
        ' and ResumeRedraw must follow or the grid stays frozen.
        OO_00oOO.Tables(tblName).StopRedraw()
        OO_00oOO.Tables(tblName).DataTable.SysStyles("EmptyArea").BackColor = Color.Transparent
        OO_00oOO.Tables(tblName).DataTable.DataCols("发生日期").SetFormat("yyyy年MM月dd日")
        OO_00oOO.Tables(tblName).DataTable.DataCols("生成时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")
        OO_00oOO.Tables(tblName).DataTable.DataCols("金额").SetFormat("C")
        OO_00oOO.Tables(tblName).ResumeRedraw()

        ' Both statistics grids get a white grid and a white empty area, unlike the transparent
        ' empty area given to the summary table above.
        dim tb1 as Foxtable.Table = e.Form.Controls("Tbl_BaseCount").Table
        dim flx1 as c1FlexGrid = tb1.Grid
        flx1.BackColor = color.White
        flx1.styles.EmptyArea.BackColor = color.White

        tb1 = e.Form.Controls("Tbl_Count").Table
        flx1 = tb1.Grid
        flx1.BackColor = color.White
        flx1.styles.EmptyArea.BackColor = color.White

    End Sub

    Public Sub AlG2uGBQ6cEGqDSiN(e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Loads the ledger form with a default date window and formats its date, time and money
    ''' columns.
    ''' </summary>
    Public Sub AYocIodvKTDGERaMm(e As Foxtable.FormEventArgs)
        e.Form.Controls("SplitWin1").SplitterDistance = 60

        dim sdat as WinForm.DateTimePicker = e.Form.Controls("DatePk_开始日期")
        dim edat as WinForm.DateTimePicker = e.Form.Controls("DatePk_结束日期")

        edat.Value = date.Today
        ' The start date is 31 days before today and the end date is today, so the first view
        ' covers roughly the past month.
        sdat.Value = date.Today.AddDays(-31)

        dim tblName As string = "流水账"
        OO_00oOO.Tables(tblName).StopRedraw()
        OO_00oOO.Tables(tblName).DataTable.SysStyles("EmptyArea").BackColor = Color.Transparent
        OO_00oOO.Tables(tblName).DataTable.DataCols("发生日期").SetFormat("yyyy年MM月dd日")
        OO_00oOO.Tables(tblName).DataTable.DataCols("记账时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")
        OO_00oOO.Tables(tblName).DataTable.DataCols("更新时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")
        OO_00oOO.Tables(tblName).DataTable.DataCols("收入").SetFormat("C")
        OO_00oOO.Tables(tblName).DataTable.DataCols("支出").SetFormat("C")
        OO_00oOO.Tables(tblName).ResumeRedraw()

    End Sub

    ''' <summary>
    ''' Shows the test form inside a tab page. When a page with that title already exists it is
    ''' selected and the method returns, so repeated clicks never add a second page.
    ''' </summary>
    Public Sub AwZgqZ36r0H7VPcTC(e As Foxtable.ControlEventArgs)
        Dim pageName As String
        pageName = "测试窗口"

        Dim tab1 As WinForm.TabControl
        Dim p1 As WinForm.Panel
        Dim tabP1 As WinForm.TabPage

        for i as integer = 0 To e.Form.Controls("Tab_功能页面").TabPages.Count - 1
            if e.Form.Controls("Tab_功能页面").TabPages(i).Text = pageName then
                e.Form.Controls("Tab_功能页面").SelectedIndex = i
                Exit sub
            End If

        Next

        '窗口不存在，加入窗口
        tab1 = e.Form.Controls("Tab_功能页面")
        ' The page is keyed and titled by pageName, which lets TabPages(pageName) find it on the
        ' next lines.
        tabP1 = tab1.TabPages.Add(pageName, pageName) '新建选项
        tabP1.Image = OO_00oOO.GetImage("ProjectType_16.png")
        p1 = e.Form.CreateControl("BasePanell", ControlTypeEnum.Panel) '新建控件，并指定控件的类型
        tab1.TabPages(pageName).AddControl(p1) '把控件框加到选项里面来
        p1.Dock = DockStyle.Fill
        tab1.SelectedIndex = tab1.TabPages.Count - 1  '选中最后一个标签

        ' The form opens at far off-screen coordinates and is then turned into a child. TopLevel
        ' must be False before the form is added to the panel's Controls collection, because
        ' WinForms rejects adding a top-level form as a child control.
        OO_00oOO.Forms(pageName).Open(-1000, -1500)
        OO_00oOO.Forms(pageName).BaseForm.TopLevel = False
        OO_00oOO.Forms(pageName).BaseForm.FormBorderStyle = FormBorderStyle.None
        OO_00oOO.Forms(pageName).BaseForm.Dock = DockStyle.Fill

        ' The form is embedded only if it actually opened, and Clear empties the panel first so it
        ' holds just this one form.
        If OO_00oOO.Forms(pageName).Opened Then  '如果窗口已经打开，就显示出来
            p1.BaseControl.Controls.Clear()
            p1.BaseControl.Controls.Add(OO_00oOO.Forms(pageName).BaseForm)
        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected company after a Yes confirmation that names it from the 单位名 column.
    ''' Without a current row the method returns quietly.
    ''' </summary>
    Public Sub AmFE5IlD2MnYwBO8Z(e As Foxtable.ControlEventArgs)
        If OO_00oOO.Tables("公司信息").Current Is Nothing Then
            Exit Sub
        End If
        Dim name as string = OO_00oOO.Tables("公司信息").Current.DataRow("单位名")
        dim result as DialogResult  = MessageBox.Show("确定要删除单位为["+name+"]的信息?","提示信息", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        if result = DialogResult.Yes then
            OO_00oOO.Tables("公司信息").Current.Delete()
        End if
    End Sub

    ''' <summary>
    ''' Cancels ledger editing: pending changes in the ledger and the account table are discarded,
    ''' the ledger is locked again and g_EditFlag is reset to 0 before the form closes.
    ''' </summary>
    Public Sub AuKOjbKmcoC6cyh3H(e As Foxtable.ControlEventArgs)
        Dim TableName As String = "流水账"
        OO_00oOO.DataTables(TableName).RejectChanges()
        OO_00oOO.DataTables("账户名称").RejectChanges()
        OO_00oOO.Tables(TableName).AllowEdit = False
        OO_00oOO.Vars("g_EditFlag") = 0
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' The progress bar and its label start hidden.
    ''' </summary>
    Public Sub AfH3sC2heqqTNy1Ym(e As Foxtable.FormEventArgs)
        e.Form.Controls("PrgBar").Visible = False
        e.Form.Controls("Lbl_进度提示").Visible = False
    End Sub

    ''' <summary>
    ''' Prepares the contacts search: white tabs, the searchable field list, the result table's
    ''' connection and header, and the node-type icons.
    ''' </summary>
    Public Sub AQpChDStd80LiIJ6u(e As Foxtable.FormEventArgs)
        Dim combField As WinForm.ComboBox
        Dim imgMap As ImageMap
        Dim tabCtl As WinForm.TabControl = e.Form.Controls("通讯录搜索页面集合")
        Dim page1 As WinForm.TabPage

        For Each page1 In tabCtl.TabPages
            page1.TabBackColor = Color.White
            page1.TabBackColorSelected = Color.White
        Next

        combField = e.Form.Controls("搜索字段组合框")
        ' The list holds the column titles from 表列宽设置 rows whose 表名称 is 通讯录, and 所有字段 is inserted
        ' at index 0 as the default choice.
        combField.ComboList = OO_00oOO.DataTables("表列宽设置").GetComboListString("列标题", "[表名称]='通讯录'", "_Identify")
        combField.Items.Insert(0, "所有字段")
        combField.SelectedIndex = 0

        ' The result table is switched to the connection named in AppDBConnectName before its
        ' styles and columns are set.
        OO_00oOO.DataTables("通讯录搜索_搜索结果表").ChangeConnection(OO_00oOO.Vars("AppDBConnectName"))
        OO_00oOO.DataTables("通讯录搜索_搜索结果表").SysStyles("EmptyArea").BackColor = Color.White

        With OO_00oOO.DataTables("通讯录搜索_搜索结果表")
            ' BuildHeader is called after the caption change so that the new caption appears in
            ' the header.
            .DataCols("节点类型").Caption = "〓"
            .BuildHeader()
        End With

        ' The ImageMap shows folder and person icons for node type values 0 and 1.
        imgMap = New ImageMap()
        imgMap.Add("0", "folder_16.png")
        imgMap.Add("1", "Person_Add_16.png")
        OO_00oOO.Tables("通讯录搜索_搜索结果表").Cols("节点类型").ImageMap = imgMap
        OO_00oOO.Tables("通讯录搜索_搜索结果表").ExtendLastCol = True

        e.Form.Controls("Txt_姓名拼音筛选").Select()
    End Sub

    Public Sub ArRGNzmI0xEIZTWLP(e As Foxtable.FormEventArgs)
        e.Form.Controls("SplitWin1").SplitterDistance = 60

        dim sql1 as Foxtable.SQLCommand
        dim dt1 as Foxtable.DataTable
        dim colStr,  tblName As string
        dim txtCreateTime, txtUpdateTime as WinForm.TextBox

        tblName = "家庭成员"
        OO_00oOO.Tables(tblName).DataTable.SysStyles("EmptyArea").BackColor = Color.Transparent


        ' When a load filter is present, it is cleared and the table reloaded, so the form starts
        ' with every family member.
        If OO_00oOO.DataTables(tblName).LoadFilter > "" Then
            OO_00oOO.DataTables(tblName).LoadFilter = ""
            OO_00oOO.DataTables(tblName).Load()
        End if

        sql1 = New Foxtable.SQLCommand()
        sql1.ConnectionName = OO_00oOO.Vars("AppDBConnectName")
        ' Reads the column settings for this table, ordered by _SortKey, so that column order
        ' follows the settings.
        sql1.CommandText = "Select * from {表列宽设置} Where [表名称]='家庭成员' Order By [_SortKey]"
        dt1 = sql1.ExecuteReader()

        Dim dr1 As Foxtable.DataRow
        colStr = ""
        ' Builds name|width pairs for the visible rows. For example, visible columns A at 80 and B
        ' at 120 give "A|80|B|120|", and the Trim removes the trailing bar. With no visible rows
        ' the string ends up empty.
        For Each dr1 In dt1.DataRows
            if dr1("显隐") = true Then
                colStr = colStr & dr1("列名") & "|" & dr1("宽度") & "|"
            End If
        Next

        colStr = colStr.Trim("|")

        OO_00oOO.Tables(tblName).SetColVisibleWidth(colStr)
        OO_00oOO.Tables(tblName).ExtendLastCol = True

        e.Form.Controls("Tbl_家庭成员").Select()

        ' The detail inputs start disabled and become editable only in edit mode.
        e.Form.Controls("Txt_家庭成员").Enabled = False
        e.Form.Controls("Txt_备注").Enabled = False
        e.Form.Controls("Comb_性别").Enabled = False
        e.Form.Controls("DatePk_生日").Enabled = False
        e.Form.Controls("Txt_创建时间").Enabled = False
        e.Form.Controls("Txt_更新时间").Enabled = False


        ' The text boxes use the same pattern as the grid columns, so both views show identical
        ' times.
        txtCreateTime =e.Form.Controls("Txt_创建时间")
        txtUpdateTime =e.Form.Controls("Txt_更新时间")
        txtCreateTime.FormatString  = "yyyy年MM月dd日 HH:mm:ss"
        txtUpdateTime.FormatString  = "yyyy年MM月dd日 HH:mm:ss"
        OO_00oOO.Tables(tblName).DataTable.DataCols("创建时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")
        OO_00oOO.Tables(tblName).DataTable.DataCols("更新时间").SetFormat("yyyy年MM月dd日 HH:mm:ss")
        OO_00oOO.Tables(tblName).DataTable.DataCols("生日").SetFormat("yyyy年MM月dd日")

    End Sub

    ''' <summary>
    ''' Adds a row to the dictionary table named from the selected tab; a tab titled X maps to
    ''' 系统词典_X. The new row's 类别 is set to the tab title, then the last row's first cell is selected
    ''' and editing starts if the table takes focus.
    ''' </summary>
    Public Sub AwnKlyCpDaqrGCxHy(e As Foxtable.ControlEventArgs)
        dim tabCtl as WinForm.TabControl = e.Form.Controls("Tab_页签")
        Dim tabName, tblName As string
        tabName = tabCtl.SelectedPage.Text
        tblName = "系统词典_" & tabName
        Dim row1 As Foxtable.Row = OO_00oOO.Tables(tblName).AddNew()
        row1("类别") = tabName
        e.Form.Controls(tabName).Select()
        OO_00oOO.Tables(tblName).Select(OO_00oOO.Tables(tblName).Rows.Count-1, 0,  OO_00oOO.Tables(tblName).Rows.Count-1, 0)

        If OO_00oOO.Tables(tblName).Focus() = True Then
            OO_00oOO.Tables(tblName).FocusRect = True
            OO_00oOO.Tables(tblName).StartEditing()
        End If
    End Sub

    ''' <summary>
    ''' Any non-empty value change reruns the filter by clicking Btn_数据筛选.
    ''' </summary>
    Public Sub AbwWGO2bToQEt6C7n(e As Foxtable.ControlEventArgs)
        if e.Sender.Value IsNot Nothing then
            Dim btnFilter As WinForm.Button = e.Form.Controls("Btn_数据筛选")
            btnFilter.PerformClick()
        End if
    End Sub

    Public Sub Ah1U66MjWm3CnIRkO(e As Foxtable.ControlEventArgs)
        OO_00oOO.Forms("系统词典").Show(Int32.MaxValue, Int32.MaxValue)
    End Sub

    ''' <summary>
    ''' Discards unsaved company changes before closing.
    ''' </summary>
    Public Sub AP0Tq0p0oTYYDtfnz(e As Foxtable.ControlEventArgs)
        OO_00oOO.DataTables("公司信息").RejectChanges()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Cancels a family member edit: changes are rejected, the add, modify and delete buttons come
    ''' back, confirm and cancel are hidden, the inputs are locked, and the grid is enabled again.
    ''' </summary>
    Public Sub ABdXOzgw9F60hFjl3(e As Foxtable.ControlEventArgs)
        Dim TableName As String = "家庭成员"
        OO_00oOO.DataTables(TableName).RejectChanges()
        e.Form.Controls("Btn_增加").Visible = True
        e.Form.Controls("Btn_修改").Visible = True
        e.Form.Controls("Btn_删除").Visible = True
        e.Form.Controls("Btn_确定").Visible = False
        e.Form.Controls("Btn_取消").Visible = False
        e.Form.Controls("Txt_家庭成员").Enabled = False
        e.Form.Controls("Txt_备注").Enabled = False
        e.Form.Controls("Comb_性别").Enabled = False
        e.Form.Controls("DatePk_生日").Enabled = False
        OO_00oOO.Tables(TableName).AllowEdit = False
        e.Form.Controls("Tbl_家庭成员").Enabled = True
        e.Form.Controls("Tbl_家庭成员").Select()
    End Sub

    ''' <summary>
    ''' Runs the filter and then the statistics with form redraw suspended, so the form repaints
    ''' once after both have finished.
    ''' </summary>
    Public Sub ANNNhMRC6CjEd3XhQ(e As Foxtable.ControlEventArgs)
        if e.Sender.Value IsNot Nothing then
            Dim btnFilter, btnCount As WinForm.Button
            btnFilter = e.Form.Controls("Btn_数据筛选")
            btnCount = e.Form.Controls("Btn_数据统计")
            e.Form.StopRedraw()
            btnFilter.PerformClick()
            btnCount.PerformClick()
            e.Form.ResumeRedraw()
        End if
    End Sub

    ''' <summary>
    ''' Picks an Excel file to import. On OK the sheet choice and the preview rows are cleared,
    ''' because they belonged to the previous file. Cancelling changes nothing.
    ''' </summary>
    Public Sub ANlf6026vEbITRSvS(e As Foxtable.ControlEventArgs)
        Dim dlg As New OpenFileDialog()
        dlg.Filter = "Excel 97-2003文件(*.xls)|*.xls|Excel 2007文件(*.xlsx)|*.xlsx"
        If dlg.ShowDialog() = DialogResult.OK Then
            e.Form.Controls("Txt_导入文件").Text = dlg.FileName
            e.Form.Controls("Comb_表单").Text = ""
            e.Form.Controls("TblImport").Table.DataTable.DataRows.Clear()
            e.Form.Controls("Comb_表单").Select()
        End if
    End Sub

End Module

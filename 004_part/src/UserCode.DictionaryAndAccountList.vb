' Event handlers for Foxtable forms. They put record forms into edit or add mode, fill a grouped
' account ListView from saved column settings, export the ledger table to PDF, and chain button
' clicks to drive statistics and charts. They also load dictionary and lookup tables for combo
' boxes. Each handler finds its controls on e.Form by exact name, so renaming a control on a form
' breaks the matching handler. Handlers share the global variable g_EditFlag: the add handler sets
' it to 1 and the edit handlers set it to 2. Option Compare Text makes string comparisons in this
' module case-insensitive, including the LoadFilter > "" checks and the column-name tests.
Option Compare Text

Partial Public Module UserCode

    ''' <summary>
    ''' Puts the 往来关系 form into edit mode for its current row. It unlocks the table, disables the
    ''' grid so the selection cannot move while editing, enables the input fields, and swaps the
    ''' add/delete/modify buttons for confirm/cancel.
    ''' </summary>
    Public Sub AT6h7RJLpmcNrWtZG(ByVal e As Foxtable.ControlEventArgs)


        Dim ds As String = "往来关系"

        ' With no current row there is nothing to edit, so the form is left exactly as it was.
        If Foxtable.OO_00oOO.Tables(ds).Current Is Nothing Then

            Exit Sub

        Else

            Foxtable.OO_00oOO.Tables(ds).AllowEdit = True

            e.Form.Controls("Tbl_往来关系").Enabled = False

            e.Form.Controls("Txt_关系名").Enabled = True

            e.Form.Controls("Comb_关系").Enabled = True

            e.Form.Controls("Txt_手机").Enabled = True

            e.Form.Controls("Txt_电话").Enabled = True

            e.Form.Controls("Txt_传真").Enabled = True

            e.Form.Controls("Txt_邮件").Enabled = True

            e.Form.Controls("Txt_地址").Enabled = True

            e.Form.Controls("Btn_确定").Visible = True

            e.Form.Controls("Btn_取消").Visible = True

            e.Form.Controls("Btn_增加").Visible = False

            e.Form.Controls("Btn_删除").Visible = False

            e.Form.Controls("Btn_修改").Visible = False

            ' Set before focusing the first field, so that g_EditFlag already holds 2 when the
            ' user confirms or cancels.
            Foxtable.OO_00oOO.Vars("g_EditFlag") = 2

            e.Form.Controls("Txt_关系名").Select

        End If

    End Sub


    ''' <summary>
    ''' Saves each column-width settings table only when it has pending changes, so nothing is
    ''' written if the user edited neither.
    ''' </summary>
    Public Sub AzlvDLvHGvt4MXL3w(ByVal e As Foxtable.ControlEventArgs)

        Dim ds1 As String
        Dim ds2 As String

        ds1 = "表列宽设置_Tbl_显示"

        ds2 = "表列宽设置_Tbl_隐藏"

        If Foxtable.OO_00oOO.Tables(ds1).DataTable.HasChanges Then

            Foxtable.OO_00oOO.Tables(ds1).DataTable.Save()

        End If

        If Foxtable.OO_00oOO.Tables(ds2).DataTable.HasChanges Then

            Foxtable.OO_00oOO.Tables(ds2).DataTable.Save()

        End If

    End Sub


    ''' <summary>
    ''' Loads the account list. It suspends redraw and clears groups, rows and images, so reopening
    ''' does not duplicate them. It then builds groups from the dictionary, columns from saved
    ''' settings, and one row per account, and finally locks the detail fields read-only.
    ''' </summary>
    Public Sub ALtJD4whDdR010tVl(ByVal e As Foxtable.FormEventArgs)

        Dim Lstview As Foxtable.WinForm.ListView
        Lstview = e.Form.Controls("LstViewAccount")
        Lstview.StopRedraw()
        Lstview.Groups.Clear()
        Lstview.Rows.Clear()
        Lstview.Images.Clear()

        Lstview.View = System.Windows.Forms.View.Details
        Lstview.GridLines = True

        ' A leftover load filter would hide accounts, so the filter is cleared and the table
        ' reloaded. When the filter is already empty, the reload is skipped.
        If Foxtable.OO_00oOO.DataTables("账户名称").LoadFilter > "" Then

            Foxtable.OO_00oOO.DataTables("账户名称").LoadFilter = ""

            Foxtable.OO_00oOO.DataTables("账户名称").Load


        End If


        ' 添加组
        Dim lvGrp As Foxtable.WinForm.ListViewGroup

        Dim strGrp As String


        ' Group names come from 词典 rows whose 类别 is 基本账户, in _SortKey order. Each group's Name is
        ' what the row assignment further down matches against.
        For Each strGrp In Foxtable.OO_00oOO.DataTables("词典").SQLGetValues("名称", "[类别]='基本账户'", "_SortKey")

            lvGrp = Lstview.Groups.Add

            lvGrp.Name = strGrp

            lvGrp.Text = strGrp

        Next

        Dim dr As Foxtable.DataRow
        Dim colListview As Foxtable.WinForm.ListViewColumn

        Dim Cmd As Foxtable.SQLCommand

        Cmd = New Foxtable.SQLCommand

        Cmd.ConnectionName = Foxtable.OO_00oOO.Vars("AppDBConnectName")

        ' The query reads the settings rows for the 账户名称 table in _SortKey order, which fixes the
        ' left-to-right order of the columns.
        Cmd.CommandText = "Select * from {" & "表列宽设置" & "} Where [表名称]='账户名称'" & " Order By [_SortKey]"

        Dim dtColWidth As Foxtable.DataTable

        dtColWidth = Cmd.ExecuteReader

        For Each dr In dtColWidth.DataRows

            ' Only settings rows with 显隐 True become columns. The same test in the row loop keeps
            ' the cells aligned with these columns.
            If dr.Item("显隐") = True Then

                colListview = Lstview.Columns.Add
                colListview.Text = dr.Item("列标题")
                colListview.Name = dr.Item("列名")
                colListview.Width = dr.Item("宽度")

            End If

        Next

        Dim drAccount As Foxtable.DataRow
        Dim item As Foxtable.DataRow
        Dim rowLstv As Foxtable.WinForm.ListViewRow


        For Each drAccount In Foxtable.OO_00oOO.DataTables("账户名称").DataRows

            rowLstv = Lstview.Rows.Add

            For Each item In dtColWidth.DataRows

                If item("显隐") = True Then

                    Dim 列名 As Object = item("列名")

                    ' Amount columns are formatted as currency under the current culture; for
                    ' example, 1234.5 shows as ¥1,234.50 under a Chinese culture. Timestamp
                    ' columns get a year/month/day pattern with Chinese unit characters plus a
                    ' 24-hour time. Any other column copies the raw value.
                    If 列名 = "初始金额" OrElse 列名 = "当前金额" Then

                        rowLstv(item("列名")) = Format(drAccount.Item(item("列名")), "C")

                    ElseIf 列名 = "创建时间" OrElse 列名 = "更新时间" Then

                        rowLstv(item("列名")) = Format(drAccount.Item(item("列名")), "yyyy年MM月dd日 HH:mm:ss")

                    Else

                        rowLstv(item("列名")) = drAccount.Item(item("列名"))

                    End If


                End If

            Next

            ' The source DataRow is kept in Tag so code reading a selected ListView row can reach
            ' the underlying record.
            rowLstv.Tag = drAccount

            ' The group is set by name, so an account whose 基本账户 value matches one of the
            ' dictionary group names appears under that group.
            rowLstv.Group = drAccount.Item("基本账户")


        Next

        ' These lookups require both amount columns to have been added above, that is, marked
        ' visible in the settings.
        Lstview.Columns("初始金额").TextAlign = System.Windows.Forms.HorizontalAlignment.Right

        Lstview.Columns("当前金额").TextAlign = System.Windows.Forms.HorizontalAlignment.Right

        ' The table and the detail fields start read-only; an edit handler enables them when
        ' needed.
        Foxtable.OO_00oOO.Tables("账户名称").AllowEdit = False

        e.Form.Controls("Txt_初始金额").Enabled = False

        e.Form.Controls("Txt_当前金额").Enabled = False

        e.Form.Controls("Txt_账户名称").Enabled = False

        e.Form.Controls("Comb_基本账户").Enabled = False


        e.Form.Controls("Comb_账户币种").Enabled = False

        e.Form.Controls("Txt_备注").Enabled = False

        Dim Txt_初始金额 As Foxtable.WinForm.TextBox
        Dim Txt_当前金额 As Foxtable.WinForm.TextBox


        Txt_初始金额 = e.Form.Controls("Txt_初始金额")
        Txt_当前金额 = e.Form.Controls("Txt_当前金额")

        Txt_初始金额.FormatString = "C"
        Txt_当前金额.FormatString = "C"

        Lstview.ResumeRedraw()

        ' The first row is selected only after redraw resumes, and only if the list has rows; an
        ' empty list leaves nothing selected.
        If Lstview.Rows.Count > 0 Then
            Lstview.Rows(0).Selected = True
        End If

    End Sub


    ''' <summary>
    ''' Routes this action through the cancel button's own click handler, so both paths share one
    ''' cancel routine.
    ''' </summary>
    Public Sub AcKJkqh7DQf7DYz1s(ByVal e As Foxtable.ControlEventArgs)

        Dim Btn取消 As Foxtable.WinForm.Button

        Btn取消 = e.Form.Controls("Btn_取消")

        Btn取消.PerformClick()

    End Sub


    ''' <summary>
    ''' Exports the 流水账 table to PDF with a title, a date-range subtitle and page footers, then
    ''' opens the saved file.
    ''' </summary>
    Public Sub AVHlQUdG48eqZISsO(ByVal e As Foxtable.ControlEventArgs)


        Dim ds As String = "流水账"


        Dim StartDatePk As Foxtable.WinForm.DateTimePicker
        Dim EndDatePk As Foxtable.WinForm.DateTimePicker


        StartDatePk = e.Form.Controls("DatePk_开始日期")

        EndDatePk = e.Form.Controls("DatePk_结束日期")


        '打印预览的标题可以动态输入不同的值，比如把和日期相关的说明加到标题中

        Dim myPrintInfo As Foxtable.PrintInfo = Foxtable.OO_00oOO.Tables(ds).PrintInfo

        myPrintInfo.Title = "账户资金流动明细"

        ' Both picker values are formatted with year, month and day unit characters and joined
        ' with "--" to show the range covered by the export.
        myPrintInfo.SubTitle = Format(StartDatePk.Value, "yyyy年MM月dd日") & "--" & Format(EndDatePk.Value, "yyyy年MM月dd日")

        ' [PageNo] and [PageCount] are placeholders that the printout fills with the current page
        ' number and the total page count.
        myPrintInfo.PageFooter = "第[PageNo]页,共[PageCount]页"


        myPrintInfo.PageFooterLine = True


        myPrintInfo.LandScape = True  '横向打印


        myPrintInfo.PaperKind = System.Drawing.Printing.PaperKind.A4   '纸张使用A4

        myPrintInfo.FitIntoPage = True   '指定将表格按横向或纵向调整为一页

        '选择文件名和保存路径

        Dim MyFileDialog As New System.Windows.Forms.SaveFileDialog

        MyFileDialog.Filter = "Adobe PDF 文件(*.pdf)|*.pdf"

        ' If the dialog is cancelled, no file is written or opened.
        If MyFileDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then

            Foxtable.OO_00oOO.Tables(ds).SavePDF(MyFileDialog.FileName)  '保存为PDF格式

            ' Starting a process on the PDF path opens it in the program associated with .pdf
            ' files.
            Dim MyProcess As New Foxtable.Process

            MyProcess.File = MyFileDialog.FileName

            MyProcess.Start()

        End If


    End Sub


    ''' <summary>
    ''' Runs the full statistics pipeline, but only when both a year and a month are selected. It
    ''' clicks six buttons in a fixed order: settings, filter, build table, statistics, then the two
    ''' pie charts. Redraw is suspended around the sequence so the form repaints once at the end.
    ''' </summary>
    Public Sub AU4u9fyGtY6n2DmjR(ByVal e As Foxtable.ControlEventArgs)

        Dim Year As Foxtable.WinForm.ComboBox
        Dim Month As Foxtable.WinForm.ComboBox
        Dim SetBtn As Foxtable.WinForm.Button
        Dim FilterDataBtn As Foxtable.WinForm.Button
        Dim StatBtn As Foxtable.WinForm.Button
        Dim CreateStatTblBtn As Foxtable.WinForm.Button
        Dim CreatePicbtn As Foxtable.WinForm.Button
        Dim CreatePicbtn1 As Foxtable.WinForm.Button

        Year = e.Form.Controls("Comb_年")
        Month = e.Form.Controls("Comb_月")

        If Year.Value Is Nothing Then

            Exit Sub

        ElseIf Month.Value Is Nothing Then

            Exit Sub

        Else

            SetBtn = e.Form.Controls("Btn_数据设置")
            FilterDataBtn = e.Form.Controls("Btn_数据筛选")
            StatBtn = e.Form.Controls("Btn_数据统计")
            CreateStatTblBtn = e.Form.Controls("Btn_生成统计表")
            CreatePicbtn = e.Form.Controls("Btn_生成饼图")
            CreatePicbtn1 = e.Form.Controls("Btn_生成饼图1")

            e.Form.StopRedraw()

            SetBtn.PerformClick()
            FilterDataBtn.PerformClick()       '数据筛选
            CreateStatTblBtn.PerformClick()    '生成统计表
            StatBtn.PerformClick()             '数据统计
            CreatePicbtn.PerformClick()        '生成饼图
            CreatePicbtn1.PerformClick()       '生成饼图1

            e.Form.ResumeRedraw()

        End If

    End Sub


    ''' <summary>
    ''' Opens the data-source edit window for the current 数据库信息表 row. g_EditFlag is set to 2 before
    ''' Open, so the value is already in place while the window opens.
    ''' </summary>
    Public Sub ANclEu6fDUiAVTI4P(ByVal e As Foxtable.ControlEventArgs)

        Dim strTblName As String

        strTblName = "数据库信息表"

        If Foxtable.OO_00oOO.Tables(strTblName).Current Is Nothing Then

            Exit Sub

        End If

        Foxtable.OO_00oOO.Vars("g_EditFlag") = 2

        Foxtable.OO_00oOO.Forms("数据源编辑窗口").Open()

    End Sub


    ''' <summary>
    ''' Brings back Foxtable's own system menu, main window and table captions.
    ''' </summary>
    Public Sub A8YPTAUz9RDbHgpaW(ByVal e As Foxtable.ControlEventArgs)

        Foxtable.Syscmd.Project.OpenSystemMenu()
        Foxtable.OO_00oOO.BaseMainForm.Show()
        Foxtable.OO_00oOO.TableCaptionVisible = True

    End Sub


    ''' <summary>
    ''' Parses the sender's text as a date. On success, it builds a Foxtable.Lunar from the year,
    ''' month and day together with the leap-month checkbox, and puts that object's SolarDate into
    ''' the solar birthday picker. Text that does not parse changes nothing.
    ''' </summary>
    Public Sub A6KDR3ZGijO0kBgRy(ByVal e As Foxtable.ControlEventArgs)

        If e.Sender.Value Is Nothing Then

            Exit Sub

        End If


        Dim DatePk_Solar As Foxtable.WinForm.DateTimePicker

        DatePk_Solar = e.Form.Controls("阳历生日日期控件")

        Dim ChkBox_闰月 As Foxtable.WinForm.CheckBox

        ChkBox_闰月 = e.Form.Controls("ChkBox_闰月")

        Dim SolarDateValue As DateTime

        '如果阳历生日文本控件输入有效，就赋值给阳历生日日期时间控件

        If DateTime.TryParse(e.Sender.Value, SolarDateValue) Then

            Dim myLunar As New Foxtable.Lunar(SolarDateValue.Year, SolarDateValue.Month, SolarDateValue.Day, ChkBox_闰月.Checked)

            '阳历

            DatePk_Solar.Value = myLunar.SolarDate

            ' WriteValue pushes the new picker value into its bound field right away instead of
            ' waiting for the control to lose focus.
            DatePk_Solar.WriteValue()


        End If


    End Sub


    Public Sub ACsJbNeGub7UAYWEp(ByVal e As Foxtable.ControlEventArgs)

        ' Uses the same 词典 query as the account-list groups (类别 基本账户, _SortKey order), so the
        ' combo choices match the ListView group names.
        e.Sender.ComboList = Foxtable.OO_00oOO.DataTables("词典").SQLGetComboListString("名称", "[类别]='基本账户'", "_SortKey")

    End Sub


    Public Sub ABYvfgScuwtbqpaxj(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()

    End Sub


    ''' <summary>
    ''' Loads 民族表 the first time it is needed, clears any filter so every entry is present, then
    ''' lists 民族名称 ordered by 序号 in the combo box.
    ''' </summary>
    Public Sub A2bamDzqAO0a3H898(ByVal e As Foxtable.ControlEventArgs)

        Dim strTblName As String

        strTblName = "民族表"

        If Not Foxtable.OO_00oOO.DataTables.Contains(strTblName) Then

            Foxtable.OO_00oOO.DataTables.Load(strTblName)

            Foxtable.OO_00oOO.DataTables(strTblName).LoadFilter = ""

            Foxtable.OO_00oOO.DataTables(strTblName).Load()

        End If

        e.Sender.ComboList = Foxtable.OO_00oOO.DataTables(strTblName).GetComboListString("民族名称", "", "序号")

    End Sub


    Public Sub AGBqp2CMPHQTY913Q(ByVal e As Foxtable.ControlEventArgs)

        Dim FormTbl As String

        FormTbl = e.Form.Controls("Txt_加载表").Value


        ' Blank input does nothing. A name that matches a loaded table reloads that table in full;
        ' any other name shows a message.
        If FormTbl > "" Then

            If Foxtable.OO_00oOO.DataTables.Contains(FormTbl) Then

                Foxtable.OO_00oOO.DataTables(FormTbl).LoadFilter = ""

                Foxtable.OO_00oOO.DataTables(FormTbl).Load()

            Else

                System.Windows.Forms.MessageBox.Show("此表不存在")

            End If

        End If


    End Sub


    ''' <summary>
    ''' Moves the current row down by one. It swaps only the 类别 and 名称 values with the next row,
    ''' then advances Position so the cursor follows the moved values. For example, with 3 rows and
    ''' Position 1, rows 1 and 2 swap and Position becomes 2. At Position 2, the last row, nothing
    ''' happens.
    ''' </summary>
    Public Sub AM3SIusJbKxjZEMac(ByVal e As Foxtable.ControlEventArgs)

        If Foxtable.OO_00oOO.CurrentTable.Position <> Foxtable.OO_00oOO.CurrentTable.Rows.Count - 1 Then

            Dim Dr1 As Foxtable.Row
            Dim Dr2 As Foxtable.Row
            Dim str类别 As String
            Dim str名称 As String


            Dr1 = Foxtable.OO_00oOO.CurrentTable.Current

            Dr2 = Foxtable.OO_00oOO.CurrentTable.Rows(Foxtable.OO_00oOO.CurrentTable.Current.Index + 1)

            str类别 = Dr2.Item("类别")

            str名称 = Dr2.Item("名称")

            Dr2.Item("类别") = Dr1.Item("类别")

            Dr2.Item("名称") = Dr1.Item("名称")

            Dr1.Item("类别") = str类别

            Dr1.Item("名称") = str名称

            Foxtable.OO_00oOO.CurrentTable.Position += 1

        End If

    End Sub


    ''' <summary>
    ''' Setting up the dictionary form relies on a naming rule: each tab page's Text must be the
    ''' name of a table control on the form, and "系统词典_" plus that text must name a table. 词典 is
    ''' reloaded first without a filter so every tab sees all rows.
    ''' </summary>
    Public Sub AtgHaU1QrzcEvKcUJ(ByVal e As Foxtable.FormEventArgs)

        Dim TabControl1 As Foxtable.WinForm.TabControl

        '表名称
        Dim tblName As String

        TabControl1 = e.Form.Controls("Tab_页签")

        tblName = "词典"

        If Foxtable.OO_00oOO.DataTables(tblName).LoadFilter > "" Then

            Foxtable.OO_00oOO.DataTables(tblName).LoadFilter = ""

            Foxtable.OO_00oOO.DataTables(tblName).Load()

        End If

        Dim j As Integer

        For j = 0 To TabControl1.TabPages.Count - 1

            '页签页标题
            Dim T As String = TabControl1.TabPages(j).Text
            Dim str As String = "系统词典_" & T
            Dim Tbl As Foxtable.Table
            ' 获取表控件
            Tbl = e.Form.Controls(T).Table

            Dim Grid1 As C1.Win.C1FlexGrid.C1FlexGrid
            ' 获取控件
            Grid1 = Tbl.Grid

            Grid1.BackColor = System.Drawing.Color.Transparent

            Grid1.Styles.EmptyArea.BackColor = System.Drawing.Color.Transparent

            Foxtable.OO_00oOO.Tables(str).ExtendLastCol = True

        Next

        ' Only the 基本账户 tab is filtered; the other dictionary tables keep whatever rows they show.
        Foxtable.OO_00oOO.Tables("系统词典_基本账户").Filter = "类别 = '基本账户'"

    End Sub


    Public Sub AcGWCnxu0bMuN33sJ(ByVal e As Foxtable.FormEventArgs)

        ' Saves 词典 only when it has unsaved changes, so closing the form after just viewing it
        ' writes nothing.
        If Foxtable.OO_00oOO.DataTables("词典").HasChanges = True Then

            Foxtable.OO_00oOO.DataTables("词典").Save()

        End If

    End Sub


    ''' <summary>
    ''' Reruns only the filter and statistics steps of the full pipeline, leaving the statistics
    ''' table and the charts as they are.
    ''' </summary>
    Public Sub A2D6pSE8OqRgE3Zd8(ByVal e As Foxtable.ControlEventArgs)

        Dim FilterDataBtn As Foxtable.WinForm.Button
        Dim StatBtn As Foxtable.WinForm.Button

        e.Form.StopRedraw()

        FilterDataBtn = e.Form.Controls("Btn_数据筛选")
        StatBtn = e.Form.Controls("Btn_数据统计")

        FilterDataBtn.PerformClick()       '数据筛选

        StatBtn.PerformClick()             '数据统计

        e.Form.ResumeRedraw()

    End Sub


    Public Sub AjsRO5h1DsQL8NJrr(ByVal e As Foxtable.ControlEventArgs)

        Dim ChartBaseCount As Foxtable.WinForm.Chart


        ChartBaseCount = e.Form.Controls("ChartBaseCount")

        ChartBaseCount.Print

    End Sub


    ''' <summary>
    ''' Adds a new family-member row stamped with the current time in 创建时间. It then disables the
    ''' grid, shows confirm/cancel, enables and clears the input fields, and sets g_EditFlag to 1.
    ''' </summary>
    Public Sub AOT4a8UbVaY7QBRKR(ByVal e As Foxtable.ControlEventArgs)

        Dim strTbl As String = "家庭成员"
        Dim r As Foxtable.Row

        Foxtable.OO_00oOO.Tables(strTbl).AllowEdit = True

        Foxtable.OO_00oOO.Tables(strTbl).StopRedraw()


        e.Form.Controls("Tbl_家庭成员").Enabled = False

        r = Foxtable.OO_00oOO.Tables(strTbl).AddNew()

        r.Item("创建时间") = Now

        e.Form.Controls("Btn_增加").Visible = False

        e.Form.Controls("Btn_修改").Visible = False

        e.Form.Controls("Btn_删除").Visible = False

        e.Form.Controls("Btn_确定").Visible = True

        e.Form.Controls("Btn_取消").Visible = True

        e.Form.Controls("Txt_家庭成员").Enabled = True

        e.Form.Controls("Txt_备注").Enabled = True

        e.Form.Controls("Comb_性别").Enabled = True

        e.Form.Controls("DatePk_生日").Enabled = True

        e.Form.Controls("Txt_家庭成员").Text = ""

        e.Form.Controls("Comb_性别").Text = ""

        e.Form.Controls("DatePk_生日").Value = Nothing

        e.Form.Controls("Txt_备注").Text = ""

        e.Form.Controls("Txt_更新时间").Text = ""

        e.Form.Controls("Txt_家庭成员").Select()

        Foxtable.OO_00oOO.Vars("g_EditFlag") = 1

        ' Redraw was stopped before AddNew, so resuming it here repaints the table once, with the
        ' new row already in place.
        Foxtable.OO_00oOO.Tables(strTbl).ResumeRedraw()

    End Sub


End Module

' Holds the event handlers behind the ribbon tabs and buttons, the application menu and the
' context menus of a Foxtable project. Most handlers are thin: they open a named form, start an
' external process, run a Syscmd command on the current table, or find a button on an open form
' and call its PerformClick so the ribbon reuses that button's own logic. The memo editing
' handlers each choose one of two RichTextBox controls on the memo form from its selected tab
' page, then act on that box's selection. The three page handlers keep the navigation form's page
' index in step with the ribbon tab and show the ConfigBar items only on the third page. 表格筛选菜单绑定
' rebuilds the table filter menu each time it opens, from the selected column's type and the
' current cell's value. Option Compare Text makes the = and > string tests in this module text
' comparisons that ignore case.
Option Compare Text
Imports Foxtable
Imports System.Windows.Forms

''' <summary>
''' Each Sub takes one event-args argument matching the kind of item that raises it. Most ignore it;
''' the colour handlers read the picked colour from e, and the two menu-binding handlers read the
''' menu being shown from e.
''' </summary>
Public Module UserCode

#Region "RibbonButton和Tab的事件代码"

    Public Sub 软件注册(ByVal e As RibbonButtonEventArgs)


        ' Every form opener in this module passes the same two Integer.MaxValue arguments to Open;
        ' keep them in step if the way forms are opened changes.
        OO_00oOO.Forms("软件注册窗口").Open(Integer.MaxValue, Integer.MaxValue)


    End Sub

    Public Sub 加入到群(ByVal e As RibbonButtonEventArgs)

        ' Foxtable.Process is given a URI rather than a program path, so what opens depends on the
        ' program the system has registered for that scheme.
        Dim proc As New Foxtable.Process
        proc.File = "tencent://message/?uin=10000000"
        proc.Start()
    End Sub

    Public Sub 联系我们(ByVal e As RibbonButtonEventArgs)

        Dim proc As New Foxtable.Process
        ' A mailto address is handed to the system, which passes it to the default mail program.
        proc.File = "mailto:service@company.example"
        proc.Start()
    End Sub

    ''' <summary>
    ''' The three page handlers map ribbon tabs to pages of Tab_功能页面: this one selects page 0,
    ''' Tab_功能 page 1 and Tab_配置 page 2.
    ''' </summary>
    Public Sub Tab_主菜单(ByVal e As RibbonTabEventArgs)
        Dim Form As WinForm.Form = OO_00oOO.Forms("系统导航窗口")
        ' The navigation form is opened first if needed, so switching tabs also brings the form up
        ' after it was closed.
        If Not Form.Opened Then
            Form.Open(Integer.MaxValue, Integer.MaxValue)

        End If

        Dim tabcontrol As WinForm.TabControl = Form.Controls("Tab_功能页面")

        ' The index is written only when it differs from the current one.
        If tabcontrol.SelectedIndex <> 0 Then
            tabcontrol.SelectedIndex = 0

        End If

        ' The items are typed As Object, so Visible is resolved late, at run time; an item without
        ' a Visible property would raise an error only when this loop reaches it. The ConfigBar
        ' items stay hidden on every page except page 2.
        For Each btn_form As Object In OO_00oOO.ConfigBar.Items
            btn_form.Visible = False

        Next

    End Sub

    ''' <summary>
    ''' Same steps as Tab_主菜单, but for page 1; the ConfigBar items are hidden here too.
    ''' </summary>
    Public Sub Tab_功能(ByVal e As RibbonTabEventArgs)

        Dim Form As WinForm.Form = OO_00oOO.Forms("系统导航窗口")
        If Not Form.Opened Then
            Form.Open(Integer.MaxValue, Integer.MaxValue)

        End If

        Dim tabcontrol As WinForm.TabControl = Form.Controls("Tab_功能页面")

        If tabcontrol.SelectedIndex <> 1 Then
            tabcontrol.SelectedIndex = 1

        End If

        For Each btn_form As Object In OO_00oOO.ConfigBar.Items
            btn_form.Visible = False

        Next

    End Sub

    ''' <summary>
    ''' Page 2 is the only page whose handler makes the ConfigBar items visible.
    ''' </summary>
    Public Sub Tab_配置(ByVal e As RibbonTabEventArgs)

        Dim Form As WinForm.Form = OO_00oOO.Forms("系统导航窗口")
        If Not Form.Opened Then
            Form.Open(Integer.MaxValue, Integer.MaxValue)

        End If

        Dim tabcontrol As WinForm.TabControl = Form.Controls("Tab_功能页面")

        If tabcontrol.SelectedIndex <> 2 Then
            tabcontrol.SelectedIndex = 2

        End If


        ' Showing the items here is undone by the other page handlers and by the two Tab_切换
        ' handlers whenever the page is no longer 2.
        For Each btn_form As Object In OO_00oOO.ConfigBar.Items
            btn_form.Visible = True

        Next

    End Sub

    ''' <summary>
    ''' Keeps the ConfigBar in line with whatever page is selected, without changing the page
    ''' itself. Unlike the three handlers above, it does not open the navigation form first.
    ''' </summary>
    Public Sub Tab_切换_1(ByVal e As RibbonTabEventArgs)

        Dim tabcontrol As WinForm.TabControl = OO_00oOO.Forms("系统导航窗口").Controls("Tab_功能页面")

        ' Only index 2 shows the items; any other index, including 0, 1 or a page added later,
        ' hides them.
        If tabcontrol.SelectedIndex = 2 Then
            For Each btn_form As Object In OO_00oOO.ConfigBar.Items
                btn_form.Visible = True
            Next
        Else
            For Each btn_form As Object In OO_00oOO.ConfigBar.Items
                btn_form.Visible = False
            Next
        End If

    End Sub

    ''' <summary>
    ''' Identical to Tab_切换_1; a change to one should be made to both so the two tabs behave alike.
    ''' </summary>
    Public Sub Tab_切换_2(ByVal e As RibbonTabEventArgs)

        Dim tabcontrol As WinForm.TabControl = OO_00oOO.Forms("系统导航窗口").Controls("Tab_功能页面")

        If tabcontrol.SelectedIndex = 2 Then
            For Each btn_form As Object In OO_00oOO.ConfigBar.Items
                btn_form.Visible = True
            Next
        Else
            For Each btn_form As Object In OO_00oOO.ConfigBar.Items
                btn_form.Visible = False
            Next
        End If

    End Sub

    ''' <summary>
    ''' The menu item's own Text is the toggle state: it names the action the next click will take.
    ''' </summary>
    Public Sub 显示隐藏菜单(ByVal e As RibbonButtonEventArgs)

        ' Example: with Text 显示菜单 the click swaps in the hide image, relabels the item 隐藏菜单 and
        ' makes every ribbon tab visible; the next click takes the Else branch.
        If OO_00oOO.ApplicationMenu.LeftItems("菜单控制").Text = "显示菜单" Then
            OO_00oOO.ApplicationMenu.LeftItems("菜单控制").LargeImage = OO_00oOO.GetImage("MainMenuHide_32.png")
            OO_00oOO.ApplicationMenu.LeftItems("菜单控制").Text = "隐藏菜单"

            For Each tab As RibbonMenu.Tab In OO_00oOO.RibbonTabs
                tab.Visible = True

            Next

        Else
            ' Any label other than 显示菜单 counts as the shown state, so this branch hides every
            ' ribbon tab and restores the show label and image.
            OO_00oOO.ApplicationMenu.LeftItems("菜单控制").LargeImage = OO_00oOO.GetImage("MainMenuShow_32.png")
            OO_00oOO.ApplicationMenu.LeftItems("菜单控制").Text = "显示菜单"

            For Each tab As RibbonMenu.Tab In OO_00oOO.RibbonTabs
                tab.Visible = False

            Next

        End If

    End Sub

    Public Sub 帮助(ByVal e As RibbonButtonEventArgs)
        OO_00oOO.ShowHelpWindow()


    End Sub

    Public Sub 项目更新(ByVal e As RibbonButtonEventArgs)
        Syscmd.Project.Update()
    End Sub

    Public Sub 压缩项目(ByVal e As RibbonButtonEventArgs)
        Syscmd.Project.Compact(True)
    End Sub

    Public Sub 退出系统(ByVal e As RibbonButtonEventArgs)
        Syscmd.Project.Exit(False)
    End Sub

    Public Sub 参数设置(ByVal e As RibbonButtonEventArgs)
        OO_00oOO.Forms("参数设置").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub 表列宽设置(ByVal e As RibbonButtonEventArgs)
        OO_00oOO.Forms("表列宽设置").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub 二维码信息(ByVal e As RibbonButtonEventArgs)
        OO_00oOO.Forms("二维码信息").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Loads the company table on first use only. Later clicks find it in DataTables and go
    ''' straight to opening the form.
    ''' </summary>
    Public Sub 单位管理(ByVal e As RibbonButtonEventArgs)
        Dim tbName As String = "公司信息"
        If Not OO_00oOO.DataTables.Contains(tbName) Then
            OO_00oOO.DataTables.Load(tbName)
            OO_00oOO.DataTables(tbName).LoadFilter = ""
            ' The connection is chosen from the project variable AppDBConnectName at first load;
            ' because the Contains test skips this block afterwards, changing that variable later
            ' does not rebind a table already loaded.
            OO_00oOO.DataTables(tbName).ChangeConnection(OO_00oOO.Vars.Var("AppDBConnectName"))
        End If
        OO_00oOO.Forms("单位管理").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

#End Region

#Region "导航窗口按钮事件代码"

    Public Sub 收入管理(ByVal e As RibbonButtonEventArgs)
        ' Does nothing while the navigation form is closed. The ribbon item only replays the
        ' navigation button's click, so the real work sits in that button's handler.
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            ' The control name must match the button's name on the navigation window exactly, or
            ' the lookup below finds no button to click.
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_收入管理")
            btn.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as 收入管理: the button name after Btn_ matches the handler name.
    ''' </summary>
    Public Sub 收入分类(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_收入分类")
            btn.PerformClick()
        End If
    End Sub

    Public Sub 收入统计分析(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_收入统计分析")
            btn.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' The expense handlers mirror the income handlers, each clicking its Btn_ counterpart only
    ''' while the navigation form is open.
    ''' </summary>
    Public Sub 支出管理(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_支出管理")
            btn.PerformClick()
        End If
    End Sub

    Public Sub 支出分类(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_支出分类")
            btn.PerformClick()
        End If
    End Sub

    Public Sub 支出统计分析(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_支出统计分析")
            btn.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Accounts, contacts and the loan and transfer pages follow the same open-form check and
    ''' named-button click.
    ''' </summary>
    Public Sub 账户管理(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_账户管理")
            btn.PerformClick()
        End If
    End Sub

    Public Sub 往来关系(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_往来关系")
            btn.PerformClick()
        End If
    End Sub

    Public Sub 借入管理(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_借入管理")
            btn.PerformClick()
        End If
    End Sub

    Public Sub 借出管理(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_借出管理")
            btn.PerformClick()
        End If
    End Sub

    Public Sub 转账管理(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_转账管理")
            btn.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' The report buttons are reached the same way; renaming a report button on the form requires
    ''' renaming the string here.
    ''' </summary>
    Public Sub 月汇总收支明细表(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_月汇总收支明细表")
            btn.PerformClick()
        End If
    End Sub

    Public Sub 资金流动明细表(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_资金流动明细表")
            btn.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' The last two navigation handlers cover the family members and currency type pages.
    ''' </summary>
    Public Sub 家庭成员(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_家庭成员")
            btn.PerformClick()
        End If
    End Sub

    Public Sub 货币类型(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("系统导航窗口").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("系统导航窗口").Controls("Btn_货币类型")
            btn.PerformClick()
        End If
    End Sub

#End Region

#Region "编辑菜单事件代码"

    ''' <summary>
    ''' The memo editing handlers share one lookup: tab page 0 works on MemoListText inside Panel1
    ''' of SplitWinMemo, any other page on MemoText inside PanelMemo.
    ''' </summary>
    Public Sub 撤消(ByVal e As ContextCommandEventArgs)
        ' Leaves quietly when the memo form is closed, so the menu command is harmless elsewhere.
        If Not OO_00oOO.Forms("备忘录管理").Opened Then Exit Sub
        Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

        Dim richbox As RichTextBox

        If TabCon.SelectedIndex = 0 Then
            ' BaseControl gives the underlying Windows Forms control, whose Controls collection is
            ' searched by name and the result treated as a System.Windows.Forms RichTextBox.
            richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
        Else

            richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
        End If
        ' Undo runs only when the box reports something to undo.
        If richbox.CanUndo Then
            richbox.Undo()
        End If
    End Sub

    Public Sub 剪切(ByVal e As ContextCommandEventArgs)
        If Not OO_00oOO.Forms("备忘录管理").Opened Then Exit Sub
        Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

        Dim richbox As RichTextBox

        If TabCon.SelectedIndex = 0 Then
            richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
        Else

            richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
        End If

        ' Cut moves the current selection of the chosen box to the clipboard.
        richbox.Cut()

    End Sub

    Public Sub 复制(ByVal e As ContextCommandEventArgs)
        If Not OO_00oOO.Forms("备忘录管理").Opened Then Exit Sub
        Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

        Dim richbox As RichTextBox

        If TabCon.SelectedIndex = 0 Then
            richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
        Else

            richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
        End If
        ' Copy runs only when at least one character is selected.
        If richbox.SelectionLength > 0 Then richbox.Copy()

    End Sub

    Public Sub 粘贴(ByVal e As ContextCommandEventArgs)
        If Not OO_00oOO.Forms("备忘录管理").Opened Then Exit Sub
        Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

        Dim richbox As RichTextBox

        If TabCon.SelectedIndex = 0 Then
            richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
        Else

            richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
        End If

        ' The paste is skipped when the clipboard holds no text.
        If Clipboard.GetText > "" Then
            richbox.Paste()
        End If
    End Sub

    Public Sub 全选(ByVal e As ContextCommandEventArgs)
        If Not OO_00oOO.Forms("备忘录管理").Opened Then Exit Sub
        Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

        Dim richbox As RichTextBox

        If TabCon.SelectedIndex = 0 Then
            richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
        Else

            richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
        End If
        ' Selects the whole text of whichever box the tab page picked.
        richbox.SelectAll()

    End Sub

    Public Sub 清空(ByVal e As ContextCommandEventArgs)
        If Not OO_00oOO.Forms("备忘录管理").Opened Then Exit Sub
        Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

        Dim richbox As RichTextBox

        If TabCon.SelectedIndex = 0 Then
            richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
        Else

            richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
        End If
        ' Clear empties the entire box, not just the selection.
        richbox.Clear()


    End Sub

    ''' <summary>
    ''' Two font handlers exist with the same body, one for a context menu command and one for a
    ''' ribbon button.
    ''' </summary>
    Public Sub 字体_1(ByVal e As ContextCommandEventArgs)
        If OO_00oOO.Forms("备忘录管理").Opened Then
            Dim fontDlg As FontDialog
            Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

            Dim richbox As RichTextBox

            If TabCon.SelectedIndex = 0 Then
                richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If
            fontDlg = New FontDialog()
            ' The dialog starts from the selection's font; RichTextBox returns Nothing for
            ' SelectionFont when the selection mixes fonts.
            fontDlg.Font = richbox.SelectionFont
            ' Only OK applies the chosen font, to the whole selection; Cancel leaves the text
            ' unchanged.
            If fontDlg.ShowDialog() = DialogResult.OK Then
                richbox.SelectionFont = fontDlg.Font
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as 字体_1, raised from a ribbon button instead of a context menu.
    ''' </summary>
    Public Sub 字体_2(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("备忘录管理").Opened Then
            Dim fontDlg As FontDialog
            Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

            Dim richbox As RichTextBox

            If TabCon.SelectedIndex = 0 Then
                richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If
            fontDlg = New FontDialog()
            fontDlg.Font = richbox.SelectionFont
            If fontDlg.ShowDialog() = DialogResult.OK Then
                richbox.SelectionFont = fontDlg.Font
            End If
        End If
    End Sub

    ''' <summary>
    ''' The toggle state carried in e is not read; each click sets the alignment outright.
    ''' SelectionAlignment applies to the paragraphs the selection touches.
    ''' </summary>
    Public Sub 左对齐(ByVal e As RibbonToggleButtonEventArgs)
        If OO_00oOO.Forms("备忘录管理").Opened Then
            Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

            Dim richbox As RichTextBox

            If TabCon.SelectedIndex = 0 Then
                richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If
            ' Left alignment; the centre and right handlers below differ only in this value.
            richbox.SelectionAlignment = HorizontalAlignment.Left
        End If
    End Sub

    Public Sub 居中对齐(ByVal e As RibbonToggleButtonEventArgs)
        If OO_00oOO.Forms("备忘录管理").Opened Then
            Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

            Dim richbox As RichTextBox

            If TabCon.SelectedIndex = 0 Then
                richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If
            richbox.SelectionAlignment = HorizontalAlignment.Center
        End If
    End Sub

    Public Sub 右对齐(ByVal e As RibbonToggleButtonEventArgs)
        If OO_00oOO.Forms("备忘录管理").Opened Then
            Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

            Dim richbox As RichTextBox

            If TabCon.SelectedIndex = 0 Then
                richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If
            richbox.SelectionAlignment = HorizontalAlignment.Right
        End If
    End Sub

    ''' <summary>
    ''' The colour comes from the picker that raised the event and is applied to the selected text
    ''' of the chosen box.
    ''' </summary>
    Public Sub 字体颜色_1(ByVal e As RibbonColorPickerEventArgs)
        If OO_00oOO.Forms("备忘录管理").Opened Then
            Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

            Dim richbox As RichTextBox

            If TabCon.SelectedIndex = 0 Then
                richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If
            richbox.SelectionColor = e.ColorPicker.Color
        End If
    End Sub

    ''' <summary>
    ''' Identical to 字体颜色_1, for a second colour picker.
    ''' </summary>
    Public Sub 字体颜色_2(ByVal e As RibbonColorPickerEventArgs)
        If OO_00oOO.Forms("备忘录管理").Opened Then
            Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

            Dim richbox As RichTextBox

            If TabCon.SelectedIndex = 0 Then
                richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If
            richbox.SelectionColor = e.ColorPicker.Color
        End If
    End Sub

    ''' <summary>
    ''' Background colour of the selected text, taken from the picker in e.
    ''' </summary>
    Public Sub 背景色_1(ByVal e As RibbonColorPickerEventArgs)
        If OO_00oOO.Forms("备忘录管理").Opened Then
            Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

            Dim richbox As RichTextBox

            If TabCon.SelectedIndex = 0 Then
                richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If
            richbox.SelectionBackColor = e.ColorPicker.Color
        End If
    End Sub

    ''' <summary>
    ''' Identical to 背景色_1, for a second picker.
    ''' </summary>
    Public Sub 背景色_2(ByVal e As RibbonColorPickerEventArgs)
        If OO_00oOO.Forms("备忘录管理").Opened Then
            Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

            Dim richbox As RichTextBox

            If TabCon.SelectedIndex = 0 Then
                richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If
            richbox.SelectionBackColor = e.ColorPicker.Color
        End If
    End Sub

    Public Sub 增加缩进(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("备忘录管理").Opened Then
            Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

            Dim richbox As RichTextBox

            If TabCon.SelectedIndex = 0 Then
                richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If
            ' SelectionIndent is in pixels, so each click moves the selected paragraphs 20 pixels
            ' right; for example 40 becomes 60.
            richbox.SelectionIndent = richbox.SelectionIndent + 20
        End If
    End Sub

    Public Sub 减少缩进(ByVal e As RibbonButtonEventArgs)
        If OO_00oOO.Forms("备忘录管理").Opened Then
            Dim TabCon As WinForm.TabControl = OO_00oOO.Forms("备忘录管理").Controls("备忘录页面")

            Dim richbox As RichTextBox

            If TabCon.SelectedIndex = 0 Then
                richbox = OO_00oOO.Forms("备忘录管理").Controls("SplitWinMemo").Panel1.BaseControl.Controls("MemoListText")
            Else
                richbox = OO_00oOO.Forms("备忘录管理").Controls("PanelMemo").BaseControl.Controls("MemoText")
            End If
            ' Each click subtracts 20 pixels; for example an indent of 60 becomes 40.
            richbox.SelectionIndent = richbox.SelectionIndent - 20
        End If
    End Sub

#End Region

#Region "备忘录管理事件代码"

    ''' <summary>
    ''' The memo commands forward to buttons on 备忘录管理 without checking that it is open, unlike the
    ''' navigation handlers. The numbered copies differ only in event-args type, so one action can
    ''' be tied to both ribbon buttons and context commands.
    ''' </summary>
    Public Sub 新增备忘录_1(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("新增备忘录")
        btn.PerformClick()
    End Sub

    Public Sub 新增备忘录_2(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("新增备忘录")
        btn.PerformClick()
    End Sub

    Public Sub 新增备忘录_3(ByVal e As RibbonButtonEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("新增备忘录")
        btn.PerformClick()
    End Sub

    ''' <summary>
    ''' Delete memo, in a ribbon copy and two context copies, all clicking 删除备忘录.
    ''' </summary>
    Public Sub 删除备忘录_1(ByVal e As RibbonButtonEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("删除备忘录")
        btn.PerformClick()
    End Sub

    Public Sub 删除备忘录_2(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("删除备忘录")
        btn.PerformClick()
    End Sub

    Public Sub 删除备忘录_3(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("删除备忘录")
        btn.PerformClick()
    End Sub

    ''' <summary>
    ''' Rename forwards to the button named 重命名 on the memo form.
    ''' </summary>
    Public Sub 备忘录重命名_1(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("重命名")
        btn.PerformClick()
    End Sub

    Public Sub 备忘录重命名_2(ByVal e As RibbonButtonEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("重命名")
        btn.PerformClick()
    End Sub

    ''' <summary>
    ''' Folder creation and deletion each have three copies that click the same form button.
    ''' </summary>
    Public Sub 备忘录新增文件夹_1(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("新增文件夹")
        btn.PerformClick()
    End Sub

    Public Sub 备忘录新增文件夹_2(ByVal e As RibbonButtonEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("新增文件夹")
        btn.PerformClick()
    End Sub

    Public Sub 备忘录新增文件夹_3(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("新增文件夹")
        btn.PerformClick()
    End Sub

    Public Sub 备忘录删除文件夹_1(ByVal e As RibbonButtonEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("删除文件夹")
        btn.PerformClick()
    End Sub

    Public Sub 备忘录删除文件夹_2(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("删除文件夹")
        btn.PerformClick()
    End Sub

    Public Sub 备忘录删除文件夹_3(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("删除文件夹")
        btn.PerformClick()
    End Sub

    ''' <summary>
    ''' Moving a memo up or down is done by the form's 上移 and 下移 buttons.
    ''' </summary>
    Public Sub 备忘录上移(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("上移")
        btn.PerformClick()
    End Sub

    Public Sub 备忘录下移(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("下移")
        btn.PerformClick()
    End Sub

    Public Sub 备忘录导出(ByVal e As RibbonButtonEventArgs)
        ' This memo button carries the Btn_ prefix while the other memo buttons do not; the string
        ' must match the form's control name exactly.
        Dim btn As WinForm.Button = OO_00oOO.Forms("备忘录管理").Controls("Btn_导出")
        btn.PerformClick()
    End Sub

    ''' <summary>
    ''' Both search handlers open the same memo search form, one from a context menu and one from
    ''' the ribbon.
    ''' </summary>
    Public Sub 备忘录搜索_1(ByVal e As ContextCommandEventArgs)
        OO_00oOO.Forms("备忘录搜索").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub 备忘录搜索_2(ByVal e As RibbonButtonEventArgs)
        OO_00oOO.Forms("备忘录搜索").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

#End Region

#Region "通讯录管理事件代码"

    ''' <summary>
    ''' The contact handlers follow the memo pattern, but every button on 通讯录管理 carries the Btn_
    ''' prefix.
    ''' </summary>
    Public Sub 通讯录新增联系人_1(ByVal e As RibbonButtonEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_新增联系人")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录新增联系人_2(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_新增联系人")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录新增联系人_3(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_新增联系人")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录删除联系人_1(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_删除联系人")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录删除联系人_2(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_删除联系人")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录删除联系人_3(ByVal e As RibbonButtonEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_删除联系人")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录新增文件夹_1(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_新增文件夹")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录新增文件夹_2(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_新增文件夹")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录新增文件夹_3(ByVal e As RibbonButtonEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_新增文件夹")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录删除文件夹_1(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_删除文件夹")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录删除文件夹_2(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_删除文件夹")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录删除文件夹_3(ByVal e As RibbonButtonEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_删除文件夹")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录重命名_1(ByVal e As RibbonButtonEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_重命名")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录重命名_2(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_重命名")
        btn.PerformClick()
    End Sub

    ''' <summary>
    ''' Up and down moves for contacts, each with a single handler.
    ''' </summary>
    Public Sub 通讯录上移(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_上移")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录下移(ByVal e As ContextCommandEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_下移")
        btn.PerformClick()
    End Sub

    Public Sub 通讯录导出(ByVal e As RibbonButtonEventArgs)
        Dim btn As WinForm.Button = OO_00oOO.Forms("通讯录管理").Controls("Btn_导出")
        btn.PerformClick()
    End Sub

#End Region

#Region "表格编辑事件代码"

    ''' <summary>
    ''' The table editing commands act through Syscmd on the current table; each numbered pair has
    ''' an identical body.
    ''' </summary>
    Public Sub 表格剪切_1(ByVal e As ContextCommandEventArgs)
        Syscmd.Edit.Cut()
    End Sub

    Public Sub 表格剪切_2(ByVal e As ContextCommandEventArgs)
        Syscmd.Edit.Cut()
    End Sub

    Public Sub 表格复制_1(ByVal e As ContextCommandEventArgs)
        Syscmd.Edit.Copy()
    End Sub

    Public Sub 表格复制_2(ByVal e As ContextCommandEventArgs)
        Syscmd.Edit.Copy()
    End Sub

    Public Sub 表格粘贴_1(ByVal e As ContextCommandEventArgs)
        Syscmd.Edit.Paste()
    End Sub

    Public Sub 表格粘贴_2(ByVal e As ContextCommandEventArgs)
        Syscmd.Edit.Paste()
    End Sub

    ''' <summary>
    ''' Row commands: add at the end, insert, delete, lock and unlock, each through Syscmd.Row.
    ''' </summary>
    Public Sub 新增行(ByVal e As ContextCommandEventArgs)
        Syscmd.Row.AddNew()
    End Sub

    Public Sub 插入行(ByVal e As ContextCommandEventArgs)
        Syscmd.Row.Insert()
    End Sub

    Public Sub 删除行(ByVal e As ContextCommandEventArgs)
        Syscmd.Row.Delete()
    End Sub

    Public Sub 锁定行(ByVal e As ContextCommandEventArgs)
        Syscmd.Row.Lock()
    End Sub

    Public Sub 解锁行(ByVal e As ContextCommandEventArgs)
        Syscmd.Row.UnLock()
    End Sub

    Public Sub 表上移(ByVal e As ContextCommandEventArgs)
        ' Reorders tables only while the column width settings form is open, by clicking its own
        ' move buttons.
        If OO_00oOO.Forms("表列宽设置").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("表列宽设置").Controls("Btn_表上移")
            btn.PerformClick()
        End If
    End Sub

    Public Sub 表下移(ByVal e As ContextCommandEventArgs)
        If OO_00oOO.Forms("表列宽设置").Opened Then
            Dim btn As WinForm.Button = OO_00oOO.Forms("表列宽设置").Controls("Btn_表下移")
            btn.PerformClick()
        End If
    End Sub

#End Region

#Region "排序菜单事件代码"

    ''' <summary>
    ''' Four identical ascending handlers and four identical descending handlers exist so each menu
    ''' can have its own entry.
    ''' </summary>
    Public Sub 升序(ByVal e As ContextCommandEventArgs)

        Syscmd.Sort.Ascending()

    End Sub

    Public Sub 升序_2(ByVal e As ContextCommandEventArgs)

        Syscmd.Sort.Ascending()

    End Sub

    Public Sub 升序_3(ByVal e As ContextCommandEventArgs)

        Syscmd.Sort.Ascending()

    End Sub

    Public Sub 升序_4(ByVal e As ContextCommandEventArgs)

        Syscmd.Sort.Ascending()

    End Sub

    Public Sub 降序(ByVal e As ContextCommandEventArgs)

        Syscmd.Sort.Descending()

    End Sub

    Public Sub 降序_2(ByVal e As ContextCommandEventArgs)

        Syscmd.Sort.Descending()

    End Sub

    Public Sub 降序_3(ByVal e As ContextCommandEventArgs)

        Syscmd.Sort.Descending()

    End Sub

    Public Sub 降序_4(ByVal e As ContextCommandEventArgs)

        Syscmd.Sort.Descending()

    End Sub

    ''' <summary>
    ''' Three identical handlers that undo the sort.
    ''' </summary>
    Public Sub 撤销排序(ByVal e As ContextCommandEventArgs)

        Syscmd.Sort.UnSort()


    End Sub

    Public Sub 撤销排序_2(ByVal e As ContextCommandEventArgs)

        Syscmd.Sort.UnSort()

    End Sub

    Public Sub 撤销排序_3(ByVal e As ContextCommandEventArgs)

        Syscmd.Sort.UnSort()

    End Sub

#End Region

#Region "筛选菜单事件代码"

    Public Sub 筛选菜单(ByVal e As ContextMenuEventArgs)

        ' The Filter item is enabled only when the current table has a current row; on an empty
        ' table or with no row selected it is greyed out.
        e.ContextMenu.Items("Filter").Enabled = (OO_00oOO.CurrentTable.Current IsNot Nothing)

    End Sub

#End Region

#Region "通用事件代码"

    ''' <summary>
    ''' The comparison filters come in pairs that differ only in the Boolean passed to
    ''' Syscmd.Filter; the argument, not the handler name, sets the variant.
    ''' </summary>
    Public Sub 过滤(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.MoreThan(True)

    End Sub

    Public Sub 过滤大于2(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.MoreThan(False)

    End Sub

    Public Sub 过滤小于(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.LessThan(True)

    End Sub

    Public Sub 过滤小于2(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.LessThan(False)

    End Sub

    ''' <summary>
    ''' Greater-or-equal is issued as NotLessThan, and less-or-equal below as NotMoreThan.
    ''' </summary>
    Public Sub 过滤大于或等于(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.NotLessThan(True)

    End Sub

    Public Sub 过滤小于或等于(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.NotMoreThan(True)

    End Sub

    Public Sub 过滤等于(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.Equal(True)

    End Sub

    Public Sub 过滤不等于(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.Unequal(True)

    End Sub

    Public Sub 过滤不大于(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.NotMoreThan(False)

    End Sub

    Public Sub 过滤不小于(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.NotLessThan(False)

    End Sub

    ''' <summary>
    ''' 过滤等于2 and 过滤等于3 have the same body, as do the two Unequal(False) handlers after them.
    ''' </summary>
    Public Sub 过滤等于2(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.Equal(False)

    End Sub

    Public Sub 过滤等于3(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.Equal(False)

    End Sub

    Public Sub 过滤不等于2(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.Unequal(False)

    End Sub

    Public Sub 过滤不等于3(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.Unequal(False)

    End Sub

    ''' <summary>
    ''' Boolean filters pass the value sought, True or False.
    ''' </summary>
    Public Sub 过滤为True(ByVal e As ContextCommandEventArgs)
        Syscmd.Filter.FilterBoolean(True)

    End Sub

    Public Sub 过滤为False(ByVal e As ContextCommandEventArgs)
        Syscmd.Filter.FilterBoolean(False)

    End Sub

    ''' <summary>
    ''' Range and text filters take no arguments here; Syscmd.Filter supplies the rest.
    ''' </summary>
    Public Sub 过滤区间(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.Between()


    End Sub

    Public Sub 过滤不在区间(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.NotBetween()

    End Sub

    Public Sub 过滤包含(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.Contains()

    End Sub

    Public Sub 过滤不包含(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.NotContains()

    End Sub

    Public Sub 过滤以开始(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.StartsWith()

    End Sub

    Public Sub 过滤不以开始(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.NotStartsWith()

    End Sub

    Public Sub 过滤以结尾(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.EndsWith()

    End Sub

    Public Sub 过滤不以结尾(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.NotEndsWith()

    End Sub

    Public Sub 过滤类似(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.Like()

    End Sub

    Public Sub 过滤不类似(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.NotLike()

    End Sub

    Public Sub 过滤相同年(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.SameYear()

    End Sub

    ''' <summary>
    ''' The year, month and period handlers all call FilterByMonth, differing only in the argument,
    ''' which runs 1 to 5 from 过滤一年内 to 过滤五年内, then 6 to 12 from 过滤一月内 to 过滤期间12.
    ''' </summary>
    Public Sub 过滤一年内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByMonth(1)

    End Sub

    Public Sub 过滤二年内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByMonth(2)

    End Sub

    Public Sub 过滤三年内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByMonth(3)

    End Sub

    Public Sub 过滤四年内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByMonth(4)

    End Sub

    Public Sub 过滤五年内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByMonth(5)

    End Sub

    ''' <summary>
    ''' Quarter filters: the current quarter, then FilterByQuarter with 1 to 4.
    ''' </summary>
    Public Sub 过滤当季(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.SameQuarter()

    End Sub

    Public Sub 过滤一季内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByQuarter(1)

    End Sub

    Public Sub 过滤二季内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByQuarter(2)

    End Sub

    Public Sub 过滤三季内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByQuarter(3)

    End Sub

    Public Sub 过滤四季内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByQuarter(4)

    End Sub

    Public Sub 过滤当月(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.SameMonth()

    End Sub

    Public Sub 过滤一月内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByMonth(6)

    End Sub

    Public Sub 过滤二月内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByMonth(7)

    End Sub

    Public Sub 过滤三月内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByMonth(8)

    End Sub

    Public Sub 过滤四月内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByMonth(9)

    End Sub

    Public Sub 过滤五月内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByMonth(10)

    End Sub

    Public Sub 过滤六月内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByMonth(11)

    End Sub

    Public Sub 过滤期间12(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.FilterByMonth(12)

    End Sub

    ''' <summary>
    ''' Same-period filters for week, day, hour and minute, each a single Syscmd.Filter call.
    ''' </summary>
    Public Sub 过滤本周内(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.SameWeek()

    End Sub

    Public Sub 过滤当日(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.SameDay()

    End Sub

    Public Sub 过滤当时(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.SameHour()

    End Sub

    Public Sub 过滤当分(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.SameMinute()

    End Sub

    Public Sub 取消过滤(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.UnFilter()

    End Sub

    Public Sub 过滤为空白(ByVal e As ContextCommandEventArgs)

        Syscmd.Filter.Values()
    End Sub

    ''' <summary>
    ''' The lock-status filter takes True here and False in the handler below.
    ''' </summary>
    Public Sub 筛选锁定(ByVal e As ContextCommandEventArgs)
        Syscmd.Filter.LockStatusFilter(True)

    End Sub

    Public Sub 取消筛选解锁(ByVal e As ContextCommandEventArgs)
        Syscmd.Filter.LockStatusFilter(False)


    End Sub

#End Region

#Region "表格右键菜单事件代码"
    ''' <summary>
    ''' Prepares the table filter menu as it opens, switching items on and off and rewriting their
    ''' labels from the selected column's type and the current cell.
    ''' </summary>
    Public Sub 表格筛选菜单绑定(ByVal e As ContextCommandMenuEventArgs)
        Dim t As Table = OO_00oOO.CurrentTable
        ' With no column selected the menu is left as it is, so every item keeps the visibility
        ' and text the previous call gave it.
        If t.ColSel < 0 Then Exit Sub
        Dim menu As RibbonMenu.ContextCommandMenu = e.CommandMenu

        Dim col As Col = t.Cols(t.ColSel)

        ' The items are looked up by name; each string must match an item name on the menu being
        ' shown.
        Dim LessContex As RibbonMenu.ContextCommand = menu.Items("Less")
        Dim LessOrEqual As RibbonMenu.ContextCommand = menu.Items("LessOrEqual")
        Dim MoreContex As RibbonMenu.ContextCommand = menu.Items("More")
        Dim MoreOrEqualcontex As RibbonMenu.ContextCommand = menu.Items("MoreOrEqual")
        Dim EqualContex As RibbonMenu.ContextCommand = menu.Items("Equal")
        Dim UnequalContex As RibbonMenu.ContextCommand = menu.Items("NotEqual")
        Dim TrueContex As RibbonMenu.ContextCommand = menu.Items("FilterTrue")
        Dim FalseContex As RibbonMenu.ContextCommand = menu.Items("FilterFalse")
        Dim SamePeriodContex As RibbonMenu.ContextCommandMenu = menu.Items("SamePeriod")
        Dim PeriodContex As RibbonMenu.ContextCommandMenu = menu.Items("Period")
        Dim StringFilter As RibbonMenu.ContextCommandMenu = menu.Items("StringFilter")
        Dim ValueFilter As RibbonMenu.ContextCommandMenu = menu.Items("ValueFilter")
        Dim StatusFilter As RibbonMenu.ContextCommandMenu = menu.Items("StatusFilter")
        ' StatusFilter's Delimiter flag follows whether the column is Boolean.
        StatusFilter.Delimiter = col.IsBoolean

        ' Only date and numeric columns relabel ValueFilter; other types keep the previous text,
        ' and the visibility test further down hides the submenu for them when a row is current.
        If col.IsDate Then
            ValueFilter.Text = "日期筛选"
        ElseIf col.IsNumeric Then
            ValueFilter.Text = "数值筛选"
        End If

        ' With no current row there is no cell value to compare against, so all comparison items
        ' and SamePeriod are hidden; Period still appears for any date column.
        If t.Position < 0 Then
            LessContex.Visible = False
            LessOrEqual.Visible = False
            MoreContex.Visible = False
            MoreOrEqualcontex.Visible = False
            EqualContex.Visible = False
            UnequalContex.Visible = False
            SamePeriodContex.Visible = False
            PeriodContex.Visible = col.IsDate

        Else
            ' Example: a date column whose format is DateOnly shows both Period and SamePeriod,
            ' with no delimiter on SamePeriod; a date column with any other format hides Period
            ' and gives SamePeriod a delimiter.
            PeriodContex.Visible = col.IsDate AndAlso col.DataCol.DateTimeFormat = DateTimeFormatEnum.DateOnly
            SamePeriodContex.Visible = col.IsDate
            SamePeriodContex.Delimiter = Not PeriodContex.Visible

            StringFilter.Visible = col.IsString
            ValueFilter.Visible = col.IsDate OrElse col.IsNumeric
            ' Numeric columns get a delimiter on ValueFilter; an empty current cell later forces
            ' it on for every type.
            ValueFilter.Delimiter = col.IsNumeric

            If col.IsDate Then
                ' A DateOnly column shows Year, Quarter, Month, Week and Day and hides Hour and
                ' Minute; any other date format shows only Hour and Minute.
                SamePeriodContex.Items("Year").Visible = col.DataCol.DateTimeFormat = DateTimeFormatEnum.DateOnly
                SamePeriodContex.Items("Quarter").Visible = col.DataCol.DateTimeFormat = DateTimeFormatEnum.DateOnly
                SamePeriodContex.Items("Month").Visible = col.DataCol.DateTimeFormat = DateTimeFormatEnum.DateOnly
                SamePeriodContex.Items("Week").Visible = col.DataCol.DateTimeFormat = DateTimeFormatEnum.DateOnly
                SamePeriodContex.Items("Day").Visible = col.DataCol.DateTimeFormat = DateTimeFormatEnum.DateOnly
                SamePeriodContex.Items("Hour").Visible = col.DataCol.DateTimeFormat <> DateTimeFormatEnum.DateOnly
                SamePeriodContex.Items("Minute").Visible = col.DataCol.DateTimeFormat <> DateTimeFormatEnum.DateOnly

            End If
            ' Boolean columns offer only the True and False filters; every comparison item is
            ' hidden.
            If col.IsBoolean Then
                TrueContex.Visible = True
                FalseContex.Visible = True
                EqualContex.Visible = False
                UnequalContex.Visible = False
                LessContex.Visible = False
                MoreContex.Visible = False
                LessOrEqual.Visible = False
                MoreOrEqualcontex.Visible = False
            Else
                TrueContex.Visible = False
                FalseContex.Visible = False
                EqualContex.Visible = True
                UnequalContex.Visible = True

                ' The ordering items need a value to compare, so they appear only when the cell is
                ' not empty and the column is not text. Example: a numeric cell holding 5 shows
                ' all four; an empty or string cell hides them.
                If t.Current.IsNull(t.ColSel) OrElse col.IsString Then
                    LessContex.Visible = False
                    MoreContex.Visible = False
                    LessOrEqual.Visible = False
                    MoreOrEqualcontex.Visible = False
                Else
                    LessContex.Visible = True
                    MoreContex.Visible = True
                    LessOrEqual.Visible = True
                    MoreOrEqualcontex.Visible = True

                End If
            End If

            ' Runs after the visibility settings above, so for an empty cell its hiding of
            ' SamePeriod wins even on a date column, and the Equal labels switch to blank wording.
            If t.Current.IsNull(t.ColSel) Then

                EqualContex.Text = "等于空白"
                UnequalContex.Text = "不等于空白"
                SamePeriodContex.Visible = False
                ValueFilter.Delimiter = True


            ElseIf col.IsString Then
                ' Text values are wrapped in quotes; the doubled quote in each literal yields one
                ' quote character, so t.Text of abc gives 等于 "abc".
                EqualContex.Text = "等于 """ & t.Text & """"
                UnequalContex.Text = "不等于 """ & t.Text & """"
            ElseIf col.IsNumeric Then
                ' Numeric labels append t.Text bare; with t.Text of 12.5 the More item reads 大于
                ' 12.5 and MoreOrEqual reads 不小于 12.5.
                EqualContex.Text = "等于 " & t.Text
                UnequalContex.Text = "不等于 " & t.Text
                LessContex.Text = "小于 " & t.Text
                LessOrEqual.Text = "不大于 " & t.Text
                MoreContex.Text = "大于 " & t.Text
                MoreOrEqualcontex.Text = "不小于 " & t.Text

            ElseIf col.IsDate Then
                ' Dates use earlier and later wording: Less becomes 早于, More 晚于, LessOrEqual 不晚于
                ' and MoreOrEqual 不早于. Boolean columns match none of these branches and keep their
                ' labels.
                EqualContex.Text = "等于 " & t.Text
                UnequalContex.Text = "不等于 " & t.Text
                LessContex.Text = "早于 " & t.Text
                MoreContex.Text = "晚于 " & t.Text
                LessOrEqual.Text = "不晚于 " & t.Text
                MoreOrEqualcontex.Text = "不早于 " & t.Text

            End If

        End If
    End Sub

#End Region

#Region "数据库管理事件"
    Public Sub 切换数据源(ByVal e As RibbonButtonEventArgs)
        ' The database handlers only open forms; switching, creating, password change and checking
        ' all happen inside those forms.
        OO_00oOO.Forms("数据源管理窗口").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub 创建新数据库(ByVal e As RibbonButtonEventArgs)
        OO_00oOO.Forms("创建新数据库窗口").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    Public Sub 修改密码_70(ByVal e As RibbonButtonEventArgs)

        OO_00oOO.Forms("修改密码").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    Public Sub 数据传输_85(ByVal e As RibbonButtonEventArgs)
        ' Opens the form named 数据校验, whatever the handler's name says.
        OO_00oOO.Forms("数据校验").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

#End Region

#Region "菜单控制界面事件代码"

    ''' <summary>
    ''' The context command and the ribbon button below open the same contact search form.
    ''' </summary>
    Public Sub 导航搜索(ByVal e As ContextCommandEventArgs)
        OO_00oOO.Forms("通讯录搜索").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    Public Sub 搜索_29(ByVal e As RibbonButtonEventArgs)
        OO_00oOO.Forms("通讯录搜索").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

#End Region

#Region "系统工具代码"

    Public Sub 科学计算器_90(ByVal e As RibbonButtonEventArgs)
        ' A bare file name is passed, so finding the program is left to the system rather than to
        ' this project.
        Dim proc As New Foxtable.Process
        proc.File = "calc.exe"
        proc.Start()


    End Sub


    Public Sub Word文本_204(ByVal e As RibbonButtonEventArgs)
        Dim proc As New Foxtable.Process
        ' Word, Excel and Notepad are started the same way, by executable name alone.
        proc.File = "WINWORD.EXE"
        proc.Start()

    End Sub

    Public Sub Excel表格_205(ByVal e As RibbonButtonEventArgs)
        Dim proc As New Foxtable.Process
        proc.File = "Excel.exe"
        proc.Start()

    End Sub

    Public Sub Notepad文本_206(ByVal e As RibbonButtonEventArgs)
        Dim proc As New Foxtable.Process
        proc.File = "Notepad.exe"
        proc.Start()

    End Sub

#End Region

    Public Sub 官方网站(ByVal e As RibbonButtonEventArgs)

        Dim process As New Foxtable.Process
        ' A web address handed to the process is opened by the program the system has registered
        ' for that scheme.
        process.File = "http://www.company.example"
        process.Start()

    End Sub

    Public Sub 系统词典(ByVal e As RibbonButtonEventArgs)

        ' The dictionary and about handlers simply open their forms.
        OO_00oOO.Forms("系统词典").Open(Integer.MaxValue, Integer.MaxValue)


    End Sub

    Public Sub 关于我们(ByVal e As RibbonButtonEventArgs)
        OO_00oOO.Forms("关于我们窗口").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub
End Module

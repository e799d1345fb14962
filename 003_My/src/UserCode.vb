' Keeps the 当前金额 balance of each row in the 账户名称 table in step with ledger entries. Entry types 0
' to 4 move balances: 0 and 2 add 收入, 1 and 3 subtract 支出, and 4 is a two-legged move that takes
' 支出 from the 账户名称 account and adds 收入 to the account named in 收支基本类型. A new entry changes
' balances when it is saved, and deleting an entry reverses that change. Editing a saved entry
' shifts balances in memory, and those changes are written when the entry is saved again. Before
' any lookup, each handler clears any load filter on 账户名称 and reloads it, so that every account
' can be found.
Option Compare Text
Imports Foxtable

Public Module UserCode
    ''' <summary>
    ''' 在保存行前发生，可比如在database.SaveDataTable中指定TriggerEvent为true的时候触发该事件，或者用户在保存表格时
    '''<example> 
    ''' '用户删除行的时候，不管是临时删除还是确认删除，在更新数据库时保存都会触发该事件
    ''' If e.DataRow.RowState = DataRowState.Deleted Then
    '''     '想保证只有确认删除（即永久删除时）才触发后面的代码，可以用下面这句代码
    '''     'If e.DataRow.State = DataState.ConfirmDeleted Then
    '''     '在这里写代码
    ''' End If
    '''</example> 
    ''' </summary>
    ''' <param name="e">包含事件数据的对象。</param>
    Public Sub BeforeSaveDataRow(ByVal e As Foxtable.DataRowEventArgs)
        '这里可以写当用户单个行保存前的处理代码
        If e.DataRow.RowState = Foxtable.DataRowState.Modified
            ' An entry that is already saved had its balance effects applied in memory by
            ' DataColChanged, which does not save, so saving the whole 账户名称 table here persists
            ' those adjusted balances.
            DataTables("账户名称").Save
        ElseIf e.DataRow.RowState = Foxtable.DataRowState.Added
            ' Only entry types up to 4 move money, and higher types leave balances untouched.
            If e.DataRow("流水账类型") <= 4
                ' With a load filter set, only some accounts are loaded and Find could miss the
                ' one needed, so the filter is cleared and the table is reloaded in full.
                If DataTables("账户名称").LoadFilter > ""
                    DataTables("账户名称").LoadFilter = ""
                    DataTables("账户名称").Load(True, Nothing)
                End If
                ' Single quotes are doubled so that an account name containing an apostrophe still
                ' forms a valid filter literal, and appending "" turns a null name into an empty
                ' string before Replace.
                Dim drAccount As Foxtable.DataRow = DataTables("账户名称").Find("账户名称 = '" & Replace(e.DataRow("账户名称") & "", "'", "''") & "'", "", 0)
                If drAccount IsNot Nothing
                    Dim curMoney As Double = drAccount("当前金额")
                    Dim result As Double
                    Dim incomeOrExpense = e.DataRow("流水账类型")
                    ' As a worked case, a balance of 100 with a type 1 entry whose 支出 is 30
                    ' becomes 70, and a type 0 entry whose 收入 is 30 would make it 130.
                    If incomeOrExpense = 0
                        result = curMoney + e.DataRow("收入")
                    ElseIf incomeOrExpense = 1
                        result = curMoney - e.DataRow("支出")
                    ElseIf incomeOrExpense = 2
                        result = curMoney + e.DataRow("收入")
                    ElseIf incomeOrExpense = 3
                        result = curMoney - e.DataRow("支出")
                    ElseIf incomeOrExpense = 4
                        result = curMoney - e.DataRow("支出")
                    End If
                    drAccount("当前金额") = result
                    ' Each affected account row is saved at once, so its balance is stored
                    ' together with the new entry.
                    drAccount.Save
                    ' Type 4 second leg: for example, with 支出 50 and 收入 50, account A goes from
                    ' 200 to 150 above and the account named in 收支基本类型 goes from 10 to 60 here.
                    If e.DataRow("流水账类型") = 4
                        drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.DataRow("收支基本类型") & "", "'", "''") & "'", "", 0)
                        If drAccount IsNot Nothing
                            curMoney = drAccount("当前金额")
                            result = curMoney + e.DataRow("收入")
                            drAccount("当前金额") = result
                            drAccount.Save
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' 在网格中修改单元格值以及调用DataRow.DataCol属性设置单元格值并且提交后发生的事件，在进行批量填充、单元格替换或根据已有的列填充指定的列时也会发生
    '''<example> 
    ''' '比如列的类型是DateTime，那么批量填充的时候输入值15675 其实会是日期类型，那么15675会被转成1942-11-7，
    ''' '可以在这个事件里面加下面这句代码，则批量填充的时候的值不会再转成日期
    ''' If e.DataCol.DataType Is GetType(DateTime) then
    '''     'e.DataRow.State = DataRowState.Modified
    '''     'e.Cancel=True
    ''' End If
    '''</example> 
    ''' </summary>
    ''' <param name="e">包含事件数据的对象。</param>
    Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)
        '这里可以写单个行的列值发生变化的处理代码
        If e.DataRow.RowState <> Foxtable.DataRowState.Modified Then
            'nothing to do
        Else
            ' Only entries that are already saved (Modified) are adjusted here, because a new
            ' entry's effect is applied whole in BeforeSaveDataRow.
            If e.DataRow("流水账类型") <= 4
                If DataTables("账户名称").LoadFilter > ""
                    DataTables("账户名称").LoadFilter = ""
                    DataTables("账户名称").Load(True, Nothing)
                End If
                ' Editing is switched on for the 账户名称 table while balances are changed, and
                ' switched off again at the end of this block.
                If Not Tables("账户名称").AllowEdit Then
                    Tables("账户名称").AllowEdit = True
                End If
                Dim drAccount As Foxtable.DataRow
                Dim moneyDif As Double
                Select Case e.DataRow("流水账类型")
                    Case 0,2
                        If e.DataCol.Name = "收入" Then
                            drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.DataRow("账户名称") & "", "'", "''") & "'", "", 0)
                            If drAccount IsNot Nothing
                                ' Only the change is applied: if 收入 is edited from 80 to 100, the
                                ' account gains 20.
                                moneyDif = e.NewValue - e.OldValue
                                drAccount("当前金额") += moneyDif
                            End If
                        End If
                        ' Moving an income entry to another account takes its whole 收入 off the old
                        ' account and adds it to the new one. For example, with 收入 30, old account
                        ' 100 becomes 70 and the new account 50 becomes 80.
                        If e.DataCol.Name = "账户名称" Then
                            moneyDif = CDbl(e.DataRow("收入"))
                            drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.OldValue & "", "'", "''") & "'", "", 0)
                            If drAccount IsNot Nothing
                                drAccount("当前金额") -= moneyDif
                            End If
                            drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.NewValue & "", "'", "''") & "'", "", 0)
                            If drAccount IsNot Nothing
                                drAccount("当前金额") += moneyDif
                            End If
                        End If
                    ' Expense types mirror the income cases with the signs flipped, so raising 支出
                    ' lowers the balance.
                    Case 1,3
                        If e.DataCol.Name = "支出" Then
                            drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.DataRow("账户名称") & "", "'", "''") & "'", "", 0)
                            If drAccount IsNot Nothing Then
                                moneyDif = e.NewValue - e.OldValue
                                drAccount("当前金额") -= moneyDif
                            End If
                        End If
                        ' Reassigning an expense gives its 支出 back to the old account and charges
                        ' it to the new one.
                        If e.DataCol.Name = "账户名称" Then
                            moneyDif = CDbl(e.DataRow("支出"))
                            drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.OldValue & "", "'", "''") & "'", "", 0)
                            If drAccount IsNot Nothing Then
                                drAccount("当前金额") += moneyDif
                            End If
                            drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.NewValue & "", "'", "''") & "'", "", 0)
                            If drAccount IsNot Nothing Then
                                drAccount("当前金额") -= moneyDif
                            End If
                        End If
                    ' Type 4 has two legs. Edits to 支出 or 账户名称 move the outgoing side, and edits
                    ' to 收入 or 收支基本类型 move the incoming side.
                    Case 4
                        If e.DataCol.Name = "支出" Then
                            drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.DataRow("账户名称") & "", "'", "''") & "'", "", 0)
                            If drAccount IsNot Nothing Then
                                moneyDif = e.NewValue - e.OldValue
                                drAccount("当前金额") -= moneyDif
                            End If
                        End If
                        If e.DataCol.Name = "账户名称" Then
                            moneyDif = CDbl(e.DataRow("支出"))
                            drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.OldValue & "", "'", "''") & "'", "", 0)
                            If drAccount IsNot Nothing Then
                                drAccount("当前金额") += moneyDif
                            End If
                            drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.NewValue & "", "'", "''") & "'", "", 0)
                            If drAccount IsNot Nothing Then
                                drAccount("当前金额") -= moneyDif
                            End If
                        End If
                        If e.DataCol.Name = "收入" Then
                            drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.DataRow("收支基本类型") & "", "'", "''") & "'", "", 0)
                            If drAccount IsNot Nothing Then
                                moneyDif = e.NewValue - e.OldValue
                                drAccount("当前金额") += moneyDif
                            End If
                        End If
                        ' Changing the receiving account moves the whole 收入 from the old receiving
                        ' account to the new one.
                        If e.DataCol.Name = "收支基本类型" Then
                            moneyDif = CDbl(e.DataRow("收入"))
                            drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.OldValue & "", "'", "''") & "'", "", 0)
                            If drAccount IsNot Nothing Then
                                drAccount("当前金额") -= moneyDif
                            End If
                            drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.NewValue & "", "'", "''") & "'", "", 0)
                            If drAccount IsNot Nothing Then
                                drAccount("当前金额") += moneyDif
                            End If
                        End If
                End Select
                ' Editing on 账户名称 is switched off again here, whatever its state was before this
                ' handler ran.
                If Tables("账户名称").AllowEdit
                    Tables("账户名称").AllowEdit = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' 当调用DataRow对象的Delete方法临时删除行之前，用户在软件中删除行开始的时候发生
    ''' <example> 
    '''     '比如当前行存在某个自定义的行参数，则标识为已删除的时候连子行都删除
    '''     If Not e.DataRow.Children Is Nothing then
    '''         Dim dr As DataRow
    '''         For Each dr In e.DataRow.Children
    '''             dr.Delete
    '''             dr.Save
    '''         Next
    '''     End If
    ''' </example>
    ''' </summary>
    ''' <param name="e">包含事件数据的对象。</param>
    Public Sub DataRowDeleting(ByVal e As Foxtable.DataRowEventArgs)
        '这里可以写将行临时删除前的处理代码
        If e.DataRow("流水账类型") > 4 OrElse e.DataRow.RowState = Foxtable.DataRowState.Added
            ' Types above 4 do not affect balances, and an entry never saved has not moved one yet.
            Exit Sub
        End If
        ' As in the other handlers, the filter is cleared so the entry's account is sure to be
        ' loaded before Find.
        If DataTables("账户名称").LoadFilter > ""
            DataTables("账户名称").LoadFilter = ""
            DataTables("账户名称").Load(True, Nothing)
        End If
        Dim drAccount As Foxtable.DataRow = DataTables("账户名称").Find("账户名称 = '" & Replace(e.DataRow("账户名称") & "", "'", "''") & "'", "", 0)
        If drAccount IsNot Nothing Then
            Dim curMoney As Double = drAccount("当前金额")
            Dim result As Double
            Dim incomeOrExpense = e.DataRow("流水账类型")
            ' Each branch undoes BeforeSaveDataRow: deleting a type 0 entry with 收入 40 from a
            ' balance of 140 leaves 100.
            If incomeOrExpense = 0
                result = curMoney - e.DataRow("收入")
            ElseIf incomeOrExpense = 1
                result = curMoney + e.DataRow("支出")
            ElseIf incomeOrExpense = 2
                result = curMoney - e.DataRow("收入")
            ElseIf incomeOrExpense = 3
                result = curMoney + e.DataRow("支出")
            ElseIf incomeOrExpense = 4
                result = curMoney + e.DataRow("支出")
            End If
            drAccount("当前金额") = result
            ' The reversed balance is saved at once, not left for a later save.
            drAccount.Save
            ' For type 4, the receiving account named in 收支基本类型 also gives back the 收入 it was
            ' credited.
            If e.DataRow("流水账类型") = 4
                drAccount = DataTables("账户名称").Find("账户名称 = '" & Replace(e.DataRow("收支基本类型") & "", "'", "''") & "'", "", 0)
                If drAccount IsNot Nothing
                    curMoney = drAccount("当前金额")
                    result = curMoney - e.DataRow("收入")
                    drAccount("当前金额") = result
                    drAccount.Save
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' 当单元格双击时发生（若只显示数据则IsSelectable为False时不会触发），请参考UserControl中DoubleClick事件
    ''' </summary>
    ''' <param name="e">包含事件数据的对象。</param>
    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        ' Double-clicking a cell has an effect only while the 收入支出流水账 form is open, and then acts
        ' as a click on its Btn_修改 button.
        If Forms("收入支出流水账").Opened
            CType(Forms("收入支出流水账").Controls("Btn_修改"), Foxtable.WinForm.Button).PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' 右键弹出菜单之前发生，请参考UserControl中BeforeShowContextMenu事件
    ''' </summary>
    ''' <param name="e">包含事件数据的对象。</param>
    Public Sub BeforeShowContextMenu(ByVal e As Foxtable.BeforeShowContextMenuEventArgs)
        '不弹出快捷菜单
        e.Cancel = True
    End Sub
End Module

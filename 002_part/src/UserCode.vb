' Editing either type column of a category row rewrites, in the database, the 流水账 rows holding the
' old value under the same paired type.
Option Compare Text
Imports Foxtable

Public Module UserCode

	'数据表列单元格值改变事件
	Public Sub DataColChanged(e As DataColEventArgs)
        If e.DataCol.Name = "收入支出类型" Then
            Dim b As String
            b = e.DataRow("基本类型")
            ' Quotes are doubled to keep the SQL literal valid, and & "" turns a null old value
            ' into empty text.
            DataTables("流水账").SQLReplaceFor("收入支出类型", e.NewValue, "[收入支出类型]='" & Replace(e.OldValue & "", "'", "''") & "' And [收支基本类型] = '" & Replace(b, "'", "''") & "'", False)
        End If
        If e.DataCol.Name = "基本类型" Then
            Dim b As String
            b = e.DataRow("收入支出类型")
            ' Same rewrite with the two columns' roles swapped.
            DataTables("流水账").SQLReplaceFor("收支基本类型", e.NewValue, "[收支基本类型]='" & Replace(e.OldValue & "", "'", "''") & "' And [收入支出类型] = '" & Replace(b, "'", "''") & "'", False)
        End If
	End Sub

End Module

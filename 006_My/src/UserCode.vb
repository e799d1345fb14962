' Cancels loading of the listed inner and outer tables, runs a named function whenever the system
' is idle, and suppresses every context menu; text comparison governs the table-name matching.
Option Compare Text

Imports Foxtable.OO_00oOO

Public Module UserCode
    Public Sub AqK6UYcl3iSrDmPww(ByVal e As Foxtable.BeforeLoadInnerTableEventArgs)
        '在这里设置需要取消加载的内部表,可以使程序加快打开速度
        Select Case e.DataTableName
            ' Matching any one of these names cancels that table's load.
            Case "民族表", "行政区域"
                e.Cancel = True
        End Select
    End Sub
    Public Sub ArkrqvKqaMjdLM6mc(ByVal e As Foxtable.BeforeLoadOuterTableEventArgs)
        '在这里设置需要取消加载的数据表,使程序能够加快打开速度
        Select Case e.DataTableName
            Case "公司信息", "表列宽设置" '直接排除一些表
                e.Cancel = True
        End Select
    End Sub
    Public Sub AXLTDmLNmaFnv41Fw()
    End Sub
    Public Sub SystemIdle()
        '代码会在系统空闲的时候执行
        '请不要修改此过程的名称
        Functions.Execute("状态栏显示时间")
    End Sub
    Public Sub BeforeShowContextMenu(ByVal e As Foxtable.BeforeShowContextMenuEventArgs)
        ' Set unconditionally, so the context menu is never shown.
        e.Cancel = True
        '右键菜单显示前事件
        '在这里可以动态改变右键菜单显示条目,及动态添加右键菜单
    End Sub
End Module

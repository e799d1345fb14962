' Shared routines, called by name through Functions.Execute, for two node trees: an address book
' (通讯录) and a memo table (备忘录). Each tree is stored as rows linked by a node number and a parent
' node number, and the module also holds connection, logging and startup helpers. The load
' functions query the children of one node and add them to a tree node named with the node number,
' and the expand functions later find tree nodes by that same name. A find-parent function must
' run before its expand function, because it fills the module-level path list that the expand
' function walks. Option Compare Text makes every string comparison here ignore case, including
' the Select Case labels.
Option Compare Text

Imports System.Text.RegularExpressions
Imports Foxtable
Imports Foxtable.ShareLibriay
Imports System.Windows.Forms
Imports System.Drawing

Module UserCode

    ' The node numbers from the root down to the node last looked for, set by the 递归查找 functions
    ' and read by the 展开 functions.
    Private AddrNodePath As New List(Of Int32)
    Private MemoNodePath As New List(Of Int32)

    '----------------------- 共通 -----------------------------

    '*******************************************************
    Public Function 载入备忘录子节点(Args() As Object) As Object

        ' The parent's node number and the tree node that receives the loaded children; the caller
        ' supplies both.
        Dim nFatherNode As Int32 = Args(0)
        Dim GLNode As Foxtable.WinForm.TreeNode = Args(1)

        Dim strSQL As String
        Dim sqlTmp As Foxtable.SQLCommand
        Dim dtTmp As DataTable
        Dim drTmp As DataRow

        ' The query goes straight to the database on the app connection, not to the loaded
        ' DataTable, and sorts by type then index, so folder rows (type "0") come before memo
        ' rows.
        strSQL = "Select  [节点编号], [节点名称] ,[节点类型] From {备忘录} Where [父节点编号] = " & nFatherNode & " Order By 节点类型,节点索引"

        sqlTmp = New Foxtable.SQLCommand()
        sqlTmp.ConnectionName = Vars("AppDBConnectName")

        sqlTmp.CommandText = strSQL
        dtTmp = sqlTmp.ExecuteReader

        If dtTmp Is Nothing Then
            Return False
        End If

        For Each drTmp In dtTmp.DataRows
            If drTmp("节点类型") = "0" Then
                ' The node number becomes the tree node's name, which is what 展开节点 and 删除子节点 later
                ' match against.
                GLNode.Nodes.Add(drTmp("节点编号"), drTmp("节点名称"), "MemoFolderClose16.ico")
            Else
                GLNode.Nodes.Add(drTmp("节点编号"), drTmp("节点名称"), "MemoClose16.ico")
            End If

        Next

        Return True

    End Function

    '*******************************************************
    Public Function 更新备忘录全部字段内容(Args() As Object) As Object

        ' This rebuilds the row's combined search text from scratch, so stale content never
        ' carries over; a null row returns False.
        Dim dr As DataRow = Args(0)
        If dr Is Nothing Then Return False

        dr("全部字段内容") = ""
        For Each dc As Col In Tables("备忘录").Cols
            Select Case dc.Name
                ' Key, structure and timestamp columns, and the search column itself, are left out
                ' of the search text.
                Case "节点编号", "父节点编号", "节点名称拼音", "节点类型", "节点索引", "创建日期", "更新日期", "全部字段内容"
                    Continue For
            End Select
            ' Each non-null value is appended after a space, so a string column "A" and a numeric
            ' 12 give " A 12". Dates use the year-month-day form with Chinese unit characters.
            If Not dr.IsNull(dc.Name) Then
                If dc.IsNumeric Then
                    dr("全部字段内容") = dr("全部字段内容") & " " & dr(dc.Name)
                End If
                If dc.IsDate Then
                    dr("全部字段内容") = dr("全部字段内容") & " " & Format(dr(dc.Name), "yyyy年MM月dd日")
                End If
                If dc.IsString Then
                    dr("全部字段内容") = dr("全部字段内容") & " " & dr(dc.Name)
                End If
            End If
        Next
        Return True

    End Function

    '*******************************************************
    Public Function 复制备忘录子节点(Args() As Object) As Object

        Dim nOldParentNodeNo As Int32 = Args(0)
        Dim nNewParentNodeNo As Int32 = Args(1)
        Dim GLnode As Foxtable.WinForm.TreeNode = Args(2)

        Dim listTmp As List(Of DataRow)
        Dim nodetmp As Foxtable.WinForm.TreeNode


        ' The child rows are taken once, before any cloning, so clones added during the loop
        ' (whose parent is the new number) are never revisited.
        listTmp = DataTables("备忘录").Select("[父节点编号] = " & nOldParentNodeNo)

        Dim drTmp As DataRow
        Dim nIndex As Int32
        Dim nMaxNodeNo As Int32
        For Each drTmp In listTmp

            ' FindRow maps the data row to a position in the Table view, and rows absent from the
            ' view are skipped.
            nIndex = Tables("备忘录").FindRow(drTmp)
            If nIndex < 0 Then Continue For

            ' The number is recomputed for every row, because the clone made in the previous pass
            ' now holds the number found then.
            nMaxNodeNo = Functions.Execute("计算备忘录最大节点编号")
            Tables("备忘录").Position = nIndex
            ' The lines after this treat Current as the new copy and overwrite its node number and
            ' parent before saving.
            Tables("备忘录").Current.Clone()
            Tables("备忘录").Current("节点编号") = nMaxNodeNo
            Tables("备忘录").Current("父节点编号") = nNewParentNodeNo
            Tables("备忘录").Current.Save()
            Dim drNew = Tables("备忘录").Current.DataRow


            ' The memo content field is copied through the file named by MemoSaveFileName: it is
            ' read out of the old row, written into the new one, and then the file is emptied.
            drTmp.SQLLoadFile("备忘录内容", Vars("MemoSaveFileName"))
            drNew.SQLInsertFile("备忘录内容", Vars("MemoSaveFileName"))

            FileSys.WriteAllText(Vars("MemoSaveFileName"), "", False)

            ' The icon follows the node type, as in 载入备忘录子节点, so a copied tree looks the same as a
            ' freshly loaded one.
            If drTmp("节点类型") = "0" Then
                nodetmp = GLnode.Nodes.Add(nMaxNodeNo, drTmp("节点名称"), "MemoFolderClose16.ico")
            Else
                nodetmp = GLnode.Nodes.Add(nMaxNodeNo, drTmp("节点名称"), "MemoClose16.ico")
            End If
            If drTmp("节点类型") = "0" Then
                ' Folders recurse with the old number as the source and the new number as the
                ' parent. For example, folder 5 copied as 9 makes the children of 5 become
                ' children of 9 under the new tree node.
                Functions.Execute("复制备忘录子节点", drTmp("节点编号"), nMaxNodeNo, nodetmp)
            End If

        Next
        Return True

    End Function

    '*******************************************************
    Public Function 计算备忘录最大节点编号(Args() As Object) As Object
        '节点编号为non pk 需要重新计算

        Dim nCurrentMaxNodeNo As Int32 = DataTables("备忘录").Compute("Max(节点编号)")
        Dim dr As DataRow
        Dim i As Int32

        ' The search scans upward from 1 for the first unused number. Numbers 1, 2 and 4 give a
        ' maximum of 4 and stop at 3, while 1, 2 and 3 run the loop out and leave i at 4.
        For i = 1 To nCurrentMaxNodeNo Step 1

            dr = DataTables("备忘录").Find("节点编号 = " & i)
            If dr Is Nothing Then
                Exit For
            End If

        Next

        If i = nCurrentMaxNodeNo Then
            i = i + 1
        End If

        Return i

    End Function

    '*******************************************************
    Public Function 连接Access数据库文件(Args() As Object) As Object

        Dim strConnectName As String = Args(0)
        Dim strDBFile As String = Args(1)
        Dim strPassWord As String = Args(2)

        Dim strConnect As String
        Dim bFlag As Boolean = False

        ' If the user declines, the function returns False. If the dialog is cancelled, the
        ' original path is kept and the connection is still attempted.
        If Not FileSys.FileExists(strDBFile) Then
            Dim strMsg = "数据库文件[" & strDBFile & "]丢失,是否重新选择文件?"
            Dim di As DialogResult = MessageBox.Show(strMsg, "错误提示", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            If di = DialogResult.No Then
                Return False
            Else
                Dim dlgOpen = New OpenFileDialog
                dlgOpen.Filter = "Access文件|*.mdb"
                If dlgOpen.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    strDBFile = dlgOpen.FileName
                    ' bFlag records that the path came from the dialog, so the new path is stored
                    ' further down.
                    bFlag = True
                End If
            End If
        End If


        ' An already registered connection name is kept as it is, and no new connection string is
        ' built for it.
        If Not Connections.Contains(strConnectName) Then

            ' An empty password leaves the Jet password option out of the connection string.
            If strPassWord = "" Then
                strConnect = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBFile & ";Persist Security Info= False"
            Else
                strConnect = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBFile & ";Persist Security Info=True;Jet OLEDB:Database Password= " & strPassWord
            End If

            ' The connection is registered only after a test connect succeeds, so a failing string
            ' is never added.
            If Not Connections.TryConnect(strConnect) Then
                MessageBox.Show("数据库连接错误,请重新设置!", "错误", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            Connections.Add(strConnectName, strConnect)
        End If



        If bFlag Then

            Vars("DBConnectName") = strDBFile

            ' A re-chosen file is written back to the matching 数据库信息表 row by data source name and
            ' saved there.
            Dim row = DataTables("数据库信息表").Find("数据源名称 = '" & strConnectName & "'")

            If Not row Is Nothing Then
                row("数据库名") = strDBFile
                row.Save()
            End If

        End If

        Return True

    End Function

    '*******************************************************
    Public Function 连接SQLServer数据库文件(Args() As Object) As Object

        Dim strConnectName As String = Args(0)
        Dim strServerName As String = Args(1)
        Dim strDBFile As String = Args(2)
        Dim strUser As String = Args(3)
        Dim strPassWord As String = Args(4)

        Dim strConnectTmp As String

        ' Both the host check and the ping must pass; otherwise False is returned before any
        ' connection string is built.
        If Not TryConnectHost(strServerName) OrElse Not Network.Ping(strServerName) Then
            Return False
        Else
            If Not Connections.Contains(strConnectName) Then

                ' SQLOLEDB is used with SQL Server login fields: user, password, catalog and
                ' server.
                strConnectTmp = "Provider=SQLOLEDB.1;Password=" & strPassWord & ";Persist Security Info=True;User ID=" & strUser & ";Initial Catalog=" & strDBFile & ";Data Source=" & strServerName

                MessageBox.Show("Initial Catalog=" & strDBFile & ";Data Source=" & strServerName)
                If Not Connections.TryConnect(strConnectTmp) Then
                    MessageBox.Show("数据库连接错误,请重新设置!", "错误", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If

                Connections.Add(strConnectName, strConnectTmp)
            End If

            Return True
        End If


    End Function

    '*******************************************************
    Public Function 字符串中有中文(Args() As Object) As Object

        ' The pattern matches any single character in the basic CJK ideograph range, so "abc中"
        ' returns True and "abc" returns False.
        Dim objRegexCN As Regex = New Regex("[\u4e00-\u9fa5]")
        If objRegexCN.IsMatch(Args(0)) Then
            Return True
        Else
            Return False
        End If

    End Function

    '*******************************************************
    Public Function 系统运行参数_设置(Args() As Object) As Object

        ' Registers the global variables that the rest of the module reads, such as
        ' AppDBConnectName for queries, MemoSaveFileName for memo copies and AppVisualStyle for
        ' the main form.
        Vars.Add("AppTitle", GetType(String), "欢迎使用奕新精英商务助理")
        Vars.Add("AppVersion", GetType(String), "v 1.00 Build1105")
        Vars.Add("SoftVersion", GetType(String), "标准版")
        Vars.Add("DBVersion", GetType(String), "1.00")
        Vars.Add("CompanyName", GetType(String), "奕新软件工作室")
        Vars.Add("AppVisualStyle", GetType(String), "VisualStyleEnum.Office2007Silver")
        Vars.Add("DBConnectName", GetType(String), "")
        Vars.Add("AppDBConnectName", GetType(String), "")
        Vars.Add("ConnectDBType", GetType(Int32), 0)
        Vars.Add("ConnectDBHost", GetType(String), "")
        Vars.Add("ConnectDBFileName", GetType(String), "")
        Vars.Add("ConnectDBUser", GetType(String), "")
        Vars.Add("ConnectDBPassWord", GetType(String), "")
        Vars.Add("ConnectDBVersion", GetType(String), "1.00")
        Vars.Add("DBFileBackupPath", GetType(String), 500)
        Vars.Add("AppUserName", GetType(String), "")
        Vars.Add("AppPassWord", GetType(String), "")
        Vars.Add("bFirstRun", GetType(Boolean), True)
        Vars.Add("MemoSaveFileName", GetType(String), "")
        Vars.Add("bSaveUer", GetType(Boolean), True)
        Vars.Add("bSavePwd", GetType(Boolean), True)
        Vars.Add("bHideMenu", GetType(Boolean), True)
        Vars.Add("Trial_Max_Record", GetType(Int32), 100)
        Vars.Add("g_EditFlag", GetType(Int32), 0)

    End Function

    '*******************************************************
    Public Function 自定义_主窗体初始设置(Args() As Object) As Object

        ' The icon is loaded from the Images folder under the project path.
        BaseMainForm.Icon = New Icon(ProjectPath & "\Images\ECSPBA.ico")


        ' The title joins the AppTitle, AppVersion and SoftVersion variables, so 系统运行参数_设置 must
        ' run first.
        ApplicationTitle = "欢迎使用" & Vars("AppTitle") & "  " & Vars("AppVersion") & "  " & Vars("SoftVersion")

        ApplicationMenu.LargeImage = GetImage("ECSPBA.ico")
        ApplicationMenu.Visible = True
        ApplicationMenu.BottomItems.Clear()
        ApplicationMenu.DropdownWidth = 150

        QAT.Visible = False

        TableCaptionVisible = False

        ' Any other value, including the registered default "VisualStyleEnum.Office2007Silver",
        ' falls to Case Else and gives Silver.
        Select Case Vars("AppVisualStyle")
            Case "Office2007Blue"
                VisualStyle = VisualStyleEnum.Office2007Blue
            Case "Office2007Silver"
                VisualStyle = VisualStyleEnum.Office2007Silver
            Case "Office2007Black"
                VisualStyle = VisualStyleEnum.Office2007Black
            Case Else
                VisualStyle = VisualStyleEnum.Office2007Silver
        End Select

    End Function

    '*******************************************************
    Public Function 系统_关闭数据源(Args() As Object) As Object

        Dim ConnectionName As String = Args(0)

        Dim strTmp As String = ""
        ' Names of every table bound to this connection are gathered as a bar-separated list.
        For Each dtTmp As DataTable In DataTables
            If dtTmp.ConnectionName = ConnectionName Then
                strTmp = strTmp + "|" + dtTmp.Name
            End If
        Next

        ' Trimming the bar character removes the leading separator, so tables A and B give "|A|B",
        ' which becomes "A|B".
        strTmp = strTmp.Trim(Chr(124))
        MessageBox.Show(strTmp)
        ' The tables are unloaded before the connection is deleted, so no loaded table is left
        ' pointing at a removed connection.
        DataTables.Unload(strTmp)
        Connections.Delete(ConnectionName)

    End Function

    '*******************************************************
    Public Function 运行时_写日志(Args() As Object) As Object

        Dim nInfoType As Int32 = Args(0)
        Dim strFnName As String = Args(1)
        Dim strFnNote As String = Args(2)

        Dim strSysDate As String
        Dim strLogFileName As String
        Dim strFileAllText As String

        Dim strInfoType As String
        Dim strFnNameLine As String


        ' One log file per day, named by the date digits, in the Log folder under the project
        ' path.
        strSysDate = Format(Date.Today, "yyyyMMdd")
        strLogFileName = ProjectPath & "Log\" & strSysDate & ".txt"

        strFileAllText = "[" & Format(Date.Now, "yyyy年MM月dd日 HH:mm:ss") & "]"

        ' The numeric level 0 to 4 selects the bracketed label written after the timestamp.
        Select Case nInfoType
            Case 0
                strInfoType = " [提示信息] "
            Case 1
                strInfoType = " [一般告警] "
            Case 2
                strInfoType = " [严重告警] "
            Case 3
                strInfoType = " [一般错误] "
            Case 4
                strInfoType = " [严重错误] "
        End Select


        ' Pads the function name with spaces to 20 characters so the note column lines up; a
        ' 12-character name gets 8 spaces, and a name longer than 20 gets none.
        strFnNameLine = Space(Math.Max(0, 20 - strFnName.Length))

        strFnNameLine = "  [" & strFnName & strFnNameLine & "] "

        ' The entry is appended in parts: timestamp, level, padded function name, note, then a
        ' line-break sequence written as ASCII.
        FileSys.WriteAllText(strLogFileName, strFileAllText, True)
        FileSys.WriteAllText(strLogFileName, strInfoType, True)
        FileSys.WriteAllText(strLogFileName, strFnNameLine, True)
        FileSys.WriteAllText(strLogFileName, strFnNote, True)
        FileSys.WriteAllText(strLogFileName, vbLf & vbCr & vbCr & vbLf, True, System.Text.Encoding.ASCII)

    End Function

    '*******************************************************
    Public Function 递归查找父节点(Args() As Object) As Object

        Dim nNodeNo As Int32 = Args(0)

        ' The first call starts a new path; the recursive calls pass True to add to it.
        If Args.Length < 2 Then AddrNodePath.Clear()
        Dim dr As DataRow = DataTables("通讯录").Find("节点编号 = " & nNodeNo)
        ' A missing row returns False, leaving only the part of the path built by the outer calls.
        If dr Is Nothing Then Return False
        ' Parents come first, so the path runs from the root down to this node.
        If dr("父节点编号") >= 0 Then Functions.Execute("递归查找父节点", dr("父节点编号"), True)
        ' Node 7 with parent 3 and root parent -1 leaves the path [3, 7].
        AddrNodePath.Add(nNodeNo)
        Return True

    End Function

    '*******************************************************
    Public Function 展开通讯录节点(Args() As Object) As Object

        Return 展开节点(Forms("系统导航窗口").Controls("通讯录树"), AddrNodePath)

    End Function

    '*******************************************************
    Public Function 递归查找备忘录父节点(Args() As Object) As Object

        Dim nNodeNo As Int32 = Args(0)

        ' This works like 递归查找父节点, but fills MemoNodePath from the memo table.
        If Args.Length < 2 Then MemoNodePath.Clear()
        Dim dr As DataRow = DataTables("备忘录").Find("节点编号 = " & nNodeNo)
        If dr Is Nothing Then Return False
        ' A negative parent number marks the root and ends the recursion.
        If dr("父节点编号") >= 0 Then Functions.Execute("递归查找备忘录父节点", dr("父节点编号"), True)
        MemoNodePath.Add(nNodeNo)
        Return True

    End Function

    '*******************************************************
    Public Function 展开备忘录节点(Args() As Object) As Object

        Return 展开节点(Forms("系统导航窗口").Controls("备忘录树"), MemoNodePath)

    End Function

    ' Expands the tree along the path, each expansion loading the children of that level, and
    ' selects the last node found. A number missing from the tree ends the walk there.
    Private Function 展开节点(tvTmp As Foxtable.WinForm.TreeView, listPath As List(Of Int32)) As Boolean

        Dim nodeTmp As Foxtable.WinForm.TreeNode = Nothing
        Dim nodesTmp As Foxtable.WinForm.TreeNodeCollection = tvTmp.Nodes
        For Each nNodeNo As Int32 In listPath
            Dim nodeNext As Foxtable.WinForm.TreeNode = Nothing
            ' The scan runs to the end, so if several nodes share a name, the last one wins. The
            ' number is compared as text, so 12 matches the name "12".
            For Each n As Foxtable.WinForm.TreeNode In nodesTmp
                If n.Name = CStr(nNodeNo) Then nodeNext = n
            Next
            ' If a level is not found, the walk stops, and the deepest node found so far is still
            ' selected.
            If nodeNext Is Nothing Then Exit For
            nodeTmp = nodeNext
            ' Only the nodes above the target are expanded; the target itself is just selected.
            If nNodeNo <> listPath(listPath.Count - 1) Then nodeTmp.Expand()
            nodesTmp = nodeTmp.Nodes
        Next
        If nodeTmp Is Nothing Then Return False
        tvTmp.SelectedNode = nodeTmp
        Return True

    End Function

    '*******************************************************
    Public Function 状态栏显示时间(Args() As Object) As Object

        ' The status bar button is created by the start, so nothing is shown before it exists.
        If BtnShowDayTime Is Nothing Then Return False
        BtnShowDayTime.Text = Format(Date.Now, "yyyy年MM月dd日 HH:mm:ss")
        Return True

    End Function

    '*******************************************************
    Public Function 删除子节点(Args() As Object) As Object

        Dim GLnode As Foxtable.WinForm.TreeNode = Args(0)
        Dim dt As DataTable = Args(1)

        ' A tree node with no name has no row, so it is left alone and reported as success.
        If GLnode.Name = "" Then Return True
        Dim row = dt.Find("节点编号 = " & GLnode.Name)
        If row Is Nothing Then Return True
        ' A type "1" row is a leaf: its row is deleted and saved, and its tree node is removed
        ' without recursion.
        If row("节点类型") = "1" Then
            row.Delete()
            GLnode.Delete()
            row.Save()
            Return True
        End If
        ' For a folder, every descendant is handled first, each recursive call removing its own
        ' row and tree node, and then the folder itself is removed.
        For Each Node As Foxtable.WinForm.TreeNode In GLnode.AllNodes
            Functions.Execute("删除子节点", Node, dt)
        Next
        row.Delete()
        GLnode.Delete()
        row.Save()
        Return True

    End Function

    '*******************************************************
    Public Function 载入通讯录子节点(Args() As Object) As Object

        Dim nFatherNode As Int32 = Args(0)
        Dim GLNode As Foxtable.WinForm.TreeNode = Args(1)

        Dim strSQL As String
        Dim sqlTmp As Foxtable.SQLCommand
        Dim dtTmp As DataTable
        Dim drTmp As DataRow

        ' The same child query as the memo version, run against the address book table with its
        ' own icons.
        strSQL = "Select  [节点编号], [节点名称] ,[节点类型] From {通讯录} Where [父节点编号] = " & nFatherNode & " Order By 节点类型,节点索引"

        sqlTmp = New Foxtable.SQLCommand()
        sqlTmp.ConnectionName = Vars("AppDBConnectName")

        sqlTmp.CommandText = strSQL
        dtTmp = sqlTmp.ExecuteReader

        If dtTmp Is Nothing Then
            Return False
        End If

        For Each drTmp In dtTmp.DataRows
            If drTmp("节点类型") = "0" Then
                GLNode.Nodes.Add(drTmp("节点编号"), drTmp("节点名称"), "AddrCloseFolder_16.ico")
            Else
                GLNode.Nodes.Add(drTmp("节点编号"), drTmp("节点名称"), "Man.ico")
            End If

        Next

        Return True

    End Function

    '*******************************************************
    Public Function 复制子节点(Args() As Object) As Object

        Dim nOldParentNodeNo As Int32 = Args(0)
        Dim nNewParentNodeNo As Int32 = Args(1)
        Dim GLnode As Foxtable.WinForm.TreeNode = Args(2)

        Dim listTmp As List(Of DataRow)
        Dim nodetmp As Foxtable.WinForm.TreeNode


        ' As in 复制备忘录子节点, the source rows are fixed before cloning starts.
        listTmp = DataTables("通讯录").Select("[父节点编号] = " & nOldParentNodeNo)

        Dim drTmp As DataRow
        Dim nIndex As Int32
        Dim nMaxNodeNo As Int32
        For Each drTmp In listTmp

            nIndex = Tables("通讯录").FindRow(drTmp)
            If nIndex < 0 Then Continue For

            ' The next free number comes from the address-book version of the gap search.
            nMaxNodeNo = Functions.Execute("计算最大节点编号")
            Tables("通讯录").Position = nIndex
            ' Unlike the memo copy, no content file is copied and no Save is called here.
            Tables("通讯录").Current.Clone()
            Tables("通讯录").Current("节点编号") = nMaxNodeNo
            Tables("通讯录").Current("父节点编号") = nNewParentNodeNo

            If drTmp("节点类型") = "0" Then
                nodetmp = GLnode.Nodes.Add(nMaxNodeNo, drTmp("节点名称"), "AddrCloseFolder_16.ico")
            Else
                nodetmp = GLnode.Nodes.Add(nMaxNodeNo, drTmp("节点名称"), "Man_16.ico")
            End If
            If drTmp("节点类型") = "0" Then
                ' Folders recurse so that the copied folder receives copies of the original
                ' folder's children.
                Functions.Execute("复制子节点", drTmp("节点编号"), nMaxNodeNo, nodetmp)
            End If

        Next
        Return True

    End Function

    '*******************************************************
    Public Function 计算最大节点编号(Args() As Object) As Object
        '节点编号为non pk 需要重新计算

        Dim nCurrentMaxNodeNo As Int32 = DataTables("通讯录").Compute("Max(节点编号)")
        Dim dr As DataRow
        Dim i As Int32

        ' The gap search is the same as 计算备忘录最大节点编号, run over the address book: the first unused
        ' number from 1 up, or one past the maximum when there is no gap.
        For i = 1 To nCurrentMaxNodeNo Step 1

            dr = DataTables("通讯录").Find("节点编号 = " & i)
            If dr Is Nothing Then
                Exit For
            End If

        Next

        If i = nCurrentMaxNodeNo Then
            i = i + 1
        End If

        Return i

    End Function

    '*******************************************************
    Public Function 更新通讯录全部字段内容(Args() As Object) As Object

        ' This rebuilds the address book search text from the non-null values, in the same way as
        ' the memo version.
        Dim dr As DataRow = Args(0)
        If dr Is Nothing Then Return False

        dr("全部字段内容") = ""
        For Each dc As Col In Tables("通讯录").Cols
            Select Case dc.Name
                ' The picture column 相关图片 is also excluded here, in addition to the columns the
                ' memo version skips.
                Case "节点编号", "父节点编号", "节点名称拼音", "节点类型", "节点索引", "创建日期", "更新日期", "相关图片", "全部字段内容"
                    Continue For
            End Select
            If Not dr.IsNull(dc.Name) Then
                If dc.IsNumeric Then
                    dr("全部字段内容") = dr("全部字段内容") & " " & dr(dc.Name)
                End If
                If dc.IsDate Then
                    dr("全部字段内容") = dr("全部字段内容") & " " & Format(dr(dc.Name), "yyyy年MM月dd日")
                End If
                If dc.IsString Then
                    dr("全部字段内容") = dr("全部字段内容") & " " & dr(dc.Name)
                End If
            End If
        Next
        Return True

    End Function

End Module

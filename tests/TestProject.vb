Imports System.Reflection
Imports Foxtable
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Opens a fresh copy of the project the way the start does, and answers the message boxes the code shows.</summary>
Public Module TestProject
    <ThreadStatic> Private _answers As Queue(Of Object)
    <ThreadStatic> Private _timer As Timer
    <ThreadStatic> Private _answered As Form
    ''' <summary>The text of every message box answered, in order.</summary>
    Public ReadOnly Messages As New List(Of String)

    Public Sub OpenProject()
        Dim source = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.File.Exists(IO.Path.Combine(source, "project", "project.xml"))
            source = IO.Path.GetDirectoryName(source.TrimEnd("/"c))
        End While
        source = IO.Path.Combine(source, "project")
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "project-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "Images"))
        For Each f In IO.Directory.GetFiles(source, "*", IO.SearchOption.AllDirectories)
            If Not f.EndsWith(".db") AndAlso Not f.Contains("/Log/") Then IO.File.Copy(f, folder & f.Substring(source.Length))
        Next
        Foxtable.Process.Launch = False
        Messages.Clear()
        Answer()
        _answers.Clear()
        Start.Startup(folder)
    End Sub

    ''' <summary>Answers the next dialogs, in order: a DialogResult answers a message box, a path a file or
    ''' folder dialog, other text an input box.</summary>
    Public Sub Answer(ParamArray results() As Object)
        If _answers Is Nothing Then _answers = New Queue(Of Object)
        For Each r In results
            _answers.Enqueue(r)
        Next
        If _timer Is Nothing Then
            _timer = New Timer With {.Interval = 50}
            AddHandler _timer.Tick, AddressOf AnswerOpenBox
            _timer.Start()
        End If
    End Sub

    ''' <summary>A dialog no test expected is cancelled, so that no test waits for ever.</summary>
    Private Sub AnswerOpenBox(sender As Object, e As EventArgs)
        Const Hidden = BindingFlags.NonPublic Or BindingFlags.Instance
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse Not f.Modal OrElse f Is _answered Then Continue For
            _answered = f
            If _answers.Count = 0 Then
                Messages.Add("(unanswered) " & f.Text)
                f.DialogResult = DialogResult.Cancel
                Return
            End If
            Dim answer = _answers.Dequeue()
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", Hidden).GetValue(f)))
                f.DialogResult = CType(answer, DialogResult)
            ElseIf f.GetType().Name = "DialogForm" Then
                Dim owner = f.GetType().GetField("owner", Hidden).GetValue(f)
                If TypeOf owner Is FolderBrowserDialog Then
                    GetType(FolderBrowserDialog).GetField("selectedPath", Hidden).SetValue(owner, answer)
                    f.DialogResult = DialogResult.OK
                Else
                    CType(GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(owner), ComboBox).Text = CStr(answer)
                    CType(GetType(FileDialog).GetField("openSaveButton", Hidden).GetValue(owner), Button).PerformClick()
                End If
            Else
                Dim boxes As New List(Of Control) From {f}
                For i = 0 To Integer.MaxValue
                    If i >= boxes.Count OrElse TypeOf boxes(i) Is TextBox Then Exit For
                    boxes.AddRange(boxes(i).Controls.Cast(Of Control))
                Next
                boxes.OfType(Of TextBox).First().Text = CStr(answer)
                f.DialogResult = DialogResult.OK
            End If
            Return
        Next
    End Sub

    ''' <summary>Adds a node of the contact or memo tree and saves it.</summary>
    Public Function AddNode(table As String, number As Integer, parent As Integer, type As String, name As String, Optional index As Integer = 0) As Foxtable.DataRow
        Dim r = DataTables(table).AddNew()
        r("节点编号") = number
        r("父节点编号") = parent
        r("节点类型") = type
        r("节点名称") = name
        r("节点索引") = index
        r.Save()
        Return r
    End Function

    ''' <summary>Adds a row with the given column and value pairs and saves it.</summary>
    Public Sub AddRow(table As String, ParamArray values() As Object)
        Dim r = DataTables(table).AddNew()
        For i = 0 To values.Length - 1 Step 2
            r(CStr(values(i))) = values(i + 1)
        Next
        r.Save()
    End Sub

    ''' <summary>A row of the project's database, read back with SQL.</summary>
    Public Function Query(sql As String) As Foxtable.DataTable
        Return New SQLCommand With {.CommandText = sql}.ExecuteReader()
    End Function

    ''' <summary>Selects a cell of a table's grid as a user's click does, showing the table's page of the main window.</summary>
    Public Sub SelectCell(table As String, row As Integer, column As String)
        Dim g = Tables(table).Grid
        If BaseMainForm.TableArea.TabPages.ContainsKey(table) Then BaseMainForm.TableArea.SelectedTab = BaseMainForm.TableArea.TabPages(table)
        g.CurrentCell = g(g.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = column).Index, row)
        Fire(g, "Enter")
    End Sub

    ''' <summary>Types text into a cell of a table's grid as a user does; False when the cell refuses the edit.</summary>
    Public Function TypeInto(table As String, row As Integer, column As String, text As String) As Boolean
        SelectCell(table, row, column)
        Dim g = Tables(table).Grid
        If Not g.BeginEdit(True) Then Return False
        g.EditingControl.Text = text
        Return g.EndEdit()
    End Function

    ''' <summary>Raises a control's event as a user's action would.</summary>
    Public Sub Fire(control As Object, eventName As String, Optional e As EventArgs = Nothing)
        control.GetType().GetMethod("On" & eventName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {If(e, EventArgs.Empty)})
    End Sub
End Module

Imports System.Reflection
Imports Foxtable
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Opens a fresh copy of the project the way the start does, and answers the message boxes the code shows.</summary>
Public Module TestProject
    <ThreadStatic> Private _answers As Queue(Of DialogResult)
    <ThreadStatic> Private _timer As Timer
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
        Start.Startup(folder)
    End Sub

    ''' <summary>Answers the next message boxes, in order, with these results.</summary>
    Public Sub Answer(ParamArray results() As DialogResult)
        If _answers Is Nothing Then _answers = New Queue(Of DialogResult)
        For Each r In results
            _answers.Enqueue(r)
        Next
        If _timer Is Nothing Then
            _timer = New Timer With {.Interval = 50}
            AddHandler _timer.Tick, AddressOf AnswerOpenBox
            _timer.Start()
        End If
    End Sub

    Private Sub AnswerOpenBox(sender As Object, e As EventArgs)
        If _answers.Count = 0 Then Return
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Messages.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                f.DialogResult = _answers.Dequeue()
                Return
            End If
        Next
    End Sub

    ''' <summary>A row of the project's database, read back with SQL.</summary>
    Public Function Query(sql As String) As Foxtable.DataTable
        Return New SQLCommand With {.CommandText = sql}.ExecuteReader()
    End Function

    ''' <summary>Raises a control's event as a user's action would.</summary>
    Public Sub Fire(control As Object, eventName As String, Optional e As EventArgs = Nothing)
        control.GetType().GetMethod("On" & eventName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {If(e, EventArgs.Empty)})
    End Sub
End Module

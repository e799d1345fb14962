' Stand-in for the host program's forms: Forms("name") builds a real WinForms window from the
' form's definition in the project's view, and each event calls the handler the view names.
Imports System.Drawing
Imports System.Reflection
Imports System.Xml.Linq
Imports SWF = System.Windows.Forms

Namespace Foxtable.WinForm

    Public Class Form
        Public ReadOnly Name As String
        Friend ReadOnly Definition As XElement
        Private _base As SWF.Form
        Private _panel As SWF.FlowLayoutPanel
        Private ReadOnly _controls As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(name As String, definition As XElement)
            Me.Name = name
            Me.Definition = definition
        End Sub

        Private _opened As Boolean

        ''' <summary>From Open until the window closes, also while it sits inside another control.</summary>
        Public ReadOnly Property Opened As Boolean
            Get
                Return _opened AndAlso _base IsNot Nothing AndAlso Not _base.IsDisposed
            End Get
        End Property

        ''' <summary>The window; built from the view the first time it is asked for.</summary>
        Public ReadOnly Property BaseForm As SWF.Form
            Get
                If _base Is Nothing OrElse _base.IsDisposed Then Build()
                Return _base
            End Get
        End Property

        ''' <summary>The panel that holds the form's controls.</summary>
        Public ReadOnly Property Panel As SWF.Panel
            Get
                Dim unused = BaseForm
                Return _panel
            End Get
        End Property

        Public ReadOnly Property Controls As ControlCollection
            Get
                Dim unused = BaseForm
                Return New ControlCollection(_controls)
            End Get
        End Property

        ''' <summary>Shows the form at x, y (Int32.MaxValue centres it) and calls its AfterLoad handler.</summary>
        Public Sub Open(Optional x As Integer = Integer.MaxValue, Optional y As Integer = Integer.MaxValue)
            If Opened Then
                _base.Activate()
                _base.BringToFront()
                Return
            End If
            Dim f = BaseForm
            If x = Integer.MaxValue OrElse y = Integer.MaxValue Then
                f.StartPosition = SWF.FormStartPosition.CenterScreen
            Else
                f.StartPosition = SWF.FormStartPosition.Manual
                f.Location = New Point(x, y)
            End If
            f.Show()
            _opened = True
            For Each t In _controls.Values.OfType(Of Table)()
                t.TakeGrid()
            Next
            RefreshBound()
            Handlers.Raise(CStr(Definition.@AfterLoad), Me, f, EventArgs.Empty)
            RefreshBound()
        End Sub

        Public Sub Show(Optional x As Integer = Integer.MaxValue, Optional y As Integer = Integer.MaxValue)
            Open(x, y)
        End Sub

        Public Sub Close()
            If _base IsNot Nothing AndAlso Not _base.IsDisposed Then _base.Close()
        End Sub

        Public Sub StopRedraw()
            BaseForm.SuspendLayout()
        End Sub

        Public Sub ResumeRedraw()
            BaseForm.ResumeLayout()
        End Sub

        ''' <summary>Adds a control of the given type to the form, not yet placed anywhere.</summary>
        Public Function CreateControl(controlName As String, type As ControlTypeEnum) As Object
            Dim c = CType(Activator.CreateInstance(GetType(Form).Assembly.GetType("Foxtable.WinForm." & type.ToString())), SWF.Control)
            c.Name = controlName
            _controls(controlName) = c
            Return c
        End Function

        ''' <summary>Shows in each bound control the value of its column in the current row.</summary>
        Friend Sub RefreshBound()
            For Each c In _controls.Values
                Dim m = c.GetType().GetMethod("ShowBound", BindingFlags.NonPublic Or BindingFlags.Instance)
                If m IsNot Nothing AndAlso TypeOf CType(c, SWF.Control).Tag Is String Then m.Invoke(c, Nothing)
            Next
        End Sub

        Private Sub Build()
            _controls.Clear()
            If Definition.@loads IsNot Nothing Then
                For Each t In Definition.@loads.Split("|"c)
                    DataTables.Load(t)
                Next
            End If
            _base = New SWF.Form With {.Text = If(Definition.@text, Name), .Name = Name}
            _base.Size = New Size(CInt(If(Definition.@width, "900")), CInt(If(Definition.@height, "600")))
            _panel = New SWF.FlowLayoutPanel With {.Dock = SWF.DockStyle.Fill, .AutoScroll = True}
            _base.Controls.Add(_panel)
            AddChildren(Definition, _panel)
            AddHandler _base.FormClosed, Sub() _opened = False
            Dim closing = CStr(Definition.@BeforeClose)
            If closing IsNot Nothing Then AddHandler _base.FormClosing, Sub(s, e) Handlers.Raise(closing, Me, _base, e)
            For Each a In Definition.Attributes()
                Dim ev = GetType(SWF.Form).GetEvent(a.Name.LocalName)
                If ev IsNot Nothing Then Handlers.Bind(ev, a.Value, Me, _base)
            Next
        End Sub

        Private Sub AddChildren(parent As XElement, container As SWF.Control)
            If TypeOf container Is SWF.TabPage Then
                Dim flow As New SWF.FlowLayoutPanel With {.Dock = SWF.DockStyle.Fill, .AutoScroll = True}
                container.Controls.Add(flow)
                container = flow
            End If
            For Each x In parent.Elements()
                Select Case x.Name.LocalName
                    Case "Panel1", "Panel2"
                        Dim split = CType(container, SWF.SplitContainer)
                        AddChildren(x, If(x.Name.LocalName = "Panel1", split.Panel1, split.Panel2))
                        Continue For
                    Case "Node"
                        AddNode(CType(container, TreeView).Nodes, x, parent.@BeforeExpand IsNot Nothing)
                        Continue For
                End Select
                Dim c = MakeControl(x)
                container.Controls.Add(c)
                AddChildren(x, c)
            Next
        End Sub

        ''' <summary>A node of a tree and the nodes inside it; a node a handler expands gets an empty child so that it can be.</summary>
        Private Sub AddNode(nodes As TreeNodeCollection, x As XElement, expandable As Boolean)
            Dim n = nodes.Add(x.@name, x.@text, "")
            For Each child In x.<Node>
                AddNode(n.Nodes, child, expandable)
            Next
            If expandable AndAlso Not x.<Node>.Any() Then n.Nodes.Add("")
        End Sub

        ''' <summary>A list bound to a table shows the named columns of each row, the row in its Tag.</summary>
        Private Sub FillList(list As ListView, x As XElement)
            DataTables.Load(x.@table)
            For Each c In x.@columns.Split("|"c)
                Dim col = list.Columns.Add()
                col.Name = c
                col.Text = c
            Next
            For Each r In DataTables(x.@table).DataRows
                Dim row = list.Rows.Add()
                For Each c In x.@columns.Split("|"c)
                    row(c) = r(c)
                Next
                row.Tag = r
            Next
        End Sub

        Private Function MakeControl(x As XElement) As SWF.Control
            Dim type = If(GetType(Form).Assembly.GetType("Foxtable.WinForm." & x.Name.LocalName), GetType(SWF.Form).Assembly.GetType("System.Windows.Forms." & x.Name.LocalName))
            Dim c = CType(Activator.CreateInstance(type), SWF.Control)
            c.Name = x.@name
            If x.@text IsNot Nothing Then c.Text = x.@text
            If x.@Orientation IsNot Nothing Then CType(c, SWF.SplitContainer).Orientation = CType([Enum].Parse(GetType(SWF.Orientation), x.@Orientation), SWF.Orientation)
            ' A container or list gets a size of its own, and the view's width and height come over it.
            If TypeOf c Is SWF.SplitContainer OrElse TypeOf c Is SWF.TabControl OrElse TypeOf c Is SWF.Panel AndAlso Not TypeOf c Is Table AndAlso Not TypeOf c Is SWF.TabPage Then c.Size = New Size(860, 300)
            If TypeOf c Is SWF.TreeView OrElse TypeOf c Is SWF.RichTextBox OrElse TypeOf c Is SWF.ListView Then c.Size = New Size(260, 260)
            If x.@width IsNot Nothing Then c.Width = CInt(x.@width)
            If x.@height IsNot Nothing Then c.Height = CInt(x.@height)
            If x.@bind IsNot Nothing Then c.Tag = x.@bind
            If x.@visible = "False" Then c.Visible = False
            If TypeOf c Is Table Then CType(c, Table).Table = TableFor(x)
            If TypeOf c Is ListView AndAlso x.@table IsNot Nothing Then FillList(CType(c, ListView), x)
            If TypeOf c Is SWF.TabPage Then
                _controls(x.@name & "") = c
            ElseIf c.Name > "" Then
                _controls(c.Name) = c
            End If
            For Each a In x.Attributes()
                Dim ev = c.GetType().GetEvent(a.Name.LocalName)
                If ev IsNot Nothing Then Handlers.Bind(ev, a.Value, Me, c)
            Next
            Return c
        End Function

        ''' <summary>The table a table control shows: a loaded table, another view of one, or a table of its own.</summary>
        Private Function TableFor(x As XElement) As Foxtable.Table
            Dim source = CStr(x.@table)
            Dim viewName = If(CStr(x.@view), source)
            If viewName Is Nothing Then viewName = Name & "_" & x.@name
            Dim t = Tables(viewName)
            If t IsNot Nothing Then Return t
            Dim dt As Foxtable.DataTable
            If source IsNot Nothing Then
                DataTables.Load(source)
                dt = DataTables(source)
            Else
                dt = New Foxtable.DataTable(viewName, New System.Data.DataTable(viewName)) With {.Stored = False}
            End If
            t = New Foxtable.Table(viewName, dt)
            Tables.All.Add(t)
            Return t
        End Function
    End Class

    ''' <summary>The controls of a form by name; walking it gives every control.</summary>
    Public Class ControlCollection
        Implements IEnumerable(Of Control)
        Private ReadOnly _controls As Dictionary(Of String, Object)

        Public Sub New(controls As Dictionary(Of String, Object))
            _controls = controls
        End Sub

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Dim c As Object = Nothing
                _controls.TryGetValue(name, c)
                Return c
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Control) Implements IEnumerable(Of Control).GetEnumerator
            Return _controls.Values.OfType(Of Control).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>Calls the handlers the view names, with the argument class each declares.</summary>
    Friend Module Handlers
        Friend Sub Bind(ev As EventInfo, handler As String, form As Form, control As SWF.Control)
            Dim target As New EventTarget With {.Handler = handler, .Form = form}
            ev.AddEventHandler(control, [Delegate].CreateDelegate(ev.EventHandlerType, target, GetType(EventTarget).GetMethod("Handle")))
        End Sub

        Friend Sub Raise(handler As String, form As Form, sender As Object, e As EventArgs)
            If handler Is Nothing Then Return
            Dim m = Parts.FindMethod(handler)
            If m Is Nothing Then Return
            Dim ps = m.GetParameters()
            If ps.Length = 2 Then
                Parts.Invoke(m, sender, e)
                Return
            End If
            Dim args = Activator.CreateInstance(ps(0).ParameterType)
            SetField(args, "Form", form)
            SetField(args, "Sender", sender)
            If TypeOf e Is SWF.KeyEventArgs Then SetField(args, "KeyCode", CType(e, SWF.KeyEventArgs).KeyCode)
            If TypeOf e Is SWF.MouseEventArgs Then
                Dim me_ = CType(e, SWF.MouseEventArgs)
                SetField(args, "Button", me_.Button)
                SetField(args, "X", me_.X)
                SetField(args, "Y", me_.Y)
            End If
            If TypeOf e Is SWF.TreeViewEventArgs Then SetField(args, "Node", CType(e, SWF.TreeViewEventArgs).Node)
            If TypeOf e Is SWF.TreeViewCancelEventArgs Then SetField(args, "Node", CType(e, SWF.TreeViewCancelEventArgs).Node)
            If TypeOf sender Is ListView Then SetField(args, "Row", CType(sender, ListView).Current)
            Parts.Invoke(m, args)
        End Sub

        Private Sub SetField(target As Object, name As String, value As Object)
            Dim f = target.GetType().GetField(name)
            If f IsNot Nothing Then f.SetValue(target, value)
        End Sub
    End Module

    Public Class EventTarget
        Public Handler As String
        Public Form As Form

        Public Sub Handle(sender As Object, e As EventArgs)
            Handlers.Raise(Handler, Form, sender, e)
        End Sub
    End Class

    ''' <summary>The forms of the view, by name.</summary>
    Public Class FormCollection
        Private ReadOnly _forms As New Dictionary(Of String, Form)(StringComparer.OrdinalIgnoreCase)

        Friend Sub Define(definition As XElement)
            _forms(definition.@name) = New Form(definition.@name, definition)
        End Sub

        Default Public ReadOnly Property Item(name As String) As Form
            Get
                If Not _forms.ContainsKey(name) Then _forms(name) = New Form(name, <form name=<%= name %>/>)
                Return _forms(name)
            End Get
        End Property

        Friend Sub RefreshBound()
            For Each f In _forms.Values
                If f.Opened Then f.RefreshBound()
            Next
        End Sub

        ''' <summary>Closes every form and forgets them, as when another project is opened.</summary>
        Friend Sub Clear()
            For Each f In _forms.Values
                f.Close()
            Next
            _forms.Clear()
        End Sub
    End Class
End Namespace

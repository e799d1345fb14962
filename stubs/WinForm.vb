' Stand-in for the host program's forms: a form is a real WinForms window built from the
' project's view (project/view.xml); each control is the WinForms control itself with the
' members the parts call, and its events call the handlers the view names.
Imports System.Drawing
Imports System.Reflection
Imports System.Xml.Linq
Imports SWF = System.Windows.Forms

Namespace Foxtable.WinForm

    ''' <summary>What every control of a form is seen as.</summary>
    Public Interface Control
        ReadOnly Property BaseControl As SWF.Control
        Property Font As Font
    End Interface

    Public Enum ControlTypeEnum
        Button
        TextBox
        ComboBox
        Panel
        Label
    End Enum

    ''' <summary>A control that shows and writes one column of its table's current row.</summary>
    Friend Module Binding
        Friend Function BoundValue(c As SWF.Control) As Object
            Dim b = TryCast(c.Tag, String)
            If b Is Nothing OrElse Not b.Contains(".") Then Return Nothing
            Dim t = Tables(b.Split("."c)(0))
            If t Is Nothing OrElse t.Current Is Nothing Then Return Nothing
            Return t.Current(b.Split("."c)(1))
        End Function

        Friend Sub WriteBound(c As SWF.Control, value As Object)
            Dim b = TryCast(c.Tag, String)
            If b Is Nothing OrElse Not b.Contains(".") Then Return
            Dim t = Tables(b.Split("."c)(0))
            If t Is Nothing OrElse t.Current Is Nothing Then Return
            t.Current(b.Split("."c)(1)) = value
        End Sub
    End Module

    Public Class Button
        Inherits SWF.Button
        Implements Control

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property

        ''' <summary>Raises Click whether or not the button can be seen, as the host does.</summary>
        Public Shadows Sub PerformClick()
            ' WinForms's own PerformClick raises Click only when the button can be selected, that
            ' is when it is visible and enabled.
            OnClick(EventArgs.Empty)
        End Sub
    End Class

    Public Class Label
        Inherits SWF.Label
        Implements Control

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property
    End Class

    Public Class TextBox
        Inherits SWF.TextBox
        Implements Control
        Public FormatString As String
        ''' <summary>The value shown from the row or written to it last.</summary>
        Private _shown As Object

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property

        ''' <summary>The text, or Nothing when it is empty.</summary>
        Public Property Value As Object
            Get
                Return If(Text = "", Nothing, Text)
            End Get
            Set(value As Object)
                Text = If(value Is Nothing, "", If(FormatString > "" AndAlso Not TypeOf value Is String, Format(value, FormatString), CStr(value)))
            End Set
        End Property

        Public Sub WriteValue()
            WriteBound(Me, Value)
            _shown = Value
        End Sub

        Friend Sub ShowBound()
            Value = BoundValue(Me)
            _shown = Value
        End Sub

        ''' <summary>What the user changed goes into the current row when the control is left.</summary>
        Protected Overrides Sub OnValidated(e As EventArgs)
            If Not Equals(Value, _shown) Then WriteValue()
            MyBase.OnValidated(e)
        End Sub
    End Class

    Public Class ComboBox
        Inherits SWF.ComboBox
        Implements Control
        ''' <summary>The value shown from the row or written to it last.</summary>
        Private _shown As Object

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property

        ''' <summary>The choices, as "a|b|c".</summary>
        Public Property ComboList As String
            Get
                Return String.Join("|", Items.Cast(Of Object))
            End Get
            Set(value As String)
                Items.Clear()
                For Each v In (If(value, "")).Split("|"c)
                    If v > "" Then Items.Add(v)
                Next
            End Set
        End Property

        ''' <summary>The text, or Nothing when it is empty.</summary>
        Public Property Value As Object
            Get
                Return If(Text = "", Nothing, Text)
            End Get
            Set(value As Object)
                Text = If(value Is Nothing, "", CStr(value))
            End Set
        End Property

        ''' <summary>
        ''' WinForms's own SelectedValue is read through a DataSource and ValueMember, so it gives
        ''' Nothing for items added straight to Items; this one returns the selected item itself.
        ''' </summary>
        Public Shadows ReadOnly Property SelectedValue As Object
            Get
                Return SelectedItem
            End Get
        End Property

        Public Sub OpenDropDown()
            If Visible Then DroppedDown = True
        End Sub

        Public Sub WriteValue()
            WriteBound(Me, Value)
            _shown = Value
        End Sub

        Friend Sub ShowBound()
            Value = BoundValue(Me)
            _shown = Value
        End Sub

        ''' <summary>What the user changed goes into the current row when the control is left.</summary>
        Protected Overrides Sub OnValidated(e As EventArgs)
            If Not Equals(Value, _shown) Then WriteValue()
            MyBase.OnValidated(e)
        End Sub
    End Class

    Public Class CheckBox
        Inherits SWF.CheckBox
        Implements Control

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property
    End Class

    Public Class DateTimePicker
        Inherits SWF.DateTimePicker
        Implements Control
        Private _empty As Boolean = True
        ''' <summary>The value shown from the row or written to it last.</summary>
        Private _shown As Object

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property

        ''' <summary>The date, or Nothing when none is set.</summary>
        Public Shadows Property Value As Object
            Get
                Return If(_empty, Nothing, CObj(MyBase.Value))
            End Get
            Set(value As Object)
                _empty = value Is Nothing
                If Not _empty Then MyBase.Value = CDate(value)
            End Set
        End Property

        Protected Overrides Sub OnValueChanged(e As EventArgs)
            _empty = False
            MyBase.OnValueChanged(e)
        End Sub

        Public Sub WriteValue()
            WriteBound(Me, Value)
            _shown = Value
        End Sub

        Friend Sub ShowBound()
            Value = BoundValue(Me)
            _shown = Value
        End Sub

        ''' <summary>What the user changed goes into the current row when the control is left.</summary>
        Protected Overrides Sub OnValidated(e As EventArgs)
            If Not Equals(Value, _shown) Then WriteValue()
            MyBase.OnValidated(e)
        End Sub
    End Class

    Public Class ProgressBar
        Inherits SWF.ProgressBar
        Implements Control

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Built on a FlowLayoutPanel rather than a WinForms Panel. Child controls are therefore placed
    ''' one after another in flow order, and a Location set on a child is not kept as it would be in
    ''' a Panel.
    ''' </summary>
    Public Class Panel
        Inherits SWF.FlowLayoutPanel
        Implements Control

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property
    End Class

    ''' <summary>A chart; printing is a device, so Print only records that it was asked for.</summary>
    Public Class Chart
        Inherits SWF.Panel
        Implements Control
        Public PrintCount As Integer

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property

        Public Sub Print(Optional showDialog As Boolean = True, Optional preview As Boolean = False)
            PrintCount += 1
        End Sub
    End Class

    ''' <summary>One side of a SplitContainer.</summary>
    Public Class SplitPanel
        Implements Control
        Private ReadOnly _panel As SWF.SplitterPanel

        Public Sub New(panel As SWF.SplitterPanel)
            _panel = panel
        End Sub

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return _panel
            End Get
        End Property

        Public Property Font As Font Implements Control.Font
            Get
                Return _panel.Font
            End Get
            Set(value As Font)
                _panel.Font = value
            End Set
        End Property
    End Class

    Public Class SplitContainer
        Inherits SWF.SplitContainer
        Implements Control

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property

        Public Shadows ReadOnly Property Panel1 As SplitPanel
            Get
                Return New SplitPanel(MyBase.Panel1)
            End Get
        End Property

        ''' <summary>The splitter's place, kept inside the container as it is now.</summary>
        Public Shadows Property SplitterDistance As Integer
            Get
                Return MyBase.SplitterDistance
            End Get
            Set(value As Integer)
                Dim size = If(Orientation = SWF.Orientation.Vertical, Width, Height)
                MyBase.SplitterDistance = Math.Max(Panel1MinSize, Math.Min(value, size - Panel2MinSize - SplitterWidth))
            End Set
        End Property
    End Class

    Public Class TabPage
        Inherits SWF.TabPage
        Implements Control
        Public TabBackColor As Color
        Public TabBackColorSelected As Color
        Public Image As Image

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property

        Public Sub AddControl(c As Control)
            Controls.Add(c.BaseControl)
        End Sub
    End Class

    Public Class TabPageCollection
        Implements IEnumerable(Of TabPage)
        Private ReadOnly _tab As TabControl

        Public Sub New(tab As TabControl)
            _tab = tab
        End Sub

        Default Public ReadOnly Property Item(index As Object) As TabPage
            Get
                If TypeOf index Is String Then Return Me.FirstOrDefault(Function(p) p.Name = CStr(index) OrElse p.Text = CStr(index))
                Return CType(_tab.BasePages(CInt(index)), TabPage)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _tab.BasePages.Count
            End Get
        End Property

        Public Function Add(name As String, text As String) As TabPage
            Dim p As New TabPage With {.Name = name, .Text = text}
            _tab.BasePages.Add(p)
            Return p
        End Function

        Public Function GetEnumerator() As IEnumerator(Of TabPage) Implements IEnumerable(Of TabPage).GetEnumerator
            Return _tab.BasePages.Cast(Of TabPage).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class TabControl
        Inherits C1.Win.C1Command.C1DockingTab
        Implements Control

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property

        Friend ReadOnly Property BasePages As SWF.TabControl.TabPageCollection
            Get
                Return MyBase.TabPages
            End Get
        End Property

        Public Shadows ReadOnly Property TabPages As Foxtable.WinForm.TabPageCollection
            Get
                Return New Foxtable.WinForm.TabPageCollection(Me)
            End Get
        End Property

        Public Shadows ReadOnly Property TabPages(index As Object) As TabPage
            Get
                Return New Foxtable.WinForm.TabPageCollection(Me).Item(index)
            End Get
        End Property

        Public ReadOnly Property SelectedPage As TabPage
            Get
                Return CType(SelectedTab, TabPage)
            End Get
        End Property
    End Class

    Public Class TreeNode
        Inherits SWF.TreeNode

        Public Shadows ReadOnly Property Nodes As TreeNodeCollection
            Get
                Return New TreeNodeCollection(MyBase.Nodes)
            End Get
        End Property

        Public ReadOnly Property ParentNode As TreeNode
            Get
                Return TryCast(Parent, TreeNode)
            End Get
        End Property

        ''' <summary>Every node below this one, at any depth.</summary>
        Public ReadOnly Property AllNodes As List(Of TreeNode)
            Get
                Dim all As New List(Of TreeNode)
                For Each n In Nodes
                    all.Add(n)
                    all.AddRange(n.AllNodes)
                Next
                Return all
            End Get
        End Property

        Public Sub MoveUp()
            MoveTo(Index - 1)
        End Sub

        Public Sub MoveDown()
            MoveTo(Index + 1)
        End Sub

        Private Sub MoveTo(newIndex As Integer)
            Dim siblings = If(Parent IsNot Nothing, Parent.Nodes, TreeView.Nodes)
            If newIndex < 0 OrElse newIndex >= siblings.Count Then Return
            Dim tv = TreeView
            Remove()
            siblings.Insert(newIndex, Me)
            If tv IsNot Nothing Then tv.SelectedNode = Me
        End Sub

        Public Sub Delete()
            Remove()
        End Sub
    End Class

    Public Class TreeNodeCollection
        Implements IEnumerable(Of TreeNode)
        Private ReadOnly _nodes As SWF.TreeNodeCollection

        Public Sub New(nodes As SWF.TreeNodeCollection)
            _nodes = nodes
        End Sub

        ''' <summary>Adds a node whose Name is the key, showing the text and the image file.</summary>
        Public Function Add(name As String, Optional text As String = Nothing, Optional image As String = "") As TreeNode
            Dim n As New TreeNode With {.Name = If(text Is Nothing, "", name), .Text = If(text, name), .ImageKey = image}
            _nodes.Add(n)
            Return n
        End Function

        Public Sub Clear()
            _nodes.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _nodes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Object) As TreeNode
            Get
                If TypeOf index Is String Then Return TryCast(_nodes(CStr(index)), TreeNode)
                Return TryCast(_nodes(CInt(index)), TreeNode)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of TreeNode) Implements IEnumerable(Of TreeNode).GetEnumerator
            Return _nodes.OfType(Of TreeNode).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class TreeView
        Inherits SWF.TreeView
        Implements Control

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property

        Public Shadows ReadOnly Property Nodes As TreeNodeCollection
            Get
                Return New TreeNodeCollection(MyBase.Nodes)
            End Get
        End Property

        Public Shadows Property SelectedNode As TreeNode
            Get
                Return TryCast(MyBase.SelectedNode, TreeNode)
            End Get
            Set(value As TreeNode)
                MyBase.SelectedNode = value
            End Set
        End Property

        Public Sub StopRedraw()
            BeginUpdate()
        End Sub

        Public Sub ResumeRedraw()
            EndUpdate()
        End Sub
    End Class

    Public Class ListViewColumn
        Friend ReadOnly Header As SWF.ColumnHeader

        Public Sub New(header As SWF.ColumnHeader)
            Me.Header = header
        End Sub

        Public Property Name As String
            Get
                Return Header.Name
            End Get
            Set(value As String)
                Header.Name = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return Header.Text
            End Get
            Set(value As String)
                Header.Text = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return Header.Width
            End Get
            Set(value As Integer)
                Header.Width = value
            End Set
        End Property

        Public Property TextAlign As SWF.HorizontalAlignment
            Get
                Return Header.TextAlign
            End Get
            Set(value As SWF.HorizontalAlignment)
                Header.TextAlign = value
            End Set
        End Property
    End Class

    Public Class ListViewGroup
        Friend ReadOnly Group As SWF.ListViewGroup

        Public Sub New(group As SWF.ListViewGroup)
            Me.Group = group
        End Sub

        Public Property Name As String
            Get
                Return Group.Name
            End Get
            Set(value As String)
                Group.Name = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return Group.Header
            End Get
            Set(value As String)
                Group.Header = value
            End Set
        End Property
    End Class

    ''' <summary>A row of a ListView: its cells by column name, its group by name, and what it stands for in Tag.</summary>
    Public Class ListViewRow
        Friend ReadOnly RowItem As SWF.ListViewItem
        Private ReadOnly _list As ListView

        Public Sub New(list As ListView, item As SWF.ListViewItem)
            _list = list
            RowItem = item
        End Sub

        Default Public Property Item(column As String) As Object
            Get
                Dim i = _list.Columns.IndexOf(column)
                Return If(i < 0 OrElse i >= RowItem.SubItems.Count, Nothing, RowItem.SubItems(i).Text)
            End Get
            Set(value As Object)
                Dim i = _list.Columns.IndexOf(column)
                If i < 0 Then Return
                While RowItem.SubItems.Count <= i
                    RowItem.SubItems.Add("")
                End While
                RowItem.SubItems(i).Text = If(value Is Nothing, "", CStr(value))
            End Set
        End Property

        Public Property Tag As Object
            Get
                Return RowItem.Tag
            End Get
            Set(value As Object)
                RowItem.Tag = value
            End Set
        End Property

        Public Property Group As String
            Get
                Return If(RowItem.Group Is Nothing, Nothing, RowItem.Group.Name)
            End Get
            Set(value As String)
                RowItem.Group = _list.BaseGroups.Cast(Of SWF.ListViewGroup).FirstOrDefault(Function(g) g.Name = value)
            End Set
        End Property

        Public Property Selected As Boolean
            Get
                Return RowItem.Selected
            End Get
            Set(value As Boolean)
                RowItem.Selected = value
            End Set
        End Property
    End Class

    Public Class ListViewRowCollection
        Implements IEnumerable(Of ListViewRow)
        Private ReadOnly _list As ListView

        Public Sub New(list As ListView)
            _list = list
        End Sub

        Public Function Add() As ListViewRow
            Return New ListViewRow(_list, _list.Items.Add(""))
        End Function

        Public Sub Clear()
            _list.Items.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ListViewRow
            Get
                Return New ListViewRow(_list, _list.Items(index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of ListViewRow) Implements IEnumerable(Of ListViewRow).GetEnumerator
            Return _list.Items.Cast(Of SWF.ListViewItem).Select(Function(i) New ListViewRow(_list, i)).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class ListViewColumnCollection
        Private ReadOnly _list As ListView

        Public Sub New(list As ListView)
            _list = list
        End Sub

        Public Function Add() As ListViewColumn
            Return New ListViewColumn(_list.BaseColumns.Add(""))
        End Function

        Friend Function IndexOf(name As String) As Integer
            For i = 0 To _list.BaseColumns.Count - 1
                If _list.BaseColumns(i).Name = name Then Return i
            Next
            Return -1
        End Function

        Default Public ReadOnly Property Item(name As String) As ListViewColumn
            Get
                Dim i = IndexOf(name)
                Return If(i < 0, Nothing, New ListViewColumn(_list.BaseColumns(i)))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _list.BaseColumns.Count
            End Get
        End Property
    End Class

    Public Class ListViewGroupCollection
        Private ReadOnly _list As ListView

        Public Sub New(list As ListView)
            _list = list
        End Sub

        Public Function Add() As ListViewGroup
            Dim g As New SWF.ListViewGroup
            _list.BaseGroups.Add(g)
            Return New ListViewGroup(g)
        End Function

        Public Sub Clear()
            _list.BaseGroups.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.BaseGroups.Count
            End Get
        End Property
    End Class

    Public Class ListView
        Inherits SWF.ListView
        Implements Control

        Public Sub New()
            ' A plain WinForms ListView starts in LargeIcon view with FullRowSelect off,
            ' MultiSelect on and HideSelection on. This one starts in Details view with one whole
            ' row selectable at a time, and the selection stays visible when focus leaves.
            View = SWF.View.Details
            FullRowSelect = True
            MultiSelect = False
            HideSelection = False
        End Sub

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property

        Friend ReadOnly Property BaseColumns As SWF.ListView.ColumnHeaderCollection
            Get
                Return MyBase.Columns
            End Get
        End Property

        Friend ReadOnly Property BaseGroups As SWF.ListViewGroupCollection
            Get
                Return MyBase.Groups
            End Get
        End Property

        Public ReadOnly Property Rows As ListViewRowCollection
            Get
                Return New ListViewRowCollection(Me)
            End Get
        End Property

        Public Shadows ReadOnly Property Columns As ListViewColumnCollection
            Get
                Return New ListViewColumnCollection(Me)
            End Get
        End Property

        Public Shadows ReadOnly Property Groups As ListViewGroupCollection
            Get
                Return New ListViewGroupCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Images As SWF.ImageList.ImageCollection
            Get
                If SmallImageList Is Nothing Then SmallImageList = New SWF.ImageList
                Return SmallImageList.Images
            End Get
        End Property

        ''' <summary>The selected row, or Nothing.</summary>
        Public ReadOnly Property Current As ListViewRow
            Get
                If SelectedItems.Count = 0 Then Return Nothing
                Return New ListViewRow(Me, SelectedItems(0))
            End Get
        End Property

        Public Sub StopRedraw()
            BeginUpdate()
        End Sub

        Public Sub ResumeRedraw()
            EndUpdate()
        End Sub
    End Class

    ''' <summary>A table control: the grid of a Foxtable.Table.</summary>
    Public Class Table
        Inherits SWF.Panel
        Implements Control
        Private _table As Foxtable.Table

        Public Sub New()
            Size = New Size(480, 220)
        End Sub

        Public ReadOnly Property BaseControl As SWF.Control Implements Control.BaseControl
            Get
                Return Me
            End Get
        End Property

        Private Property FontOf As Font Implements Control.Font
            Get
                Return Font
            End Get
            Set(value As Font)
                Font = value
            End Set
        End Property

        Public Property Table As Foxtable.Table
            Get
                Return _table
            End Get
            Set(value As Foxtable.Table)
                _table = value
            End Set
        End Property

        ''' <summary>The grid, which the main window shows otherwise, comes into the control while its form is open.</summary>
        Friend Sub TakeGrid()
            _table.Grid.Dock = SWF.DockStyle.Fill
            Controls.Add(_table.Grid)
        End Sub

        ''' <summary>The grid outlives the form: it goes back to the main window.</summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _table IsNot Nothing AndAlso _table.Grid.Parent Is Me Then
                Controls.Remove(_table.Grid)
                BaseMainForm.ShowTable(_table)
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace

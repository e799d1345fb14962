' Stand-in for the host program's menus: ribbon tabs, the application menu, the ConfigBar and the
' named context menus, each a WinForms tool strip item whose click calls the handler the
' project's menus (project/menus.xml) name.
Imports System.Drawing
Imports SWF = System.Windows.Forms

Namespace Foxtable.RibbonMenu

    ''' <summary>An item of a menu: a command, or a command that opens a menu of its own.</summary>
    Public Class ContextItem
        Public ReadOnly Item As SWF.ToolStripMenuItem
        Private Shared ReadOnly Delimiters As New Dictionary(Of SWF.ToolStripItem, Boolean)

        Public Sub New(item As SWF.ToolStripMenuItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Item.Name
            End Get
        End Property

        Public Property Text As String
            Get
                Return Item.Text
            End Get
            Set(value As String)
                Item.Text = value
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return Item.Enabled
            End Get
            Set(value As Boolean)
                Item.Enabled = value
            End Set
        End Property

        ''' <summary>Whether the item is shown when its menu opens.</summary>
        Public Property Visible As Boolean
            Get
                Return Item.Available
            End Get
            Set(value As Boolean)
                Item.Available = value
            End Set
        End Property

        ''' <summary>Whether a separator line stands before the item.</summary>
        Public Property Delimiter As Boolean
            Get
                Return Delimiters.ContainsKey(Item) AndAlso Delimiters(Item)
            End Get
            Set(value As Boolean)
                Delimiters(Item) = value
            End Set
        End Property
    End Class

    Public Class ContextCommand
        Inherits ContextItem

        Public Sub New(item As SWF.ToolStripMenuItem)
            MyBase.New(item)
        End Sub
    End Class

    Public Class ContextCommandMenu
        Inherits ContextCommand

        Public Sub New(item As SWF.ToolStripMenuItem)
            MyBase.New(item)
        End Sub

        Public ReadOnly Property Items(name As String) As ContextItem
            Get
                Return Menus.Wrap(Item.DropDownItems(name))
            End Get
        End Property
    End Class

    Public Class ContextMenu
        Public ReadOnly Strip As New SWF.ContextMenuStrip

        Public Property Name As String
            Get
                Return Strip.Name
            End Get
            Set(value As String)
                Strip.Name = value
            End Set
        End Property

        Public ReadOnly Property Items(name As String) As ContextItem
            Get
                Return Menus.Wrap(Strip.Items(name))
            End Get
        End Property

        ''' <summary>Shows the menu at x, y of the control.</summary>
        Public Sub Show(control As Object, x As Integer, y As Integer)
            Dim c = If(TypeOf control Is WinForm.Control, CType(control, WinForm.Control).BaseControl, CType(control, SWF.Control))
            Strip.Show(c, x, y)
        End Sub
    End Class

    Public Class ContextMenuCollection
        Implements IEnumerable(Of ContextMenu)
        Friend ReadOnly All As New List(Of ContextMenu)

        Default Public ReadOnly Property Items(name As String) As ContextMenu
            Get
                Return All.FirstOrDefault(Function(m) m.Name = name)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of ContextMenu) Implements IEnumerable(Of ContextMenu).GetEnumerator
            Return All.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class ColorPicker
        Public Color As Color = Color.Black
    End Class

    ''' <summary>A ribbon tab: a page of the main window's ribbon.</summary>
    Public Class Tab
        Public ReadOnly Page As SWF.TabPage
        Private ReadOnly _ribbon As SWF.TabControl
        Private _index As Integer

        Public Sub New(page As SWF.TabPage, ribbon As SWF.TabControl)
            Me.Page = page
            _ribbon = ribbon
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Page.Name
            End Get
        End Property

        Public Property Text As String
            Get
                Return Page.Text
            End Get
            Set(value As String)
                Page.Text = value
            End Set
        End Property

        ''' <summary>A hidden tab is taken off the ribbon and put back in its place when shown.</summary>
        Public Property Visible As Boolean
            Get
                Return _ribbon.TabPages.Contains(Page)
            End Get
            Set(value As Boolean)
                If value = Visible Then Return
                If value Then
                    _ribbon.TabPages.Insert(Math.Min(_index, _ribbon.TabPages.Count), Page)
                Else
                    _index = _ribbon.TabPages.IndexOf(Page)
                    _ribbon.TabPages.Remove(Page)
                End If
            End Set
        End Property
    End Class

    Public Class MenuItem
        Public ReadOnly Item As SWF.ToolStripMenuItem

        Public Sub New(item As SWF.ToolStripMenuItem)
            Me.Item = item
        End Sub

        Public Property Text As String
            Get
                Return Item.Text
            End Get
            Set(value As String)
                Item.Text = value
            End Set
        End Property

        Public Property LargeImage As Image
            Get
                Return Item.Image
            End Get
            Set(value As Image)
                Item.Image = value
            End Set
        End Property
    End Class

    ''' <summary>The application menu: the first menu of the main window.</summary>
    Public Class ApplicationMenu
        Public ReadOnly Menu As New SWF.ToolStripMenuItem("文件")
        Public ReadOnly BottomItems As New List(Of MenuItem)
        Public DropdownWidth As Integer

        Public ReadOnly Property LeftItems(name As String) As MenuItem
            Get
                Dim i = TryCast(Menu.DropDownItems(name), SWF.ToolStripMenuItem)
                Return If(i Is Nothing, Nothing, New MenuItem(i))
            End Get
        End Property

        Public Property LargeImage As Image
            Get
                Return Menu.Image
            End Get
            Set(value As Image)
                Menu.Image = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Menu.Visible
            End Get
            Set(value As Boolean)
                Menu.Visible = value
            End Set
        End Property
    End Class

    ''' <summary>The bar of configuration buttons beside the ribbon.</summary>
    Public Class ConfigBar
        Public ReadOnly Strip As New SWF.ToolStrip

        Public ReadOnly Property Items As IEnumerable(Of SWF.ToolStripItem)
            Get
                Return Strip.Items.Cast(Of SWF.ToolStripItem).ToList()
            End Get
        End Property
    End Class

    Public Class QuickAccessBar
        Public Visible As Boolean = True
    End Class

    Friend Module Menus
        Friend Function Wrap(item As SWF.ToolStripItem) As ContextItem
            Dim mi = TryCast(item, SWF.ToolStripMenuItem)
            If mi Is Nothing Then Return Nothing
            If mi.DropDownItems.Count > 0 Then Return New ContextCommandMenu(mi)
            Return New ContextCommand(mi)
        End Function
    End Module
End Namespace

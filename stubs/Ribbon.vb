' Stand-in for the host program's menus: ribbon tabs, the application menu, the ConfigBar and the
' named context menus, each a WinForms tool strip item whose click calls the handler the
' project's menus (project/menus.xml) name.
Imports System.Drawing
Imports System.Xml.Linq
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
                ' In this stub the flag is only kept in a shared table keyed by the menu item. No
                ' separator is put into the menu, so setting it changes nothing on screen,
                ' although the property stands for a separator line before the item.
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
                    _ribbon.TabPages.Insert(RibbonTabs.TakeWhile(Function(t) t IsNot Me).Count(Function(t) t.Visible), Page)
                Else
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

    ''' <summary>Builds the menus of project/menus.xml and calls the handlers their items name.</summary>
    Friend Module Menus
        Friend Sub Build(x As XElement)
            Dim main = BaseMainForm
            main.Ribbon.TabPages.Clear()
            RibbonTabs.Clear()
            OO_00oOO.ApplicationMenu.Menu.DropDownItems.Clear()
            OO_00oOO.ConfigBar.Strip.Items.Clear()
            ContextMenus.All.Clear()
            For Each t In x.<ribbon>.<tab>
                Dim page As New SWF.TabPage(t.@text) With {.Name = t.@name, .Tag = t.@Selected}
                Dim strip As New SWF.ToolStrip With {.Dock = SWF.DockStyle.Fill}
                For Each i In t.Elements()
                    strip.Items.Add(MakeItem(i, False))
                Next
                page.Controls.Add(strip)
                main.Ribbon.TabPages.Add(page)
                RibbonTabs.Add(New Tab(page, main.Ribbon))
            Next
            For Each i In x.<appmenu>.Elements()
                OO_00oOO.ApplicationMenu.Menu.DropDownItems.Add(MakeItem(i, True))
            Next
            For Each i In x.<configbar>.Elements()
                OO_00oOO.ConfigBar.Strip.Items.Add(MakeItem(i, False))
            Next
            For Each m In x.<contextmenu>
                ContextMenus.All.Add(MakeMenu(m))
            Next
            ' The tab selected at start runs its handler as a click on it does.
            If main.Ribbon.SelectedTab IsNot Nothing Then TabSelected(main.Ribbon, New SWF.TabControlEventArgs(main.Ribbon.SelectedTab, main.Ribbon.SelectedIndex, SWF.TabControlAction.Selected))
        End Sub

        ''' <summary>A ribbon tab being selected calls its handler.</summary>
        Friend Sub TabSelected(sender As Object, e As SWF.TabControlEventArgs)
            If e.TabPage Is Nothing Then Return
            Raise(CStr(e.TabPage.Tag), sender, Function(a) If(a = "Tab", RibbonTabs.FirstOrDefault(Function(t) t.Page Is e.TabPage), Nothing))
        End Sub

        Private Function MakeMenu(x As XElement) As ContextMenu
            Dim m As New ContextMenu With {.Name = x.@name}
            For Each i In x.Elements()
                m.Strip.Items.Add(MakeItem(i, True))
            Next
            Dim opening = CStr(x.@Opening)
            If opening IsNot Nothing Then AddHandler m.Strip.Opening, Sub(s, e) Raise(opening, s, Function(a) If(a = "ContextMenu", m, Nothing))
            Return m
        End Function

        Private Function MakeItem(x As XElement, inMenu As Boolean) As SWF.ToolStripItem
            Dim item As SWF.ToolStripItem
            Dim handler = CStr(x.@Click)
            Select Case x.Name.LocalName
                Case "dropdown"
                    Dim menu = MakeMenu(x)
                    item = New SWF.ToolStripDropDownButton With {.DropDown = menu.Strip}
                Case "menu"
                    Dim mi As New SWF.ToolStripMenuItem
                    For Each i In x.Elements()
                        mi.DropDownItems.Add(MakeItem(i, True))
                    Next
                    Dim opening = CStr(x.@Opening)
                    If opening IsNot Nothing Then AddHandler mi.DropDownOpening, Sub(s, e) Raise(opening, s, Function(a) If(a = "CommandMenu", New ContextCommandMenu(mi), Nothing))
                    item = mi
                Case "color"
                    ' A colour picker offers a few colours; choosing one calls the handler with it.
                    Dim mi As New SWF.ToolStripMenuItem
                    Dim picked = handler
                    For Each c In {Color.Black, Color.Red, Color.Blue, Color.Green, Color.Yellow, Color.White}
                        Dim choice As New SWF.ToolStripMenuItem(c.Name) With {.Name = c.Name, .BackColor = c}
                        AddHandler choice.Click, Sub(s, e) Raise(picked, s, Function(a) If(a = "ColorPicker", New ColorPicker With {.Color = choice.BackColor}, Nothing))
                        mi.DropDownItems.Add(choice)
                    Next
                    item = mi
                    handler = Nothing
                Case Else
                    If inMenu Then
                        item = New SWF.ToolStripMenuItem
                    Else
                        item = New SWF.ToolStripButton With {.CheckOnClick = x.Name.LocalName = "toggle"}
                    End If
            End Select
            item.Name = x.@name
            item.Text = x.@text
            If handler IsNot Nothing Then AddHandler item.Click, Sub(s, e) Raise(handler, s, Function(a) Nothing)
            Return item
        End Function

        ''' <summary>Calls the handler with the argument class it declares, its fields filled by name.</summary>
        Private Sub Raise(handler As String, sender As Object, value As Func(Of String, Object))
            If handler Is Nothing Then Return
            Dim m = Parts.FindMethod(handler)
            If m Is Nothing Then Return
            Dim args = Activator.CreateInstance(m.GetParameters()(0).ParameterType)
            For Each f In args.GetType().GetFields()
                Dim v = If(f.Name = "Sender", sender, value(f.Name))
                If v IsNot Nothing Then f.SetValue(args, v)
            Next
            Parts.Invoke(m, args)
        End Sub

        Friend Function Wrap(item As SWF.ToolStripItem) As ContextItem
            Dim mi = TryCast(item, SWF.ToolStripMenuItem)
            If mi Is Nothing Then Return Nothing
            If mi.DropDownItems.Count > 0 Then Return New ContextCommandMenu(mi)
            Return New ContextCommand(mi)
        End Function
    End Module
End Namespace

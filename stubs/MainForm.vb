' Stand-in for the host program's main window: the application menu, the ribbon tabs, the
' ConfigBar, the table area and the status bar.
Imports SWF = System.Windows.Forms

Namespace Foxtable

    Public Class MainForm
        Inherits SWF.Form
        Public ReadOnly Ribbon As New SWF.TabControl With {.Dock = SWF.DockStyle.Top, .Height = 90}
        Public ReadOnly StatusBar As New SWF.StatusStrip
        Public ReadOnly TableArea As New SWF.TabControl With {.Dock = SWF.DockStyle.Fill}
        Private ReadOnly _idle As New SWF.Timer With {.Interval = 1000}

        Public Sub New()
            Text = "主窗口"
            Size = New Drawing.Size(1100, 760)
            MainMenuStrip = New SWF.MenuStrip
            MainMenuStrip.Items.Add(ApplicationMenu.Menu)
            ConfigBar.Strip.Dock = SWF.DockStyle.Top
            Controls.Add(TableArea)
            Controls.Add(ConfigBar.Strip)
            Controls.Add(Ribbon)
            Controls.Add(MainMenuStrip)
            Controls.Add(StatusBar)
            AddHandler Ribbon.Selected, AddressOf RibbonMenu.Menus.TabSelected
            AddHandler _idle.Tick, Sub() RaiseIdle()
            _idle.Start()
        End Sub

        ''' <summary>The program ends with its main window: the cell being edited is committed and every loaded
        ''' table saves its changed rows, each through DataRow.Save as a save from code does.</summary>
        Protected Overrides Sub OnFormClosing(e As SWF.FormClosingEventArgs)
            MyBase.OnFormClosing(e)
            If e.Cancel Then Return
            For Each t In Tables
                t.Grid.EndEdit()
            Next
            For Each t In DataTables
                t.Save()
            Next
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _idle.Stop()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>The host calls the project's SystemIdle while the program waits for the user.</summary>
        Public Sub RaiseIdle()
            Dim m = Parts.FindMethod("SystemIdle")
            If m IsNot Nothing Then Parts.Invoke(m)
        End Sub

        ''' <summary>Whether the table area shows each table's caption, its page's tab; hidden tabs take no room.</summary>
        Public Property CaptionVisible As Boolean
            Get
                Return TableArea.SizeMode <> SWF.TabSizeMode.Fixed
            End Get
            Set(value As Boolean)
                TableArea.SizeMode = If(value, SWF.TabSizeMode.Normal, SWF.TabSizeMode.Fixed)
                TableArea.Appearance = If(value, SWF.TabAppearance.Normal, SWF.TabAppearance.FlatButtons)
                If Not value Then TableArea.ItemSize = New Drawing.Size(0, 1)
            End Set
        End Property

        ''' <summary>Shows a table's grid in the table area.</summary>
        Friend Sub AddTable(t As Table)
            TableArea.TabPages.Add(New SWF.TabPage(t.Name) With {.Name = t.Name})
            ShowTable(t)
        End Sub

        Friend Sub ShowTable(t As Table)
            If Not TableArea.TabPages.ContainsKey(t.Name) Then Return
            t.Grid.Dock = SWF.DockStyle.Fill
            TableArea.TabPages(t.Name).Controls.Add(t.Grid)
        End Sub
    End Class
End Namespace

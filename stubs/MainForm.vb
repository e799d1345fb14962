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

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _idle.Stop()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>The host calls the project's SystemIdle while the program waits for the user.</summary>
        Public Sub RaiseIdle()
            Dim m = Parts.FindMethod("SystemIdle")
            If m IsNot Nothing Then Parts.Invoke(m)
        End Sub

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

' Stand-ins for the ComponentOne controls the parts name: each is the nearest WinForms control
' with the few members the code calls.
Namespace C1.Win.C1FlexGrid

    ''' <summary>The grid of a Foxtable.Table.</summary>
    Public Class C1FlexGrid
        Inherits System.Windows.Forms.DataGridView
        Public Table As Foxtable.Table
        Public ReadOnly Styles As New CellStyleCollection(Me)
        ''' <summary>Shows the totals of the table's subtotal groups below its rows.</summary>
        Public ReadOnly Footer As New System.Windows.Forms.Label With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 0}

        Public Sub New()
            Controls.Add(Footer)
        End Sub

        ''' <summary>Mono's DataGridView docks no child control: the footer is put at the bottom here, above the scroll bar.</summary>
        Protected Overrides Sub OnLayout(e As System.Windows.Forms.LayoutEventArgs)
            MyBase.OnLayout(e)
            If Footer Is Nothing Then Return ' DataGridView's constructor lays out before the footer exists
            Dim bar = If(HorizontalScrollBar.Visible, HorizontalScrollBar.Height, 0)
            Footer.SetBounds(0, ClientSize.Height - Footer.Height - bar, ClientSize.Width, Footer.Height)
        End Sub
    End Class

    Public Class CellStyleCollection
        Public ReadOnly EmptyArea As CellStyle

        Public Sub New(grid As C1FlexGrid)
            EmptyArea = New CellStyle(grid)
        End Sub
    End Class

    ''' <summary>The style of the grid's area below its rows.</summary>
    Public Class CellStyle
        Private ReadOnly _grid As C1FlexGrid

        Public Sub New(grid As C1FlexGrid)
            _grid = grid
        End Sub

        Public Property BackColor As System.Drawing.Color
            Get
                Return _grid.BackgroundColor
            End Get
            Set(value As System.Drawing.Color)
                _grid.BackgroundColor = If(value = System.Drawing.Color.Transparent, System.Drawing.SystemColors.Control, value)
            End Set
        End Property
    End Class
End Namespace

Namespace C1.Win.C1Command

    Public Class C1DockingTab
        Inherits System.Windows.Forms.TabControl
        Public BorderStyle As System.Windows.Forms.BorderStyle
    End Class
End Namespace

Namespace C1.Win.C1Ribbon

    ''' <summary>A button of the main window's status bar.</summary>
    Public Class RibbonButton
        Inherits System.Windows.Forms.ToolStripButton

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            MyBase.New(text)
        End Sub
    End Class
End Namespace

' Stand-in for the host program's tables as the user sees them: a Table is a filtered, sorted
' view on a DataTable, shown in a grid, with a current row.
Imports System.Data

Namespace Foxtable

    Public Class Table
        Public Name As String
        Private _dataTable As DataTable
        Private _view As DataView
        Private _position As Integer = -1
        Private _grid As C1.Win.C1FlexGrid.C1FlexGrid
        Public AllowEdit As Boolean = True
        Public ExtendLastCol As Boolean
        Public AllowResizeRow As Boolean = True
        Public GroupAboveData As Boolean
        Public TreeVisible As Boolean
        Public SpillNode As Boolean
        Public FocusRect As Boolean
        Public ReadOnly SubtotalGroups As New List(Of SubtotalGroup)
        Public ReadOnly PrintInfo As New PrintInfo
        Friend ReadOnly ColumnSettings As New Dictionary(Of String, Col)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>The table whose grid the user worked in last.</summary>
        Friend Shared LastUsed As Table

        Public Sub New(name As String, table As DataTable)
            Me.Name = name
            DataSource = table
        End Sub

        Public Property DataSource As DataTable
            Get
                Return _dataTable
            End Get
            Set(value As DataTable)
                _dataTable = value
                _view = New DataView(value.BaseTable)
                If _grid IsNot Nothing Then _grid.DataSource = _view
                Refresh()
            End Set
        End Property

        Public ReadOnly Property DataTable As DataTable
            Get
                Return _dataTable
            End Get
        End Property

        Private _filter As String = ""

        ''' <summary>Rows added and not yet saved stay in sight whatever the filter.</summary>
        Public Property Filter As String
            Get
                Return _filter
            End Get
            Set(value As String)
                _filter = If(value, "")
                Dim keyed = _dataTable.BaseTable.Columns.Contains("_Identify")
                Dim column = _selectedColumn
                _view.RowFilter = If(_filter = "" OrElse Not keyed, _filter, "(" & _filter & ") Or _Identify Is Null")
                KeepColumn(column)
                Refresh()
            End Set
        End Property

        Public Property Sort As String
            Get
                Return _view.Sort
            End Get
            Set(value As String)
                Dim column = _selectedColumn
                _view.Sort = value
                KeepColumn(column)
            End Set
        End Property

        ''' <summary>Keeps the position inside the rows after rows come or go.</summary>
        Friend Sub Refresh()
            If _position >= _view.Count Then Position = _view.Count - 1
            If _position < 0 AndAlso _view.Count > 0 Then Position = 0
        End Sub

        ''' <summary>Moving the current row raises the table's CurrentChanged.</summary>
        Public Property Position As Integer
            Get
                Return _position
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= _view.Count Then Return
                Dim changed = value <> _position
                _position = value
                If _grid IsNot Nothing AndAlso value >= 0 AndAlso _grid.RowCount > value AndAlso _grid.ColumnCount > 0 AndAlso (_grid.CurrentCell Is Nothing OrElse _grid.CurrentCell.RowIndex <> value) Then
                    Dim col = _grid.Columns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(c) c.Visible)
                    If col IsNot Nothing Then _grid.CurrentCell = _grid(col.Index, value)
                End If
                If Not changed Then Return
                Forms.RefreshBound()
                _dataTable.Raise("CurrentChanged", New TableEventArgs With {.Table = Me})
            End Set
        End Property

        Public ReadOnly Property Current As Row
            Get
                If _position < 0 OrElse _position >= _view.Count Then Return Nothing
                Return New Row(Me, _view(_position).Row, _position)
            End Get
        End Property

        Public ReadOnly Property Rows As RowCollection
            Get
                Return New RowCollection(Me)
            End Get
        End Property

        Friend Function RowAt(index As Integer) As Row
            Return New Row(Me, _view(index).Row, index)
        End Function

        Friend ReadOnly Property Count As Integer
            Get
                Return _view.Count
            End Get
        End Property

        Public ReadOnly Property Cols As ColCollection
            Get
                Return New ColCollection(Me)
            End Get
        End Property

        Public Function AddNew() As Row
            _dataTable.AddNew()
            Position = _view.Count - 1
            Return Current
        End Function

        ''' <summary>The row's place in this table, or -1.</summary>
        Public Function FindRow(row As DataRow) As Integer
            If row Is Nothing Then Return -1
            For i = 0 To _view.Count - 1
                If _view(i).Row Is row.BaseRow Then Return i
            Next
            Return -1
        End Function

        Public Sub StopRedraw()
            If _grid IsNot Nothing Then _grid.SuspendLayout()
        End Sub

        Public Sub ResumeRedraw()
            If _grid IsNot Nothing Then _grid.ResumeLayout()
        End Sub

        ''' <summary>The columns SetColVisibleWidth named, in its order.</summary>
        Private _order As New List(Of String)

        ''' <summary>Shows the named columns in the given order at the given widths ("name|width|name|width") and hides the others.</summary>
        Public Sub SetColVisibleWidth(spec As String)
            Dim parts = spec.Split("|"c)
            Dim widths As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            _order.Clear()
            For i = 0 To parts.Length - 2 Step 2
                widths(parts(i)) = CInt(Val(parts(i + 1)))
                _order.Add(parts(i))
            Next
            For Each c As DataColumn In _dataTable.BaseTable.Columns
                Dim col = Cols(c.ColumnName)
                col.Visible = widths.ContainsKey(c.ColumnName)
                If col.Visible Then col.Width = widths(c.ColumnName)
            Next
            ShowColumns()
        End Sub

        Public ReadOnly Property Grid As C1.Win.C1FlexGrid.C1FlexGrid
            Get
                If _grid Is Nothing Then
                    _grid = New C1.Win.C1FlexGrid.C1FlexGrid With {.DataSource = _view, .Table = Me, .AllowUserToAddRows = False}
                    AddHandler _grid.DataBindingComplete, Sub() ShowColumns()
                    AddHandler _grid.CurrentCellChanged, Sub()
                                                             If _grid.CurrentCell Is Nothing Then Return
                                                             Dim c = _grid.Columns(_grid.CurrentCell.ColumnIndex).DataPropertyName
                                                             If Not c.StartsWith("_") Then _selectedColumn = c
                                                             Position = _grid.CurrentCell.RowIndex
                                                         End Sub
                    AddHandler _grid.CellBeginEdit, Sub(s, e)
                                                        ' The table, a read-only column or a locked row refuses the edit; else PrepareEdit may.
                                                        Dim row = RowAt(e.RowIndex)
                                                        Dim column = _grid.Columns(e.ColumnIndex).DataPropertyName
                                                        Dim a As New RowColEventArgs With {.Table = Me, .Cancel = Not AllowEdit OrElse Not Cols(column).AllowEdit OrElse row.Locked}
                                                        If Not a.Cancel Then _dataTable.Raise("PrepareEdit", a)
                                                        e.Cancel = a.Cancel
                                                        If Not e.Cancel Then _editing = Tuple.Create(row.DataRow, column, row(column))
                                                    End Sub
                    AddHandler _grid.CellEndEdit, Sub() CommitCell()
                    AddHandler _grid.CellFormatting, Sub(s, e) e.CellStyle.Format = CStr(_dataTable.BaseTable.Columns(_grid.Columns(e.ColumnIndex).DataPropertyName).ExtendedProperties("Format"))
                    AddHandler _grid.Enter, Sub() LastUsed = Me
                    AddHandler _grid.CellClick, Sub()
                                                    LastUsed = Me
                                                    _dataTable.Raise("Click", New RowColEventArgs With {.Table = Me})
                                                End Sub
                    AddHandler _grid.CellDoubleClick, Sub() _dataTable.Raise("DoubleClick", New RowColEventArgs With {.Table = Me})
                    AddHandler _grid.KeyUp, Sub(s, e) _dataTable.Raise("KeyUp", New KeyEventArgs With {.Table = Me, .KeyCode = e.KeyCode})
                    AddHandler _grid.MouseUp, Sub(s, e) If e.Button = MouseButtons.Right Then ShowContextMenu(e.Location)
                End If
                Return _grid
            End Get
        End Property

        ''' <summary>The row, column and value of the cell being edited in the grid.</summary>
        Private _editing As Tuple(Of DataRow, String, Object)

        ''' <summary>A value typed in the grid is set again through its row, as code sets one, so that the table's
        ''' DataColChanging and DataColChanged are raised.</summary>
        Private Sub CommitCell()
            Dim edit = _editing
            _editing = Nothing
            If edit Is Nothing Then Return
            edit.Item1.BaseRow.EndEdit()
            Dim value = edit.Item1(edit.Item2)
            If Equals(value, edit.Item3) Then Return
            edit.Item1.BaseRow(edit.Item2) = If(edit.Item3, DBNull.Value)
            edit.Item1(edit.Item2) = value
        End Sub

        ''' <summary>The project's and the table's BeforeShowContextMenu come first; either may cancel the grid's menu.</summary>
        Private Sub ShowContextMenu(at As Drawing.Point)
            Dim e As New BeforeShowContextMenuEventArgs
            If Project.EventModule IsNot Nothing AndAlso Project.EventModule.GetMethod("BeforeShowContextMenu") IsNot Nothing Then Parts.Invoke(Project.EventModule.GetMethod("BeforeShowContextMenu"), e)
            If Not e.Cancel Then _dataTable.Raise("BeforeShowContextMenu", e)
            If Not e.Cancel AndAlso ContextMenus("表格编辑菜单") IsNot Nothing Then ContextMenus("表格编辑菜单").Show(_grid, at.X, at.Y)
        End Sub

        ''' <summary>Shows the grid's columns as set: system columns hidden, the others at their visibility and width,
        ''' those SetColVisibleWidth named first and in its order.</summary>
        Private Sub ShowColumns()
            If _grid Is Nothing Then Return
            For Each c As DataGridViewColumn In _grid.Columns
                c.Visible = Not c.DataPropertyName.StartsWith("_")
                If c.Visible AndAlso ColumnSettings.ContainsKey(c.DataPropertyName) Then
                    c.Visible = ColumnSettings(c.DataPropertyName).Visible
                    c.Width = ColumnSettings(c.DataPropertyName).Width
                End If
            Next
            ' Mono orders columns of the same DisplayIndex by Index: the columns are put in order, then shown so.
            ' Hidden columns go last, as Mono counts their widths when it scrolls to a column after them.
            Dim columns = _grid.Columns.Cast(Of DataGridViewColumn).ToList()
            Dim wanted = _order.Select(Function(name) columns.FirstOrDefault(Function(c) c.DataPropertyName = name)).Where(Function(c) c IsNot Nothing).ToList()
            wanted.AddRange(columns.Except(wanted).OrderBy(Function(c) Not c.Visible))
            For place = 0 To wanted.Count - 1
                If wanted(place).Index <> place Then
                    _grid.Columns.Remove(wanted(place))
                    _grid.Columns.Insert(place, wanted(place))
                End If
            Next
            For Each c As DataGridViewColumn In _grid.Columns
                c.DisplayIndex = c.Index
            Next
        End Sub

        ''' <summary>The selected column of the grid, or -1.</summary>
        Private _selectedColumn As String

        ''' <summary>The selected column stays selected when the rows are sorted or filtered.</summary>
        Private Sub KeepColumn(column As String)
            _selectedColumn = column
            If _grid Is Nothing OrElse _grid.CurrentCell Is Nothing OrElse column Is Nothing Then Return
            Dim c = _grid.Columns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(x) x.DataPropertyName = column)
            If c IsNot Nothing Then _grid.CurrentCell = _grid(c.Index, _grid.CurrentCell.RowIndex)
        End Sub

        Public ReadOnly Property ColSel As Integer
            Get
                Dim column = _selectedColumn
                If _grid IsNot Nothing AndAlso _grid.CurrentCell IsNot Nothing Then column = _grid.Columns(_grid.CurrentCell.ColumnIndex).DataPropertyName
                Return Cols.Select(Function(c) c.Name).ToList().IndexOf(column)
            End Get
        End Property

        ''' <summary>The text of the selected cell.</summary>
        Public ReadOnly Property Text As String
            Get
                If Current Is Nothing OrElse ColSel < 0 Then Return ""
                Return CStr(If(Current(ColSel), "")) & ""
            End Get
        End Property

        ''' <summary>
        ''' Only the current row moves, to row1; col1, row2 and col2 are ignored here, while the
        ''' host selects the whole cell range they give.
        ''' </summary>
        Public Sub [Select](row1 As Integer, col1 As Integer, Optional row2 As Integer = -1, Optional col2 As Integer = -1)
            Position = row1
        End Sub

        Public Function Focus() As Boolean
            Return _grid IsNot Nothing AndAlso _grid.Focus()
        End Function

        Public Sub StartEditing()
            If _grid IsNot Nothing AndAlso AllowEdit Then _grid.BeginEdit(True)
        End Sub

        Public Sub SaveExcel(fileName As String, sheetName As String, Optional flags As SaveExcelFlags = Nothing)
            TableExport.SaveExcel(Me, fileName, sheetName, flags)
        End Sub

        Public Sub SavePDF(fileName As String)
            TableExport.SavePDF(Me, fileName)
        End Sub

        ''' <summary>Shows below the rows each group's total of its TotalOn column.</summary>
        Public Sub Subtotal()
            Dim totals As New List(Of String)
            ' Only Sum groups are totalled here, each over every row in view, into one footer
            ' line. GroupOn is never read, so no subtotal row appears under each group as in the
            ' host's grouped subtotals.
            For Each g In SubtotalGroups
                If g.Aggregate = AggregateEnum.Sum AndAlso _dataTable.BaseTable.Columns.Contains(g.TotalOn) Then
                    ' A sum over no rows is 0.
                    Dim sum = _dataTable.BaseTable.Compute("Sum([" & g.TotalOn & "])", _view.RowFilter)
                    totals.Add(g.Caption & " " & g.TotalOn & ": " & CStr(If(IsDBNull(sum), 0, sum)))
                End If
            Next
            Grid.Footer.Text = String.Join("  ", totals)
            Grid.Footer.Height = If(totals.Count > 0, 20, 0)
        End Sub
    End Class

    Public Class RowCollection
        Implements IEnumerable(Of Row)
        Private ReadOnly _table As Table

        Public Sub New(table As Table)
            _table = table
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return _table.RowAt(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _table.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            Return Enumerable.Range(0, _table.Count).Select(Function(i) _table.RowAt(i)).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Row
        Public ReadOnly Table As Table
        Public ReadOnly DataRow As DataRow
        Public ReadOnly Index As Integer

        Public Sub New(table As Table, row As System.Data.DataRow, index As Integer)
            Me.Table = table
            DataRow = table.DataTable.Wrap(row)
            Me.Index = index
        End Sub

        Default Public Property Item(column As Object) As Object
            Get
                Return DataRow(ColumnName(column))
            End Get
            Set(value As Object)
                DataRow(ColumnName(column)) = value
            End Set
        End Property

        Private Function ColumnName(column As Object) As String
            If TypeOf column Is String Then Return column
            Return Table.Cols(CInt(column)).Name
        End Function

        Public Function IsNull(column As Object) As Boolean
            Return DataRow.IsNull(ColumnName(column))
        End Function

        ''' <summary>Locked with the 锁定行 command: the row refuses edits, deletion, cutting and pasting.</summary>
        Friend ReadOnly Property Locked As Boolean
            Get
                Return DataRow.BaseRow.Table.Columns.Contains("_Locked") AndAlso Equals(DataRow("_Locked"), True)
            End Get
        End Property

        Public Sub Save()
            DataRow.Save()
        End Sub

        Public Sub Delete()
            DataRow.Delete()
        End Sub

        ''' <summary>Adds a copy of this row, which becomes the current row.</summary>
        Public Function Clone() As Row
            Dim copy = Table.AddNew()
            For Each c As DataColumn In DataRow.BaseRow.Table.Columns
                If c.ColumnName <> "_Identify" AndAlso c.ColumnName <> "_SortKey" Then copy.DataRow.BaseRow(c) = DataRow.BaseRow(c)
            Next
            Return copy
        End Function
    End Class

    Public Class ColCollection
        Implements IEnumerable(Of Col)
        Private ReadOnly _table As Table

        Public Sub New(table As Table)
            _table = table
        End Sub

        Private Function Names() As List(Of String)
            Return _table.DataTable.BaseTable.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).Where(Function(n) Not n.StartsWith("_")).ToList()
        End Function

        Default Public ReadOnly Property Item(column As Object) As Col
            Get
                Dim name = If(TypeOf column Is String, CStr(column), Names()(CInt(column)))
                If Not _table.ColumnSettings.ContainsKey(name) Then _table.ColumnSettings(name) = New Col(_table, name)
                Return _table.ColumnSettings(name)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Names().Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Col) Implements IEnumerable(Of Col).GetEnumerator
            Return Names().Select(Function(n) Item(n)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Col
        Public ReadOnly Table As Table
        Public ReadOnly Name As String
        Public Visible As Boolean = True
        Public Width As Integer = 80
        Public AllowEdit As Boolean = True
        Public ComboList As String
        Public ImageMap As ImageMap

        Public Sub New(table As Table, name As String)
            Me.Table = table
            Me.Name = name
        End Sub

        Public ReadOnly Property DataCol As DataCol
            Get
                Return Table.DataTable.DataCols(Name)
            End Get
        End Property

        Public ReadOnly Property IsNumeric As Boolean
            Get
                Return DataCol.IsNumeric
            End Get
        End Property

        Public ReadOnly Property IsDate As Boolean
            Get
                Return DataCol.IsDate
            End Get
        End Property

        Public ReadOnly Property IsString As Boolean
            Get
                Return DataCol.IsString
            End Get
        End Property

        Public ReadOnly Property IsBoolean As Boolean
            Get
                Return DataCol.IsBoolean
            End Get
        End Property
    End Class

    ''' <summary>The tables shown: one for each loaded data table, and those of the forms' table controls.</summary>
    Public Class TableCollection
        Implements IEnumerable(Of Table)
        Friend ReadOnly All As New List(Of Table)

        Default Public ReadOnly Property Item(name As String) As Table
            Get
                Return All.FirstOrDefault(Function(t) String.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Friend Sub Refresh(table As DataTable)
            For Each t In All
                If t.DataTable Is table Then t.Refresh()
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Table) Implements IEnumerable(Of Table).GetEnumerator
            Return All.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Enum AggregateEnum
        Sum
        Count
        Average
        Max
        Min
    End Enum

    Public Class SubtotalGroup
        Public Aggregate As AggregateEnum
        Public GroupOn As String
        Public TotalOn As String
        Public Caption As String
    End Class

    ''' <summary>Maps a cell's value to an image file shown in its place.</summary>
    Public Class ImageMap
        Public ReadOnly Images As New Dictionary(Of String, String)

        Public Sub Add(value As String, imageFile As String)
            Images(value) = imageFile
        End Sub
    End Class

    Public Class PrintInfo
        Public Title As String
        Public SubTitle As String
        Public PageFooter As String
        Public PageFooterLine As Boolean
        Public LandScape As Boolean
        Public PaperKind As System.Drawing.Printing.PaperKind
        Public FitIntoPage As Boolean
    End Class

    Public Class SaveExcelFlags
        Public RowNumber As Boolean
        Public CellStyle As Boolean
        Public VisibleOnly As Boolean
    End Class
End Namespace

' Stand-in for the host program's data layer: tables held in memory (System.Data underneath),
' read from and written to the project's SQLite database through Mono.Data.Sqlite.
Imports System.Data
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Foxtable

    Public Enum DataRowState
        Detached = 1
        Unchanged = 2
        Added = 4
        Deleted = 8
        Modified = 16
    End Enum

    Public Class DataTable
        Public Name As String
        Public BaseTable As System.Data.DataTable
        Public ConnectionName As String = ""
        Public LoadFilter As String = ""
        ''' <summary>"Inner" for the project's own tables, "Outer" for those of a data source.</summary>
        Public Type As String = "Inner"
        ''' <summary>False for a table held only in memory, such as a query's result.</summary>
        Public Stored As Boolean = True
        ''' <summary>The part whose module handles this table's events, or Nothing.</summary>
        Public EventModule As System.Type
        Private ReadOnly _styles As New Dictionary(Of String, SysStyle)

        Public Sub New(name As String, baseTable As System.Data.DataTable)
            Me.Name = name
            Me.BaseTable = baseTable
        End Sub

        ''' <summary>Calls the table's event handler of that name in its part, if the part has one.</summary>
        Friend Sub Raise(eventName As String, e As Object)
            If EventModule Is Nothing Then Return
            Dim m = EventModule.GetMethod(eventName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            If m Is Nothing Then Return
            Try
                m.Invoke(Nothing, New Object() {e})
            Catch ex As Reflection.TargetInvocationException
                Throw ex.InnerException
            End Try
        End Sub

        Public Sub Load(Optional reset As Boolean = True, Optional callback As Object = Nothing)
            If Not Stored Then Return
            Dim sql = "SELECT * FROM " & Quote(Name)
            If LoadFilter > "" Then sql &= " WHERE " & LoadFilter
            ' Rows come in their _SortKey order, a row without one by its _Identify.
            If BaseTable.Columns.Contains("_SortKey") Then sql &= " ORDER BY COALESCE(_SortKey, _Identify), _Identify"
            Dim loaded = Connections.Query(ConnectionName, sql, Nothing)
            BaseTable.Rows.Clear()
            For Each r As System.Data.DataRow In loaded.Rows
                BaseTable.ImportRow(r)
            Next
            BaseTable.AcceptChanges()
            Tables.Refresh(Me)
        End Sub

        Public Sub Save()
            For Each r As System.Data.DataRow In BaseTable.Rows.Cast(Of System.Data.DataRow).ToList()
                If r.RowState <> System.Data.DataRowState.Unchanged Then Wrap(r).Save()
            Next
        End Sub

        Public Sub RejectChanges()
            BaseTable.RejectChanges()
            Tables.Refresh(Me)
        End Sub

        Public ReadOnly Property HasChanges As Boolean
            Get
                Return BaseTable.GetChanges() IsNot Nothing
            End Get
        End Property

        Friend Function Wrap(r As System.Data.DataRow) As DataRow
            If r Is Nothing Then Return Nothing
            Return New DataRow(Me, r)
        End Function

        Public Function Find(filter As String, Optional sort As String = "", Optional index As Integer = 0) As DataRow
            Dim found = BaseTable.Select(filter, sort)
            If index < 0 OrElse index >= found.Length Then Return Nothing
            Return Wrap(found(index))
        End Function

        Public Function [Select](filter As String, Optional sort As String = "") As List(Of DataRow)
            Return BaseTable.Select(filter, sort).Select(Function(r) Wrap(r)).ToList()
        End Function

        Public Function Compute(expression As String, Optional filter As String = "") As Object
            Return BaseTable.Compute(expression, filter)
        End Function

        Public Sub DeleteFor(filter As String)
            For Each r In [Select](filter)
                r.Delete()
            Next
        End Sub

        Public Function AddNew(Optional count As Integer = 1) As DataRow
            Dim r As System.Data.DataRow = Nothing
            For i = 1 To count
                r = BaseTable.NewRow()
                BaseTable.Rows.Add(r)
            Next
            Tables.Refresh(Me)
            Return Wrap(r)
        End Function

        Public ReadOnly Property DataRows As DataRowCollection
            Get
                Return New DataRowCollection(Me)
            End Get
        End Property

        Public ReadOnly Property DataCols As DataColCollection
            Get
                Return New DataColCollection(Me)
            End Get
        End Property

        Public Function GetComboListString(column As String, Optional filter As String = "", Optional sort As String = "") As String
            Dim values As New List(Of String)
            For Each r In BaseTable.Select(filter, sort)
                Dim v = r(column).ToString()
                If v > "" AndAlso Not values.Contains(v) Then values.Add(v)
            Next
            Return String.Join("|", values)
        End Function

        Public Function SQLGetValues(column As String, Optional filter As String = "", Optional sort As String = "") As List(Of String)
            Dim sql = "SELECT " & Quote(column) & " FROM " & Quote(Name)
            If filter > "" Then sql &= " WHERE " & filter
            If sort > "" Then sql &= " ORDER BY " & sort
            Dim values As New List(Of String)
            For Each r As System.Data.DataRow In Connections.Query(ConnectionName, sql, Nothing).Rows
                Dim v = r(0).ToString()
                If v > "" AndAlso Not values.Contains(v) Then values.Add(v)
            Next
            Return values
        End Function

        Public Function SQLGetComboListString(column As String, Optional filter As String = "", Optional sort As String = "") As String
            Return String.Join("|", SQLGetValues(column, filter, sort))
        End Function

        ''' <summary>Sets a column in the database for every row the condition selects; the loaded rows are left alone.</summary>
        Public Sub SQLReplaceFor(column As String, value As Object, filter As String, Optional refresh As Boolean = False)
            Dim sql = "UPDATE " & Quote(Name) & " SET " & Quote(column) & " = @v"
            If filter > "" Then sql &= " WHERE " & filter
            Connections.Execute(ConnectionName, sql, New Dictionary(Of String, Object) From {{"@v", value}})
        End Sub

        Public Sub ChangeConnection(connectionName As String)
            Me.ConnectionName = connectionName
        End Sub

        Public ReadOnly Property SysStyles(styleName As String) As SysStyle
            Get
                If Not _styles.ContainsKey(styleName) Then _styles(styleName) = New SysStyle
                Return _styles(styleName)
            End Get
        End Property

        ''' <summary>
        ''' BuildHeader does nothing in this stub, unlike Foxtable, where it builds the grid's
        ''' multi-level column header from the column captions.
        ''' </summary>
        Public Sub BuildHeader()
        End Sub

        Friend Shared Function Quote(name As String) As String
            Return """" & name.Trim("["c, "]"c, "{"c, "}"c).Replace("""", """""") & """"
        End Function
    End Class

    Public Class SysStyle
        Public BackColor As System.Drawing.Color
    End Class

    Public Class DataRowCollection
        Implements IEnumerable(Of DataRow)
        Private ReadOnly _table As DataTable

        Public Sub New(table As DataTable)
            _table = table
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As DataRow
            Get
                Return _table.Wrap(Live()(index))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Live().Count
            End Get
        End Property

        Private Function Live() As List(Of System.Data.DataRow)
            Return _table.BaseTable.Rows.Cast(Of System.Data.DataRow).Where(Function(r) r.RowState <> System.Data.DataRowState.Deleted).ToList()
        End Function

        ''' <summary>Removes every row; with deleteInDatabase they are deleted from the database as well.</summary>
        Public Sub Clear(Optional deleteInDatabase As Boolean = False)
            If deleteInDatabase Then
                _table.DeleteFor("")
                _table.Save()
            End If
            _table.BaseTable.Rows.Clear()
            _table.BaseTable.AcceptChanges()
            Tables.Refresh(_table)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DataRow) Implements IEnumerable(Of DataRow).GetEnumerator
            Return Live().Select(Function(r) _table.Wrap(r)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class DataColCollection
        Implements IEnumerable(Of DataCol)
        Private ReadOnly _table As DataTable

        Public Sub New(table As DataTable)
            _table = table
        End Sub

        Default Public ReadOnly Property Item(name As String) As DataCol
            Get
                Return New DataCol(_table, _table.BaseTable.Columns(name))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of DataCol) Implements IEnumerable(Of DataCol).GetEnumerator
            Return _table.BaseTable.Columns.Cast(Of DataColumn).Where(Function(c) Not c.ColumnName.StartsWith("_")).Select(Function(c) New DataCol(_table, c)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Enum DateTimeFormatEnum
        DateOnly
        DateTime
    End Enum

    Public Class DataCol
        Public ReadOnly DataTable As DataTable
        Public ReadOnly BaseColumn As DataColumn

        Public Sub New(table As DataTable, column As DataColumn)
            DataTable = table
            BaseColumn = column
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return BaseColumn.ColumnName
            End Get
        End Property

        Public Property Caption As String
            Get
                Return BaseColumn.Caption
            End Get
            Set(value As String)
                BaseColumn.Caption = value
            End Set
        End Property

        Public ReadOnly Property DataType As System.Type
            Get
                Return BaseColumn.DataType
            End Get
        End Property

        Public ReadOnly Property IsNumeric As Boolean
            Get
                Return {GetType(Integer), GetType(Long), GetType(Double), GetType(Decimal), GetType(Single), GetType(Short), GetType(Byte)}.Contains(DataType)
            End Get
        End Property

        Public ReadOnly Property IsDate As Boolean
            Get
                Return DataType Is GetType(Date)
            End Get
        End Property

        Public ReadOnly Property IsString As Boolean
            Get
                Return DataType Is GetType(String)
            End Get
        End Property

        Public ReadOnly Property IsBoolean As Boolean
            Get
                Return DataType Is GetType(Boolean)
            End Get
        End Property

        ''' <summary>A date column shows the time as well when its format names hours.</summary>
        Public ReadOnly Property DateTimeFormat As DateTimeFormatEnum
            Get
                Dim f = CStr(BaseColumn.ExtendedProperties("Format"))
                Return If(f IsNot Nothing AndAlso f.Contains("H"), DateTimeFormatEnum.DateTime, DateTimeFormatEnum.DateOnly)
            End Get
        End Property

        Public Sub SetFormat(format As String)
            BaseColumn.ExtendedProperties("Format") = format
        End Sub
    End Class

    Public Class DataRow
        Public ReadOnly DataTable As DataTable
        Public ReadOnly BaseRow As System.Data.DataRow

        Public Sub New(table As DataTable, row As System.Data.DataRow)
            DataTable = table
            BaseRow = row
        End Sub

        ''' <summary>Setting a value raises the table's DataColChanging before and DataColChanged after.</summary>
        Default Public Property Item(column As String) As Object
            Get
                Dim v = If(BaseRow.RowState = System.Data.DataRowState.Deleted, BaseRow(column, DataRowVersion.Original), BaseRow(column))
                Return If(v Is DBNull.Value, Nothing, v)
            End Get
            Set(value As Object)
                Dim oldValue = Item(column)
                Dim e As New DataColEventArgs With {.DataTable = DataTable, .DataRow = Me, .DataCol = DataTable.DataCols(column), .OldValue = oldValue, .NewValue = value}
                DataTable.Raise("DataColChanging", e)
                If e.Cancel Then Return
                BaseRow(column) = If(value Is Nothing OrElse (TypeOf value Is String AndAlso value = "" AndAlso BaseRow.Table.Columns(column).DataType IsNot GetType(String)), DBNull.Value, value)
                If Equals(oldValue, Item(column)) Then Return
                DataTable.Raise("DataColChanged", e)
            End Set
        End Property

        Public ReadOnly Property RowState As DataRowState
            Get
                Return CType(BaseRow.RowState, DataRowState)
            End Get
        End Property

        Public Function IsNull(column As String) As Boolean
            Return BaseRow.IsNull(column)
        End Function

        ''' <summary>Writes the row to the database, raising BeforeSaveDataRow first.</summary>
        Public Sub Save()
            Dim state = BaseRow.RowState
            If state = System.Data.DataRowState.Unchanged OrElse state = System.Data.DataRowState.Detached Then Return
            DataTable.Raise("BeforeSaveDataRow", New DataRowEventArgs With {.DataTable = DataTable, .DataRow = Me})
            If Not DataTable.Stored Then
                BaseRow.AcceptChanges()
                Return
            End If
            Dim t = DataTable.Quote(DataTable.Name)
            Dim cols = BaseRow.Table.Columns.Cast(Of DataColumn).Where(Function(c) c.ColumnName <> "_Identify").ToList()
            ' A modified row writes only the columns that changed, so that what SQL wrote meanwhile stays.
            If state = System.Data.DataRowState.Modified Then cols = cols.Where(Function(c) Not Equals(BaseRow(c, DataRowVersion.Original), BaseRow(c))).ToList()
            Dim args As New Dictionary(Of String, Object)
            For i = 0 To cols.Count - 1
                If state <> System.Data.DataRowState.Deleted Then args("@p" & i) = BaseRow(cols(i))
            Next
            Select Case state
                Case System.Data.DataRowState.Added
                    Dim sql = "INSERT INTO " & t & " (" & String.Join(",", cols.Select(Function(c) DataTable.Quote(c.ColumnName))) & ") VALUES (" & String.Join(",", args.Keys) & ")"
                    Dim id = Connections.Execute(DataTable.ConnectionName, sql, args)
                    If BaseRow.Table.Columns.Contains("_Identify") Then BaseRow("_Identify") = id
                    If BaseRow.Table.Columns.Contains("_SortKey") AndAlso BaseRow.IsNull("_SortKey") Then
                        BaseRow("_SortKey") = id
                        Connections.Execute(DataTable.ConnectionName, "UPDATE " & t & " SET ""_SortKey"" = _Identify WHERE _Identify = " & id, Nothing)
                    End If
                Case System.Data.DataRowState.Modified
                    args("@id") = BaseRow("_Identify")
                    If cols.Count > 0 Then Connections.Execute(DataTable.ConnectionName, "UPDATE " & t & " SET " & String.Join(",", cols.Select(Function(c, i) DataTable.Quote(c.ColumnName) & " = @p" & i)) & " WHERE _Identify = @id", args)
                Case System.Data.DataRowState.Deleted
                    args("@id") = BaseRow("_Identify", DataRowVersion.Original)
                    Connections.Execute(DataTable.ConnectionName, "DELETE FROM " & t & " WHERE _Identify = @id", args)
            End Select
            BaseRow.AcceptChanges()
        End Sub

        ''' <summary>Marks the row deleted, raising DataRowDeleting first; Save removes it from the database.</summary>
        Public Sub Delete()
            If BaseRow.RowState = System.Data.DataRowState.Deleted OrElse BaseRow.RowState = System.Data.DataRowState.Detached Then Return
            DataTable.Raise("DataRowDeleting", New DataRowEventArgs With {.DataTable = DataTable, .DataRow = Me})
            BaseRow.Delete()
            Tables.Refresh(DataTable)
        End Sub

        ''' <summary>Writes a binary column of this row from the database into a file, an empty file when the column is empty; False then.</summary>
        Public Function SQLLoadFile(column As String, fileName As String) As Boolean
            Dim found = Connections.Query(DataTable.ConnectionName, "SELECT " & DataTable.Quote(column) & " FROM " & DataTable.Quote(DataTable.Name) & " WHERE _Identify = @id", New Dictionary(Of String, Object) From {{"@id", BaseRow("_Identify")}})
            Dim bytes = If(found.Rows.Count = 0, Nothing, TryCast(found.Rows(0)(0), Byte()))
            IO.File.WriteAllBytes(fileName, If(bytes, New Byte() {}))
            Return bytes IsNot Nothing AndAlso bytes.Length > 0
        End Function

        ''' <summary>Stores a file into a binary column of this row in the database.</summary>
        Public Function SQLInsertFile(column As String, fileName As String) As Boolean
            Connections.Execute(DataTable.ConnectionName, "UPDATE " & DataTable.Quote(DataTable.Name) & " SET " & DataTable.Quote(column) & " = @v WHERE _Identify = @id", New Dictionary(Of String, Object) From {{"@v", IO.File.ReadAllBytes(fileName)}, {"@id", BaseRow("_Identify")}})
            Return True
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, DataRow)
            Return other IsNot Nothing AndAlso other.BaseRow Is BaseRow
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return BaseRow.GetHashCode()
        End Function
    End Class

    ''' <summary>Runs the code's SQL on the connection: {name} becomes a quoted table name.</summary>
    Public Class SQLCommand
        Public ConnectionName As String = ""
        Public CommandText As String

        Public Function ExecuteReader(Optional keepKey As Boolean = False) As DataTable
            Dim sql = Regex.Replace(CommandText, "\{([^}]+)\}", Function(m) DataTable.Quote(m.Groups(1).Value))
            Return New DataTable("", Connections.Query(ConnectionName, sql, Nothing)) With {.Stored = False}
        End Function
    End Class

    ''' <summary>The data sources: "" is the project's own database, an Access string names a file opened as SQLite.</summary>
    Public Class ConnectionCollection
        Private ReadOnly _files As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Friend Sub SetProjectDatabase(fileName As String)
            _files("") = fileName
        End Sub

        Public Function Contains(name As String) As Boolean
            Return _files.ContainsKey(name)
        End Function

        Public Sub Add(name As String, connectionString As String)
            _files(name) = DataSourceOf(connectionString)
        End Sub

        Public Sub Delete(name As String)
            _files.Remove(name)
        End Sub

        ''' <summary>True when the string names a database file that opens; SQL Server cannot be had here.</summary>
        Public Function TryConnect(connectionString As String) As Boolean
            Dim file = DataSourceOf(connectionString)
            If file Is Nothing OrElse Not IO.File.Exists(file) Then Return False
            Try
                Using c = Open(file)
                    Using cmd = New SqliteCommand("SELECT count(*) FROM sqlite_master", c)
                        cmd.ExecuteScalar()
                    End Using
                End Using
                Return True
            Catch ex As SqliteException
                Return False
            End Try
        End Function

        Private Shared Function DataSourceOf(connectionString As String) As String
            If Not connectionString.Contains("Jet.OLEDB") AndAlso Not connectionString.Contains("ACE.OLEDB") Then Return Nothing
            Dim m = Regex.Match(connectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase)
            Return If(m.Success, m.Groups(1).Value.Trim(), Nothing)
        End Function

        Private Shared Function Open(file As String) As SqliteConnection
            Dim c As New SqliteConnection("Data Source=" & file & ";FailIfMissing=True")
            c.Open()
            Return c
        End Function

        Private Function Command(name As String, sql As String, args As Dictionary(Of String, Object)) As SqliteCommand
            Dim cmd As New SqliteCommand(sql, Open(_files(If(name, ""))))
            If args IsNot Nothing Then
                For Each a In args
                    cmd.Parameters.AddWithValue(a.Key, If(a.Value, DBNull.Value))
                Next
            End If
            Return cmd
        End Function

        Friend Function Query(name As String, sql As String, args As Dictionary(Of String, Object)) As System.Data.DataTable
            Using cmd = Command(name, sql, args)
                Using cmd.Connection
                    Dim result As New System.Data.DataTable
                    Using reader = cmd.ExecuteReader()
                        result.Load(reader)
                    End Using
                    result.PrimaryKey = Nothing
                    result.Constraints.Clear()
                    For Each c As DataColumn In result.Columns
                        c.ReadOnly = False
                        c.AutoIncrement = False
                        c.AllowDBNull = True
                        c.Unique = False
                    Next
                    Return result
                End Using
            End Using
        End Function

        ''' <summary>Runs a statement; returns the key of the row it inserted.</summary>
        Friend Function Execute(name As String, sql As String, args As Dictionary(Of String, Object)) As Long
            Using cmd = Command(name, sql, args)
                Using cmd.Connection
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "SELECT last_insert_rowid()"
                    cmd.Parameters.Clear()
                    Return CLng(cmd.ExecuteScalar())
                End Using
            End Using
        End Function
    End Class

    ''' <summary>The loaded data tables, by name.</summary>
    Public Class DataTableCollection
        Implements IEnumerable(Of DataTable)
        Friend ReadOnly Loaded As New List(Of DataTable)
        ''' <summary>Every table the schema holds, loaded or not, with its kind and its part.</summary>
        Friend ReadOnly Known As New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(name As String) As DataTable
            Get
                Return Loaded.FirstOrDefault(Function(t) String.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public Function Contains(name As String) As Boolean
            Return Item(name) IsNot Nothing
        End Function

        Public Sub Load(name As String)
            If Contains(name) Then Return
            Dim t = Known(name)
            Loaded.Add(t)
            t.Load()
            If Tables(name) IsNot Nothing Then Return
            Tables.All.Add(New Table(name, t))
            BaseMainForm.AddTable(Tables(name))
        End Sub

        ''' <summary>Unloads the tables named, separated by "|"; their grids leave the main window.</summary>
        Public Sub Unload(names As String)
            For Each n In names.Split("|"c)
                Loaded.Remove(Item(n))
                If Tables(n) Is Nothing Then Continue For
                BaseMainForm.TableArea.TabPages.RemoveByKey(n)
                Tables.All.Remove(Tables(n))
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DataTable) Implements IEnumerable(Of DataTable).GetEnumerator
            Return Loaded.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>Builds a table of its own for a form, held in memory.</summary>
    Public Class DataTableBuilder
        Private ReadOnly _table As System.Data.DataTable

        Public Sub New(name As String)
            _table = New System.Data.DataTable(name)
        End Sub

        ''' <summary>
        ''' The size argument is ignored in this stub, unlike Foxtable, which uses it as the maximum
        ''' length of a string column.
        ''' </summary>
        Public Sub AddDef(name As String, type As System.Type, Optional size As Integer = 0)
            _table.Columns.Add(name, type)
        End Sub

        Public Function BuildDataSource() As DataTable
            Return New DataTable(_table.TableName, _table) With {.Stored = False}
        End Function
    End Class
End Namespace

' Stand-in for the host program's built-in commands: they act on the current table and its
' selected cell the simple way.
Imports SWF = System.Windows.Forms

Namespace Foxtable

    Public Class Syscmd

        Public Class Project
            ''' <summary>A plain stand-in: there is no update service to ask.</summary>
            Public Shared Sub Update()
                SWF.MessageBox.Show("当前已是最新版本。", "项目更新")
            End Sub

            ''' <summary>Compacts the project's database.</summary>
            Public Shared Sub Compact(Optional ask As Boolean = False)
                Connections.Execute("", "VACUUM", Nothing)
            End Sub

            ''' <summary>Ends the program: the program runs for as long as its main window is open.</summary>
            Public Shared Sub [Exit](Optional ask As Boolean = False)
                BaseMainForm.Close()
            End Sub

            ''' <summary>A plain stand-in for the host's design menu: it shows the main window's menu.</summary>
            Public Shared Sub OpenSystemMenu()
                BaseMainForm.MainMenuStrip.Visible = True
            End Sub
        End Class

        Public Class Edit
            Public Shared Sub Cut()
                Copy()
                Dim t = CurrentTable
                If t IsNot Nothing AndAlso t.Current IsNot Nothing AndAlso t.ColSel >= 0 AndAlso Not t.Current.Locked Then t.Current(t.ColSel) = Nothing
            End Sub

            Public Shared Sub Copy()
                Dim t = CurrentTable
                If t IsNot Nothing AndAlso t.Current IsNot Nothing AndAlso t.ColSel >= 0 Then SWF.Clipboard.SetText(If(t.Text = "", " ", t.Text))
            End Sub

            Public Shared Sub Paste()
                Dim t = CurrentTable
                If t IsNot Nothing AndAlso t.Current IsNot Nothing AndAlso t.ColSel >= 0 AndAlso Not t.Current.Locked AndAlso SWF.Clipboard.ContainsText() Then t.Current(t.ColSel) = SWF.Clipboard.GetText().Trim()
            End Sub
        End Class

        Public Class Row
            Public Shared Sub AddNew()
                CurrentTable.AddNew()
            End Sub

            ''' <summary>Inserts a new row before the selected one and selects it.</summary>
            Public Shared Sub Insert()
                Dim t = CurrentTable
                If t.Current Is Nothing Then
                    t.AddNew()
                    Return
                End If
                Dim rows = t.DataTable.BaseTable.Rows
                Dim r = t.DataTable.BaseTable.NewRow()
                Dim index = rows.IndexOf(t.Current.DataRow.BaseRow)
                ' A sort key between its neighbours' (before the first row's) keeps the row's place once saved and loaded again.
                If rows(index).Table.Columns.Contains("_SortKey") AndAlso Not rows(index).IsNull("_SortKey") Then
                    Dim nextKey = CDbl(rows(index)("_SortKey"))
                    r("_SortKey") = If(index > 0 AndAlso Not rows(index - 1).IsNull("_SortKey"), (CDbl(rows(index - 1)("_SortKey")) + nextKey) / 2, nextKey - 1)
                End If
                rows.InsertAt(r, index)
                t.Position = t.FindRow(t.DataTable.Wrap(r))
            End Sub

            Public Shared Sub Delete()
                If CurrentTable.Current IsNot Nothing AndAlso Not CurrentTable.Current.Locked Then CurrentTable.Current.Delete()
            End Sub

            Public Shared Sub Lock()
                SetLocked(True)
            End Sub

            Public Shared Sub UnLock()
                SetLocked(False)
            End Sub

            Private Shared Sub SetLocked(locked As Boolean)
                If CurrentTable.Current IsNot Nothing Then CurrentTable.Current.DataRow("_Locked") = locked
            End Sub
        End Class

        Public Class Sort
            Public Shared Sub Ascending()
                SortBy("ASC")
            End Sub

            Public Shared Sub Descending()
                SortBy("DESC")
            End Sub

            Public Shared Sub UnSort()
                CurrentTable.Sort = ""
            End Sub

            Private Shared Sub SortBy(direction As String)
                Dim t = CurrentTable
                If t.ColSel >= 0 Then t.Sort = "[" & t.Cols(t.ColSel).Name & "] " & direction
            End Sub
        End Class

        ''' <summary>Each command sets the current table's filter from the selected cell; with False, or where a
        ''' second value is needed, an input box asks for the value.</summary>
        Public Class Filter
            Private Shared Function Column() As Col
                Dim t = CurrentTable
                If t Is Nothing OrElse t.ColSel < 0 Then Return Nothing
                Return t.Cols(t.ColSel)
            End Function

            Private Shared Function CellValue() As Object
                Return CurrentTable.Current(CurrentTable.ColSel)
            End Function

            ''' <summary>The value as a literal of the filter expression.</summary>
            Private Shared Function Literal(value As Object) As String
                If TypeOf value Is Date Then Return "#" & CDate(value).ToString("MM/dd/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "#"
                If TypeOf value Is Boolean Then Return If(CBool(value), "True", "False")
                If TypeOf value Is String Then Return "'" & CStr(value).Replace("'", "''") & "'"
                Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
            End Function

            Private Shared Function AskValue(fromCell As Boolean, Optional prompt As String = "请输入筛选值:") As Object
                Dim c = Column()
                If fromCell Then Return CellValue()
                Dim text = Interaction.InputBox(prompt, "筛选", If(CurrentTable.Current Is Nothing, "", CurrentTable.Text))
                If text = "" Then Return Nothing
                If c.IsDate Then Return CDate(text)
                If c.IsNumeric Then Return Val(text)
                Return text
            End Function

            Private Shared Sub Apply(condition As String)
                CurrentTable.Filter = condition
            End Sub

            Private Shared Sub Compare(op As String, fromCell As Boolean)
                Dim c = Column()
                If c Is Nothing Then Return
                Dim v = AskValue(fromCell)
                If v Is Nothing Then
                    Apply("[" & c.Name & "] Is " & If(op = "<>", "Not ", "") & "Null")
                Else
                    Apply("[" & c.Name & "] " & op & " " & Literal(v))
                End If
            End Sub

            Public Shared Sub MoreThan(fromCell As Boolean)
                Compare(">", fromCell)
            End Sub

            Public Shared Sub LessThan(fromCell As Boolean)
                Compare("<", fromCell)
            End Sub

            Public Shared Sub NotLessThan(fromCell As Boolean)
                Compare(">=", fromCell)
            End Sub

            Public Shared Sub NotMoreThan(fromCell As Boolean)
                Compare("<=", fromCell)
            End Sub

            Public Shared Sub Equal(fromCell As Boolean)
                Compare("=", fromCell)
            End Sub

            Public Shared Sub Unequal(fromCell As Boolean)
                Compare("<>", fromCell)
            End Sub

            Public Shared Sub FilterBoolean(value As Boolean)
                Dim c = Column()
                If c IsNot Nothing Then Apply("[" & c.Name & "] = " & Literal(value))
            End Sub

            Public Shared Sub Between()
                Range(False)
            End Sub

            Public Shared Sub NotBetween()
                Range(True)
            End Sub

            Private Shared Sub Range(outside As Boolean)
                Dim c = Column()
                If c Is Nothing Then Return
                Dim low = AskValue(False, "请输入起始值:")
                Dim high = AskValue(False, "请输入终止值:")
                If low Is Nothing OrElse high Is Nothing Then Return
                Dim inside = "[" & c.Name & "] >= " & Literal(low) & " And [" & c.Name & "] <= " & Literal(high)
                Apply(If(outside, "Not (" & inside & ")", inside))
            End Sub

            Private Shared Sub Text(pattern As String, negate As Boolean)
                Dim c = Column()
                If c Is Nothing Then Return
                Dim v = AskValue(False, "请输入文字:")
                If v Is Nothing Then Return
                Dim condition = "[" & c.Name & "] Like '" & pattern.Replace("?", CStr(v).Replace("'", "''").Replace("[", "[[]").Replace("*", "[*]").Replace("%", "[%]")) & "'"
                Apply(If(negate, "Not (" & condition & ")", condition))
            End Sub

            Public Shared Sub Contains()
                Text("*?*", False)
            End Sub

            Public Shared Sub NotContains()
                Text("*?*", True)
            End Sub

            Public Shared Sub StartsWith()
                Text("?*", False)
            End Sub

            Public Shared Sub NotStartsWith()
                Text("?*", True)
            End Sub

            Public Shared Sub EndsWith()
                Text("*?", False)
            End Sub

            Public Shared Sub NotEndsWith()
                Text("*?", True)
            End Sub

            Public Shared Sub [Like]()
                Matching(False)
            End Sub

            Public Shared Sub NotLike()
                Matching(True)
            End Sub

            ''' <summary>类似 and 不类似: the user's text is the pattern, with its * and ?; the filter lists the values that match it.</summary>
            Private Shared Sub Matching(negate As Boolean)
                Dim c = Column()
                If c Is Nothing Then Return
                Dim pattern = AskValue(False, "请输入文字:")
                If pattern Is Nothing Then Return
                Dim values = CurrentTable.DataTable.DataRows.Select(Function(r) CStr(r(c.Name) & "")).Distinct().Where(Function(v) v Like CStr(pattern))
                Dim condition = "[" & c.Name & "] In (" & String.Join(", ", values.Select(Function(v) Literal(v)).DefaultIfEmpty("Null")) & ")"
                Apply(If(negate, "Not (" & condition & ") Or [" & c.Name & "] Is Null", condition))
            End Sub

            ''' <summary>Rows whose date lies in the same period as the selected cell's.</summary>
            Private Shared Sub SamePeriod(start As Func(Of Date, Date), [next] As Func(Of Date, Date))
                Dim c = Column()
                If c Is Nothing OrElse Not c.IsDate OrElse CellValue() Is Nothing Then Return
                Dim first = start(CDate(CellValue()))
                Apply("[" & c.Name & "] >= " & Literal(first) & " And [" & c.Name & "] < " & Literal([next](first)))
            End Sub

            Public Shared Sub SameYear()
                SamePeriod(Function(d) New Date(d.Year, 1, 1), Function(d) d.AddYears(1))
            End Sub

            Public Shared Sub SameQuarter()
                SamePeriod(Function(d) New Date(d.Year, ((d.Month - 1) \ 3) * 3 + 1, 1), Function(d) d.AddMonths(3))
            End Sub

            Public Shared Sub SameMonth()
                SamePeriod(Function(d) New Date(d.Year, d.Month, 1), Function(d) d.AddMonths(1))
            End Sub

            Public Shared Sub SameWeek()
                SamePeriod(Function(d) d.Date.AddDays(-CInt(d.DayOfWeek)), Function(d) d.AddDays(7))
            End Sub

            Public Shared Sub SameDay()
                SamePeriod(Function(d) d.Date, Function(d) d.AddDays(1))
            End Sub

            Public Shared Sub SameHour()
                SamePeriod(Function(d) d.Date.AddHours(d.Hour), Function(d) d.AddHours(1))
            End Sub

            Public Shared Sub SameMinute()
                SamePeriod(Function(d) d.Date.AddHours(d.Hour).AddMinutes(d.Minute), Function(d) d.AddMinutes(1))
            End Sub

            ''' <summary>Rows dated within a period up to today: 1-5 that many years, 6-11 one to six months, 12 a year.</summary>
            Public Shared Sub FilterByMonth(period As Integer)
                Dim months = If(period <= 5, period * 12, If(period <= 11, period - 5, 12))
                Since(Date.Today.AddMonths(-months))
            End Sub

            ''' <summary>Rows dated within that many quarters up to today.</summary>
            Public Shared Sub FilterByQuarter(quarters As Integer)
                Since(Date.Today.AddMonths(-3 * quarters))
            End Sub

            Private Shared Sub Since(first As Date)
                Dim c = Column()
                If c Is Nothing OrElse Not c.IsDate Then Return
                Apply("[" & c.Name & "] >= " & Literal(first) & " And [" & c.Name & "] < " & Literal(Date.Today.AddDays(1)))
            End Sub

            ''' <summary>Rows whose selected column is blank.</summary>
            Public Shared Sub Values()
                Dim c = Column()
                If c Is Nothing Then Return
                Apply("[" & c.Name & "] Is Null" & If(c.IsString, " Or [" & c.Name & "] = ''", ""))
            End Sub

            Public Shared Sub UnFilter()
                Apply("")
            End Sub

            ''' <summary>Locks, or unlocks, every row the filter shows.</summary>
            Public Shared Sub LockStatusFilter(locked As Boolean)
                For Each r In CurrentTable.Rows
                    r.DataRow("_Locked") = locked
                Next
            End Sub
        End Class
    End Class

    ''' <summary>Hands a file, a link or a program name to the system as given.</summary>
    Public Class Process
        Public File As String
        ''' <summary>Every start asked for, in order.</summary>
        Public Shared ReadOnly Started As New List(Of String)
        ''' <summary>False records a start without starting anything.</summary>
        Public Shared Launch As Boolean = True

        Public Sub Start()
            Started.Add(File)
            If Not Launch Then Return
            Try
                Dim url = File.Contains(":") AndAlso Not IO.Path.IsPathRooted(File)
                If url OrElse IO.File.Exists(File) Then
                    System.Diagnostics.Process.Start("xdg-open", """" & File & """")
                Else
                    System.Diagnostics.Process.Start(File)
                End If
            Catch ex As ComponentModel.Win32Exception
                SWF.MessageBox.Show("无法启动 " & File & ": " & ex.Message)
            End Try
        End Sub
    End Class

    ''' <summary>A date of the Chinese lunar calendar and its solar date.</summary>
    Public Class Lunar
        Private Shared ReadOnly Calendar As New Globalization.ChineseLunisolarCalendar
        Public ReadOnly SolarDate As Date

        Public Sub New(year As Integer, month As Integer, day As Integer, Optional isLeapMonth As Boolean = False)
            Dim leap = Calendar.GetLeapMonth(year)
            Dim index = month
            If leap > 0 AndAlso (month >= leap OrElse (isLeapMonth AndAlso month + 1 = leap)) Then index = month + 1
            SolarDate = Calendar.ToDateTime(year, index, day, 0, 0, 0, 0)
        End Sub
    End Class
End Namespace

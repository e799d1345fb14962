Imports Foxtable
Imports Xunit

''' <summary>Pinyin, simplified and traditional Chinese, and the Excel workbooks the import form reads and
''' the data-source window writes.</summary>
Public Class DocumentTests

    <Fact>
    Public Sub J18_pinyin_of_Chinese_and_mixed_text()
        ' Syllables are separated by single spaces. Non-Chinese text stays as it is and joins the
        ' syllable before it, as in zhanga. A character with no reading is kept as it stands, and
        ' ü is written as ü.
        Assert.Equal("zhang san", GetPY("张三"))
        Assert.Equal("A zhang", GetPY("A张"))
        Assert.Equal("zhanga san", GetPY("张a三"))
        Assert.Equal("兙 lü", GetPY("兙绿"))
        ' Initials follow the culture's Chinese sort order, which Mono's runtime does not have; only text
        ' outside the Chinese range is checked here.
        Assert.Equal("a1B", GetPY("a1B", True))
    End Sub

    <Fact>
    Public Sub J24_width_simplified_traditional_and_title_case()
        ' Width, script and case conversions both ways. Text outside the Chinese range passes
        ' through StrToTraditional unchanged. A word already in all capitals keeps its case under
        ' title casing.
        Assert.Equal("ａｂｃ１", StrToWide("abc1"))
        Assert.Equal("abc1", StrToNarrow("ａｂｃ１"))
        Assert.Equal("国语书", StrToSimplified("國語書"))
        Assert.Equal("國語書", StrToTraditional("国语书"))
        Assert.Equal("中文abc", StrToTraditional("中文abc"))
        Assert.Equal("Hello WORLD", StrToTitleCase("hello WORLD"))
    End Sub

    ''' <summary>
    ''' Writes a workbook whose format follows the extension: XSSF when the name ends in x,
    ''' otherwise HSSF for .xls. It holds a 联系人 sheet with three header cells and an empty sheet 空表.
    ''' The full path under ProjectPath is returned.
    ''' </summary>
    Private Shared Function Workbook(file As String) As String
        Dim book As NPOI.SS.UserModel.IWorkbook = If(file.EndsWith("x"), CType(New NPOI.XSSF.UserModel.XSSFWorkbook(), NPOI.SS.UserModel.IWorkbook), New NPOI.HSSF.UserModel.HSSFWorkbook())
        Dim header = book.CreateSheet("联系人").CreateRow(0)
        header.CreateCell(0).SetCellValue("节点名称")
        header.CreateCell(1).SetCellValue("手机号")
        header.CreateCell(2).SetCellValue("手机")
        book.CreateSheet("空表")
        Dim path = IO.Path.Combine(ProjectPath, file)
        Using s = IO.File.Create(path)
            book.Write(s)
        End Using
        Return path
    End Function

    <Theory>
    <InlineData("通讯录.xls")>
    <InlineData("通讯录.xlsx")>
    Public Sub J32_a_workbook_sheets_and_header_columns_map_onto_contacts(file As String)
        OpenProject()
        Forms("通讯录导入").Open()
        Dim f = Forms("通讯录导入")
        f.Controls("Txt_导入文件").Text = Workbook(file)
        Dim sheets As WinForm.ComboBox = f.Controls("Comb_表单")
        ' The sheet list is filled on Enter from the chosen file, in workbook order, joined by |.
        Fire(sheets, "Enter")
        Assert.Equal("联系人|空表", sheets.ComboList)
        sheets.SelectedIndex = 0
        Dim t As Foxtable.Table = f.Controls("TblImport").Table
        ' Each header cell becomes one mapping row in order. A header that names a contact column,
        ' such as 手机, is matched to it, while 手机号 matches nothing and stays Nothing.
        Assert.Equal({"节点名称", "手机号", "手机"}, t.Rows.Select(Function(r) CStr(r("来源字段"))).ToArray())
        Assert.Equal({"节点名称", Nothing, "手机"}, t.Rows.Select(Function(r) CStr(r("接收字段"))).ToArray())
        ' The target list holds contact columns delimited by | on both sides, and it leaves 节点编号
        ' out.
        Assert.DoesNotContain("|节点编号|", t.Cols("接收字段").ComboList)
        Assert.Contains("|电子邮件|", t.Cols("接收字段").ComboList)
    End Sub

    <Theory>
    <InlineData("数据源.xls")>
    <InlineData("数据源.xlsx")>
    Public Sub J46_data_sources_are_exported_to_Excel_and_opened(file As String)
        OpenProject()
        Dim r = DataTables("数据库信息表").AddNew()
        r("数据源名称") = "主库"
        r("数据源类型") = 1
        r.Save()
        Forms("数据源管理窗口").Open()
        Dim path = IO.Path.Combine(ProjectPath, file)
        Answer(path)
        ' The save path is queued as the reply to the file dialog the export button opens.
        CType(Forms("数据源管理窗口").Controls("Btn_导出"), WinForm.Button).PerformClick()
        Dim sheet = New XLS.Book(path).Sheets("数据源设置信息")
        ' Cells are read as sheet(row, column): row 0 holds the headers, row 1 holds the one data
        ' source, and column 0 holds the type code as a Double.
        Assert.Equal("数据源名称", sheet(0, 1).Value)
        Assert.Equal("主库", sheet(1, 1).Value)
        Assert.Equal(1.0, sheet(1, 0).Value)
        ' After writing, the exported file is the last process started. The grid's print title is
        ' set to the sheet name.
        Assert.Equal(path, Foxtable.Process.Started.Last())
        Assert.Equal("数据源设置信息", Tables("数据库信息表").PrintInfo.Title)
    End Sub
End Class

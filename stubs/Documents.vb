' Stand-in for the host program's document helpers: Excel workbooks through NPOI, and the pinyin
' of a Chinese character from the Unihan readings that Debian's unicode-data ships.
Imports ICSharpCode.SharpZipLib.BZip2
Imports NPOI.SS.UserModel

Namespace Foxtable.XLS

    ''' <summary>A workbook read from an .xls or .xlsx file.</summary>
    Public Class Book
        Private ReadOnly _book As IWorkbook

        Public Sub New(fileName As String)
            Using s = IO.File.OpenRead(fileName)
                _book = WorkbookFactory.Create(s)
            End Using
        End Sub

        Public ReadOnly Property Sheets As SheetCollection
            Get
                Return New SheetCollection(_book)
            End Get
        End Property
    End Class

    Public Class SheetCollection
        Private ReadOnly _book As IWorkbook

        Public Sub New(book As IWorkbook)
            _book = book
        End Sub

        Default Public ReadOnly Property Item(index As Object) As Sheet
            Get
                If TypeOf index Is String Then Return New Sheet(_book.GetSheet(CStr(index)))
                Return New Sheet(_book.GetSheetAt(CInt(index)))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _book.NumberOfSheets
            End Get
        End Property
    End Class

    Public Class Sheet
        Private ReadOnly _sheet As ISheet

        Public Sub New(sheet As ISheet)
            _sheet = sheet
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _sheet.SheetName
            End Get
        End Property

        ''' <summary>The columns of the header row.</summary>
        Public ReadOnly Property Cols As ColCollection
            Get
                Dim header = _sheet.GetRow(_sheet.FirstRowNum)
                Return New ColCollection With {.Count = If(header Is Nothing, 0, CInt(header.LastCellNum))}
            End Get
        End Property

        Default Public ReadOnly Property Item(row As Integer, col As Integer) As Cell
            Get
                Dim r = _sheet.GetRow(row)
                Return New Cell(If(r Is Nothing, Nothing, r.GetCell(col)))
            End Get
        End Property
    End Class

    Public Class ColCollection
        Public Count As Integer
    End Class

    Public Class Cell
        Private ReadOnly _cell As ICell

        Public Sub New(cell As ICell)
            _cell = cell
        End Sub

        Public ReadOnly Property Value As Object
            Get
                If _cell Is Nothing Then Return Nothing
                Select Case _cell.CellType
                    Case CellType.Numeric
                        If DateUtil.IsCellDateFormatted(_cell) Then Return _cell.DateCellValue
                        Return _cell.NumericCellValue
                    Case CellType.Boolean
                        Return _cell.BooleanCellValue
                    Case CellType.Blank
                        Return Nothing
                    Case Else
                        Return _cell.ToString()
                End Select
            End Get
        End Property
    End Class
End Namespace

Namespace Foxtable

    ''' <summary>The Mandarin reading of a Chinese character, tone marks dropped.</summary>
    Public Class chs2py
        Private Shared _readings As Dictionary(Of Char, String)
        Public Shared ReadingsFile As String = "/usr/share/unicode/Unihan_Readings.txt.bz2"

        ''' <summary>The reading, or "" for a character that has none.</summary>
        Public Shared Function convert(c As Char) As String
            If _readings Is Nothing Then _readings = LoadReadings()
            Dim r As String = Nothing
            Return If(_readings.TryGetValue(c, r), r, "")
        End Function

        Private Shared Function LoadReadings() As Dictionary(Of Char, String)
            Dim readings As New Dictionary(Of Char, String)
            Using s = New BZip2InputStream(IO.File.OpenRead(ReadingsFile)), reader = New IO.StreamReader(s)
                Do
                    Dim line = reader.ReadLine()
                    If line Is Nothing Then Exit Do
                    Dim f = line.Split(ControlChars.Tab)
                    If f.Length < 3 OrElse f(1) <> "kMandarin" Then Continue Do
                    Dim code = Integer.Parse(f(0).Substring(2), Globalization.NumberStyles.HexNumber)
                    If code > &HFFFF Then Continue Do
                    readings(ChrW(code)) = WithoutTones(f(2).Split(" "c)(0))
                Loop
            End Using
            Return readings
        End Function

        Private Shared Function WithoutTones(reading As String) As String
            ' The four tone marks go; the diaeresis of ü is part of the vowel and stays.
            Dim plain = New String(reading.Normalize(Text.NormalizationForm.FormD).Where(Function(ch) Not ChrW(&H300) & ChrW(&H301) & ChrW(&H304) & ChrW(&H30C) Like "*" & ch & "*").ToArray())
            Return plain.Normalize(Text.NormalizationForm.FormC)
        End Function
    End Class
End Namespace

Namespace Foxtable

    ''' <summary>Writes a table to Excel through NPOI and to PDF through PDFsharp.</summary>
    Friend Module TableExport
        ''' <summary>The columns and rows to write: the visible ones, or all of them.</summary>
        Friend Function Columns(t As Table) As List(Of Col)
            Return t.Cols.Where(Function(c) c.Visible).ToList()
        End Function

        Friend Sub SaveExcel(t As Table, fileName As String, sheetName As String, flags As SaveExcelFlags)
            Dim book As IWorkbook = If(fileName.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase), CType(New NPOI.XSSF.UserModel.XSSFWorkbook(), IWorkbook), New NPOI.HSSF.UserModel.HSSFWorkbook())
            Dim sheet = book.CreateSheet(sheetName)
            Dim cols = If(flags IsNot Nothing AndAlso flags.VisibleOnly, Columns(t), t.Cols.ToList())
            Dim offset = If(flags IsNot Nothing AndAlso flags.RowNumber, 1, 0)
            Dim header = sheet.CreateRow(0)
            For i = 0 To cols.Count - 1
                header.CreateCell(i + offset).SetCellValue(cols(i).Name)
            Next
            Dim r = 1
            For Each row In t.Rows
                Dim x = sheet.CreateRow(r)
                If offset = 1 Then x.CreateCell(0).SetCellValue(r)
                For i = 0 To cols.Count - 1
                    Dim v = row(cols(i).Name)
                    Dim cell = x.CreateCell(i + offset)
                    If v Is Nothing Then Continue For
                    If TypeOf v Is Date Then
                        cell.SetCellValue(CDate(v).ToString("yyyy-MM-dd HH:mm:ss"))
                    ElseIf TypeOf v Is Boolean Then
                        cell.SetCellValue(CBool(v))
                    ElseIf cols(i).IsNumeric Then
                        cell.SetCellValue(CDbl(v))
                    Else
                        cell.SetCellValue(CStr(v))
                    End If
                Next
                r += 1
            Next
            Using s = IO.File.Create(fileName)
                book.Write(s)
            End Using
        End Sub

        ''' <summary>Serves PDFsharp the TrueType fonts Debian ships: one with the Chinese glyphs, one with the Latin ones.</summary>
        Private Class FontResolver
            Implements PdfSharp.Fonts.IFontResolver

            Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
                Return New PdfSharp.Fonts.FontResolverInfo(familyName)
            End Function

            Public Function GetFont(faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
                Return IO.File.ReadAllBytes(If(faceName = "Chinese", "/usr/share/fonts/truetype/droid/DroidSansFallbackFull.ttf", "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf"))
            End Function
        End Class

        ''' <summary>Draws text in runs, each in the font that has its glyphs; centred in width when width is given,
        ''' at a smaller size when it is wider than fit.</summary>
        Private Sub Draw(g As PdfSharp.Drawing.XGraphics, text As String, size As Double, x As Double, y As Double, Optional width As Double = 0, Optional fit As Double = 0)
            Dim runs As New List(Of Tuple(Of String, PdfSharp.Drawing.XFont))
            Dim chinese As New PdfSharp.Drawing.XFont("Chinese", size)
            Dim latin As New PdfSharp.Drawing.XFont("Latin", size)
            For Each ch In text
                Dim font = If(AscW(ch) > &H2E7F, chinese, latin)
                If runs.Count > 0 AndAlso runs.Last().Item2 Is font Then
                    runs(runs.Count - 1) = Tuple.Create(runs.Last().Item1 & ch, font)
                Else
                    runs.Add(Tuple.Create(CStr(ch), font))
                End If
            Next
            Dim total = runs.Sum(Function(r) g.MeasureString(r.Item1, r.Item2).Width)
            If fit > 0 AndAlso total > fit Then
                Draw(g, text, size * fit / total, x, y)
                Return
            End If
            If width > 0 Then x += (width - total) / 2
            For Each r In runs
                g.DrawString(r.Item1, r.Item2, PdfSharp.Drawing.XBrushes.Black, x, y + size)
                x += g.MeasureString(r.Item1, r.Item2).Width
            Next
        End Sub

        ''' <summary>Writes the visible rows and columns with the title, subtitle and page footer of PrintInfo.</summary>
        Friend Sub SavePDF(t As Table, fileName As String)
            If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then PdfSharp.Fonts.GlobalFontSettings.FontResolver = New FontResolver
            Dim info = t.PrintInfo
            Dim doc As New PdfSharp.Pdf.PdfDocument
            Dim cols = Columns(t)
            Dim rows = t.Rows.ToList()
            Dim pages As New List(Of PdfSharp.Pdf.PdfPage)
            Dim index = 0
            Do
                Dim page = doc.AddPage()
                page.Size = PdfSharp.PageSize.A4
                If info.LandScape Then page.Orientation = PdfSharp.PageOrientation.Landscape
                pages.Add(page)
                Using g = PdfSharp.Drawing.XGraphics.FromPdfPage(page)
                    Dim y = 40.0
                    If pages.Count = 1 Then
                        If info.Title > "" Then Draw(g, info.Title, 16, 0, y, page.Width.Point)
                        If info.SubTitle > "" Then Draw(g, info.SubTitle, 9, 0, y + 24, page.Width.Point)
                        y += 48
                    End If
                    Dim width = (page.Width.Point - 60) / Math.Max(1, cols.Count)
                    For i = 0 To cols.Count - 1
                        Draw(g, cols(i).Name, 9, 30 + i * width, y)
                    Next
                    y += 16
                    While index < rows.Count AndAlso y < page.Height.Point - 50
                        For i = 0 To cols.Count - 1
                            Dim v = rows(index)(cols(i).Name)
                            ' A cell shows in its column's format, as in the grid, smaller where it would run into the next.
                            Draw(g, Format(v, CStr(t.DataTable.BaseTable.Columns(cols(i).Name).ExtendedProperties("Format"))), 9, 30 + i * width, y, fit:=width - 4)
                        Next
                        y += 14
                        index += 1
                    End While
                End Using
            Loop While index < rows.Count
            For i = 0 To pages.Count - 1
                If info.PageFooter > "" Then
                    Using g = PdfSharp.Drawing.XGraphics.FromPdfPage(pages(i))
                        Dim h = pages(i).Height.Point
                        If info.PageFooterLine Then g.DrawLine(PdfSharp.Drawing.XPens.Black, 30, h - 36, pages(i).Width.Point - 30, h - 36)
                        Draw(g, info.PageFooter.Replace("[PageNo]", CStr(i + 1)).Replace("[PageCount]", CStr(pages.Count)), 9, 0, h - 32, pages(i).Width.Point)
                    End Using
                End If
            Next
            doc.Save(fileName)
        End Sub
    End Module
End Namespace

''' <summary>Stand-in for Visual Basic's StrConv, whose Simplified and Traditional Chinese conversions Mono's
''' runtime does not support: those go through Debian's Unihan variants, the others on to the runtime.</summary>
Public Module StrConvStandIn
    Public VariantsFile As String = "/usr/share/unicode/Unihan_Variants.txt.bz2"
    Private _simplified, _traditional As Dictionary(Of Char, Char)

    ''' <summary>
    ''' Only a value exactly equal to SimplifiedChinese or TraditionalChinese goes through the
    ''' Unihan map here, and that path ignores localeID and swaps each character on its own, while
    ''' Strings.StrConv applies the conversion for the given locale; any value combining flags, such
    ''' as SimplifiedChinese Or Wide, equals neither one and goes on to Strings.StrConv.
    ''' </summary>
    Public Function StrConv(str As String, conversion As VbStrConv, Optional localeID As Integer = 0) As String
        If conversion <> VbStrConv.SimplifiedChinese AndAlso conversion <> VbStrConv.TraditionalChinese Then Return Strings.StrConv(str, conversion, localeID)
        If _simplified Is Nothing Then LoadVariants()
        Dim map = If(conversion = VbStrConv.SimplifiedChinese, _simplified, _traditional)
        Dim c As Char
        Return New String(str.Select(Function(ch) If(map.TryGetValue(ch, c), c, ch)).ToArray())
    End Function

    Private Sub LoadVariants()
        _simplified = New Dictionary(Of Char, Char)
        _traditional = New Dictionary(Of Char, Char)
        Using s = New BZip2InputStream(IO.File.OpenRead(VariantsFile)), reader = New IO.StreamReader(s)
            Do
                Dim line = reader.ReadLine()
                If line Is Nothing Then Exit Do
                Dim f = line.Split(ControlChars.Tab)
                If f.Length < 3 OrElse (f(1) <> "kSimplifiedVariant" AndAlso f(1) <> "kTraditionalVariant") Then Continue Do
                Dim source = Integer.Parse(f(0).Substring(2), Globalization.NumberStyles.HexNumber)
                Dim target = Integer.Parse(f(2).Split(" "c)(0).Substring(2).Split("<"c)(0), Globalization.NumberStyles.HexNumber)
                If source > &HFFFF OrElse target > &HFFFF OrElse source = target Then Continue Do
                Dim map = If(f(1) = "kSimplifiedVariant", _simplified, _traditional)
                If Not map.ContainsKey(ChrW(source)) Then map(ChrW(source)) = ChrW(target)
            Loop
        End Using
    End Sub
End Module

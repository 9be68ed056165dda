' Stand-in for Syncfusion.XlsIO: a working replacement that hands on to NPOI 2.7.2 (xls and xlsx), with only the members DataImportUtility calls.
Imports System.Data
Imports System.IO
Imports System.Text
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Namespace Syncfusion.XlsIO
    Public Enum ExcelVersion
        Excel97to2003
        Excel2007
    End Enum
    <Flags> Public Enum ExcelExportDataTableOptions
        ColumnNames = 1
    End Enum
    Public Enum ExcelFindType
        Text
    End Enum
    Public Enum ExcelSaveType
        SaveAsXLS
    End Enum
    Public Enum ExcelDataType
        User
    End Enum

    Public Class ExcelEngine
        Public ReadOnly Property Excel As New ExcelApplication
    End Class

    Public Class ExcelApplication
        Public DefaultVersion As ExcelVersion = ExcelVersion.Excel97to2003
        Public ReadOnly Property Workbooks As New WorkbookCollection(Me)
    End Class

    Public Class WorkbookCollection
        Private ReadOnly App As ExcelApplication
        Friend Sub New(app As ExcelApplication)
            Me.App = app
        End Sub
        ' Reads the whole file first, so that Save can write back to the same path.
        Public Function Open(path As String) As IWorkbook
            Return New IWorkbook(WorkbookFactory.Create(New MemoryStream(File.ReadAllBytes(path))), path)
        End Function
        Public Function Create(sheetCount As Integer) As IWorkbook
            Dim b As NPOI.SS.UserModel.IWorkbook
            If App.DefaultVersion = ExcelVersion.Excel97to2003 Then b = New NPOI.HSSF.UserModel.HSSFWorkbook() Else b = New NPOI.XSSF.UserModel.XSSFWorkbook()
            For i = 1 To sheetCount
                b.CreateSheet("Sheet" & i)
            Next
            Return New IWorkbook(b, Nothing)
        End Function
    End Class

    Public Class IWorkbook
        Friend Book As NPOI.SS.UserModel.IWorkbook
        Private Path As String
        Friend Active As IWorksheet
        Friend ReadOnly Sheets As New List(Of IWorksheet)
        Friend ReadOnly BoldOf As New Dictionary(Of Short, ICellStyle)
        Private ReadOnly Fmt As New DataFormatter()

        Friend Sub New(book As NPOI.SS.UserModel.IWorkbook, path As String)
            Me.Book = book : Me.Path = path
            For i = 0 To book.NumberOfSheets - 1
                Sheets.Add(New IWorksheet(Me, book.GetSheetAt(i)))
            Next
        End Sub
        Public ReadOnly Property Worksheets As New WorksheetCollection(Me)
        Public ReadOnly Property Styles As New StyleCollection(Me)
        Public ReadOnly Property ActiveSheet As IWorksheet
            Get
                Return If(Active, Sheets(0))
            End Get
        End Property
        Public Sub SaveAs(path As String, type As ExcelSaveType)
            Me.Path = path
            Save()
        End Sub
        ' Does nothing when the workbook was never given a file.
        Public Sub Save()
            If Path Is Nothing Then Return
            Using f = File.Create(Path)
                Book.Write(f)
            End Using
        End Sub
        Public Sub Close()
            Book.Close()
        End Sub
        ' The text a cell shows; formula cells give their last calculated result.
        Friend Function Text(c As ICell) As String
            If c Is Nothing Then Return ""
            If c.CellType <> CellType.Formula Then Return Fmt.FormatCellValue(c)
            Select Case c.CachedFormulaResultType
                Case CellType.String : Return c.StringCellValue
                Case CellType.Numeric : Return Fmt.FormatRawCellContents(c.NumericCellValue, c.CellStyle.DataFormat, c.CellStyle.GetDataFormatString())
                Case CellType.Boolean : Return If(c.BooleanCellValue, "TRUE", "FALSE")
            End Select
            ' A formula whose last result is an error or blank gives empty text here, where Excel
            ' and XlsIO show the error code, such as #DIV/0!.
            Return ""
        End Function
    End Class

    Public Class WorksheetCollection
        Private ReadOnly Wb As IWorkbook
        Friend Sub New(wb As IWorkbook)
            Me.Wb = wb
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As IWorksheet
            Get
                Return Wb.Sheets(index)
            End Get
        End Property
        Default Public ReadOnly Property Item(name As String) As IWorksheet
            Get
                Dim s = Wb.Sheets.Find(Function(w) String.Equals(w.Name, name, StringComparison.OrdinalIgnoreCase))
                If s Is Nothing Then Throw New ArgumentException("The workbook has no sheet named '" & name & "'.")
                Return s
            End Get
        End Property
    End Class

    Public Class StyleCollection
        Private ReadOnly Wb As IWorkbook
        Friend Sub New(wb As IWorkbook)
            Me.Wb = wb
        End Sub
        Public Function Add(name As String) As IStyle
            ' The name is ignored: each call makes a new unnamed cell style, not a named workbook
            ' style as XlsIO does.
            Return New IStyle With {.Wb = Wb, .Style = Wb.Book.CreateCellStyle()}
        End Function
    End Class

    Public Class IStyle
        Friend Wb As IWorkbook
        Friend Style As ICellStyle
        Public WriteOnly Property NumberFormat As String
            Set(value As String)
                Style.DataFormat = Wb.Book.CreateDataFormat().GetFormat(value)
            End Set
        End Property
    End Class

    Public Class IWorksheet
        Friend ReadOnly Wb As IWorkbook
        Friend ReadOnly Sheet As ISheet
        Public UsedRangeIncludesFormatting As Boolean = True

        Friend Sub New(wb As IWorkbook, sheet As ISheet)
            Me.Wb = wb : Me.Sheet = sheet
        End Sub
        Public Property Name As String
            Get
                Return Sheet.SheetName
            End Get
            Set(value As String)
                Wb.Book.SetSheetName(Wb.Book.GetSheetIndex(Sheet), value)
            End Set
        End Property
        Public Sub Activate()
            Wb.Active = Me
            For Each w In Wb.Sheets
                w.Sheet.IsSelected = w Is Me
            Next
            Wb.Book.SetActiveSheet(Wb.Book.GetSheetIndex(Sheet))
        End Sub
        ' Only an indexer: Range(address), Range(row, col), Range(row1, col1, row2, col2).
        Public ReadOnly Property Range As IRange
            Get
                Return New IRange(Me, 1, 1, 1, 1)
            End Get
        End Property
        ' With formatting: every row that exists. Without: only cells that show text.
        Public ReadOnly Property UsedRange As IRange
            Get
                Dim r1 = Integer.MaxValue, r2 = -1, c1 = Integer.MaxValue, c2 = -1
                For Each row As IRow In Sheet
                    Dim used = UsedRangeIncludesFormatting
                    For Each c In row.Cells
                        If UsedRangeIncludesFormatting OrElse Wb.Text(c) <> "" Then
                            used = True : c1 = Math.Min(c1, c.ColumnIndex) : c2 = Math.Max(c2, c.ColumnIndex)
                        End If
                    Next
                    If used Then r1 = Math.Min(r1, row.RowNum) : r2 = Math.Max(r2, row.RowNum)
                Next
                If r2 < 0 Then Return New IRange(Me, 1, 1, 0, 0)
                If c2 < 0 Then c1 = 0 : c2 = -1
                Return New IRange(Me, r1 + 1, c1 + 1, r2 + 1, c2 + 1)
            End Get
        End Property
        ' Removes the rows and moves the rows below up, dropping the rows left empty at the bottom.
        Public Sub DeleteRow(index As Integer, count As Integer)
            Dim last = index + count - 2, lastNum = Sheet.LastRowNum
            RemoveRows(index - 1, last)
            If last < lastNum Then
                Sheet.ShiftRows(last + 1, lastNum, -count)
                RemoveRows(Math.Max(last + 1, lastNum - count + 1), lastNum)
            End If
        End Sub
        Private Sub RemoveRows(first As Integer, last As Integer)
            For r = first To last
                Dim row = Sheet.GetRow(r)
                If row IsNot Nothing Then Sheet.RemoveRow(row)
            Next
        End Sub
        Public Function ExportDataTable(range As IRange, options As ExcelExportDataTableOptions) As DataTable
            Dim dt As New DataTable(Name), r = range.R1
            If options.HasFlag(ExcelExportDataTableOptions.ColumnNames) AndAlso r <= range.R2 Then r += 1
            For c = range.C1 To range.C2
                Dim n = If(r > range.R1, Wb.Text(range.Cell(range.R1, c)), "")
                If n <> "" AndAlso dt.Columns.Contains(n) Then n = ""
                dt.Columns.Add(n, GetType(String))
            Next
            For r = r To range.R2
                Dim dr = dt.NewRow()
                For c = range.C1 To range.C2
                    dr(c - range.C1) = Wb.Text(range.Cell(r, c))
                Next
                dt.Rows.Add(dr)
            Next
            Return dt
        End Function
        Public Function FindAll(text As String, type As ExcelFindType) As IRange()
            Dim found As New List(Of IRange)
            For Each row As IRow In Sheet
                For Each c In row.Cells
                    If Wb.Text(c).Contains(text) Then found.Add(New IRange(Me, c.RowIndex + 1, c.ColumnIndex + 1, c.RowIndex + 1, c.ColumnIndex + 1))
                Next
            Next
            Return If(found.Count = 0, Nothing, found.ToArray())
        End Function
        Public Sub Replace(oldText As String, newText As String)
            For Each row As IRow In Sheet
                For Each c In row.Cells
                    If c.CellType = CellType.String AndAlso c.StringCellValue.Contains(oldText) Then c.SetCellValue(c.StringCellValue.Replace(oldText, newText))
                Next
            Next
        End Sub
        ' Writes the used range as CSV; fields holding the separator, a quote, CR or LF are quoted.
        Public Sub SaveAs(path As String, separator As String, encoding As Encoding)
            Dim u = UsedRange, sb As New StringBuilder()
            For r = u.R1 To u.R2
                For c = u.C1 To u.C2
                    Dim t = Wb.Text(u.Cell(r, c))
                    If t.Contains(separator) OrElse t.IndexOfAny({""""c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then t = """" & t.Replace("""", """""") & """"
                    If c > u.C1 Then sb.Append(separator)
                    sb.Append(t)
                Next
                sb.Append(ControlChars.CrLf)
            Next
            File.WriteAllText(path, sb.ToString(), encoding)
        End Sub
        Public Sub SetDefaultColumnStyle(col As Integer, style As IStyle)
            Sheet.SetDefaultColumnStyle(col - 1, style.Style)
        End Sub
    End Class

    Public Class IRange
        Friend ReadOnly Ws As IWorksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Private Validation As RangeValidation

        Friend Sub New(ws As IWorksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            Me.Ws = ws : Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
        End Sub
        Default Public ReadOnly Property Item(address As String) As IRange
            Get
                Dim a = CellRangeAddress.ValueOf(address)
                Return New IRange(Ws, a.FirstRow + 1, a.FirstColumn + 1, a.LastRow + 1, a.LastColumn + 1)
            End Get
        End Property
        Default Public ReadOnly Property Item(row As Integer, col As Integer) As IRange
            Get
                Return New IRange(Ws, row, col, row, col)
            End Get
        End Property
        Default Public ReadOnly Property Item(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As IRange
            Get
                Return New IRange(Ws, row1, col1, row2, col2)
            End Get
        End Property
        ' The cell at 1-based (r, c), or Nothing; create makes it, with its column's default style.
        Friend Function Cell(r As Integer, c As Integer, Optional create As Boolean = False) As ICell
            Dim row = Ws.Sheet.GetRow(r - 1)
            If row Is Nothing Then If create Then row = Ws.Sheet.CreateRow(r - 1) Else Return Nothing
            Dim cl = row.GetCell(c - 1)
            If cl Is Nothing AndAlso create Then
                cl = row.CreateCell(c - 1)
                Dim cs = Ws.Sheet.GetColumnStyle(c - 1)
                If cs IsNot Nothing Then cl.CellStyle = cs
            End If
            Return cl
        End Function
        Public Property Value As String
            Get
                Return Ws.Wb.Text(Cell(R1, C1))
            End Get
            Set(value As String)
                ' Only the top-left cell is written, and always as a string cell, while XlsIO sets
                ' every cell of the range and turns numeric and date text into typed values.
                Cell(R1, C1, True).SetCellValue(value)
            End Set
        End Property
        Public ReadOnly Property LastRow As Integer
            Get
                Return R2
            End Get
        End Property
        Public Sub AutofitColumns()
            For c = C1 To C2
                Dim len = 0
                For r = R1 To R2
                    len = Math.Max(len, Ws.Wb.Text(Cell(r, c)).Length)
                Next
                ' The width is estimated from the character count of the shown text, not measured
                ' with the font as XlsIO does; a longest text of 10 characters gives (10 + 2) *
                ' 256 = 3072 units, and a column with no text keeps its width.
                If len > 0 Then Ws.Sheet.SetColumnWidth(c - 1, Math.Min(255, len + 2) * 256)
            Next
        End Sub
        Public ReadOnly Property CellStyle As New RangeStyle With {.Font = New RangeFont With {.Range = Me}}
        Public ReadOnly Property DataValidation As RangeValidation
            Get
                If Validation Is Nothing Then Validation = New RangeValidation With {.Range = Me}
                Return Validation
            End Get
        End Property
    End Class

    Public Class RangeStyle
        Public Font As RangeFont
    End Class

    Public Class RangeFont
        Friend Range As IRange
        ' True gives each existing cell a bold copy of its style, shared per source style; False does nothing.
        Public WriteOnly Property Bold As Boolean
            Set(value As Boolean)
                If Not value Then Return
                Dim wb = Range.Ws.Wb, b = wb.Book
                For r = Range.R1 To Range.R2
                    For c = Range.C1 To Range.C2
                        Dim cl = Range.Cell(r, c)
                        ' Cells that do not exist yet are skipped, so values written into the
                        ' range later are not bold, unlike XlsIO, which styles the whole range.
                        If cl Is Nothing Then Continue For
                        Dim src = cl.CellStyle, ns As ICellStyle = Nothing
                        If Not wb.BoldOf.TryGetValue(src.Index, ns) Then
                            Dim f = src.GetFont(b), nf = b.CreateFont()
                            nf.FontName = f.FontName : nf.FontHeight = f.FontHeight : nf.Color = f.Color
                            nf.IsItalic = f.IsItalic : nf.Underline = f.Underline : nf.IsBold = True
                            ns = b.CreateCellStyle()
                            ns.CloneStyleFrom(src)
                            ns.SetFont(nf)
                            wb.BoldOf(src.Index) = ns
                        End If
                        cl.CellStyle = ns
                    Next
                Next
            End Set
        End Property
    End Class

    Public Class RangeValidation
        Friend Range As IRange
        Public AllowType As ExcelDataType
        ' With AllowType User, adds a list validation whose items come from this formula.
        Public WriteOnly Property FirstFormula As String
            Set(value As String)
                ' AllowType must be User before this property is set: if it is set afterwards,
                ' nothing is added here, while XlsIO applies the two properties independently of
                ' order.
                If AllowType <> ExcelDataType.User Then Return
                Dim s = Range.Ws.Sheet, h = s.GetDataValidationHelper()
                Dim dv = h.CreateValidation(h.CreateFormulaListConstraint(value.TrimStart("="c)),
                    New CellRangeAddressList(Range.R1 - 1, Range.R2 - 1, Range.C1 - 1, Range.C2 - 1))
                dv.ShowErrorBox = True
                s.AddValidationData(dv)
            End Set
        End Property
    End Class
End Namespace

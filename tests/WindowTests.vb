Imports Npgsql
Imports NPOI.SS.UserModel
''' <summary>
''' The jobs of the Data Import Utility window, run as a user runs them, against the database and
''' the FTP server that setup.sh starts.
''' </summary>
Public Class WindowTests
    Implements IDisposable
    ''' <summary>
    ''' A new window is built for each test, since xUnit makes a new instance of this class per
    ''' test; the constructor shows it and Dispose closes it.
    ''' </summary>
    ReadOnly Window As DataImportUtility
    ''' <summary>
    ''' A fresh, randomly named temporary folder is created for each test instance. Workbook always
    ''' writes Data.xlsx here, so a second call in the same test overwrites the first file. The
    ''' template tests also write here.
    ''' </summary>
    ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
    ' Each test saves under its own entry date, so that it reads back only its own rows.
    ReadOnly EntryDate As Date = New Date(2000, 1, 1).AddDays(New Random().Next(100000))

    Shared Sub New()
        ' Under Mono the test domain's BaseDirectory lacks its closing "/", so the window looks
        ' for BaseDirectory + "NoExcel.ini" beside the output folder: put one there.
        IO.File.WriteAllText(AppDomain.CurrentDomain.BaseDirectory + "NoExcel.ini", "")
    End Sub

    Sub New()
        Program.ReadConfig()
        Window = New DataImportUtility
        Window.Show()
        Window.DateTimePicker_ENtryDate.Value = EntryDate
    End Sub

    ''' <summary>
    ''' Tests that call Window.Close themselves leave a disposed form behind, so the check keeps the
    ''' form from being closed a second time.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Window.IsDisposed Then Window.Close()
    End Sub

    ''' <summary>An .xlsx with a sheet per name and lines, a line's cells split at commas.</summary>
    Function Workbook(ByVal ParamArray Sheets() As Object) As String
        ' Sheets alternates a sheet name with that sheet's lines. For example,
        ' ("ItemOpeningStock", {…}, "Batch", {…}) yields two sheets in that order.
        Dim Path = IO.Path.Combine(Folder, "Data.xlsx")
        Dim Book As New NPOI.XSSF.UserModel.XSSFWorkbook()
        ' Step 2 visits only the names, at s = 0, 2, …, and each name's lines sit at s + 1. An
        ' odd-length argument list would therefore index past the end.
        For s = 0 To Sheets.Length - 1 Step 2
            Fill(Book.CreateSheet(Sheets(s)), Sheets(s + 1), 0)
        Next
        Using Stream = IO.File.Create(Path)
            Book.Write(Stream)
        End Using
        Return Path
    End Function

    ''' <summary>
    ''' FirstRow lets the template test append data below an existing header by passing 1. Each cell
    ''' that parses as a Double is stored as a number (120, or 85.5), and every other cell,
    ''' including an empty one, is stored as text.
    ''' </summary>
    Shared Sub Fill(ByVal Sheet As ISheet, ByVal Lines() As String, ByVal FirstRow As Integer)
        For r = 0 To Lines.Length - 1
            Dim Row = Sheet.CreateRow(FirstRow + r)
            Dim Cells = Lines(r).Split(","c)
            For c = 0 To Cells.Length - 1
                Dim Number As Double
                If Double.TryParse(Cells(c), Number) Then Row.CreateCell(c).SetCellValue(Number) Else Row.CreateCell(c).SetCellValue(Cells(c))
            Next
        Next
    End Sub

    Function Scalar(ByVal Sql As String) As Object
        Using Con = New Class_Data("").Open(), Cmd As New NpgsqlCommand(Sql, Con)
            Cmd.Parameters.AddWithValue("entrydate", NpgsqlTypes.NpgsqlDbType.Date, EntryDate)
            Return Cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Browse (keeping the variant) and Import of Path, answering the messages after.</summary>
    Function Import(ByVal FormName As String, ByVal Path As String, ByVal ParamArray Replies() As DialogResult) As Dialogs
        ' For Browse, the first modal is cancelled and the second receives the file path. The
        ' empty Messages check then proves that no message box appeared while loading.
        Window.FormName = FormName
        Using Browse As New Dialogs(Dialogs.Reply(DialogResult.Cancel), Dialogs.Pick(Path))
            Window.Button_Browse.PerformClick()
            Assert.Empty(Browse.Messages)
        End Using
        ' The replies answer the Import's message boxes in order, and any further dialog is
        ' cancelled. PerformClick returns only after the modals have closed, so the timer is
        ' stopped right away, but Messages is still read afterwards.
        Dim Answers = New Dialogs(Replies.Select(Function(r) Dialogs.Reply(r)).ToArray())
        Window.Button_Import.PerformClick()
        Answers.Dispose()
        Return Answers
    End Function

    ''' <summary>
    ''' The header is followed by four rows. The tests expect ITM999 to be the single rejected row
    ''' and the other three to be saved.
    ''' </summary>
    Shared ReadOnly GoodAndBad As String() = {"ItemCode,Qty,Rate", "ITM001,5,120", "ITM999,1,10", "ITM002,3,85.5", "ITM003,7,40"}

    <Fact>
    Sub Start_fills_the_branches()
        Assert.Equal(2, Window.ComboBox_Branch.Items.Count)
        Assert.Equal(1, Window.ComboBox_Branch.SelectedValue)
    End Sub

    <Fact>
    Sub Browse_offers_the_batch_variant_and_reads_both_sheets()
        ' The Batch sheet is read along with the main sheet, but the grid counts only the main
        ' sheet's two data rows. The answer's parameter is typed OpeningStock, so any other first
        ' modal throws a cast error; Dialogs records that error, and the Empty assertion fails.
        Dim Path = Workbook("ItemOpeningStockBatch", {"ItemCode,Qty,Rate", "ITM001,5,120", "ITM002,3,85"}, "Batch", {"ItemCode,BatchNo,Qty", "ITM001,B1,5"})
        Window.FormName = "ItemOpeningStock"
        Using Answers As New Dialogs(Sub(Dialog As OpeningStock)
                                         Dialog.RadioButton_Batch.Checked = True
                                         Dialog.Button_OK.PerformClick()
                                     End Sub, Dialogs.Pick(Path))
            Window.Button_Browse.PerformClick()
            Assert.Empty(Answers.Messages)
        End Using
        Assert.Equal("ItemOpeningStockBatch", Window.Label_FormName.Text)
        Assert.Equal(2, Window.DataGridView_ImportData.Rows.Count)
    End Sub

    <Fact>
    Sub Dialogs_change_the_form_only_on_OK()
        ' The three answers cover two Browse clicks. The first click gets the AddressAttribute
        ' choice and the file pick. The second gets an OpeningStock dialog that is closed rather
        ' than OK'd, its file dialog is cancelled because no answers remain, and the label must
        ' keep ItemOpeningStockBatch.
        Dim Path = Workbook("StateMaster", {"StateName,CountryName", "Goa,India", "Gandaki,Nepal"})
        Window.FormName = "CountryMaster"
        Using Answers As New Dialogs(Sub(Dialog As AddressAttribute)
                                         Dialog.ComboBox_FormName.SelectedItem = "StateMaster"
                                         Dialog.Button_OK.PerformClick()
                                     End Sub, Dialogs.Pick(Path), Sub(Dialog As OpeningStock) Dialog.Close())
            Window.Button_Browse.PerformClick()
            Assert.Equal("StateMaster", Window.Label_FormName.Text)
            Assert.Equal(2, Window.DataGridView_ImportData.Rows.Count)
            Window.FormName = "ItemOpeningStockBatch"
            Window.Button_Browse.PerformClick()
            Assert.Equal("ItemOpeningStockBatch", Window.Label_FormName.Text)
        End Using
    End Sub

    <Fact>
    Sub Import_shows_the_bad_row_and_saves_the_good_rows()
        ' Yes continues past the invalid rows, and OK dismisses the completion message.
        Dim Answers = Import("ItemOpeningStock", Workbook("ItemOpeningStock", GoodAndBad), DialogResult.Yes, DialogResult.OK)
        Assert.Equal({"Some records not valid! Do you want to Continue?", "Completed. Export the log for more details!"}, Answers.Messages)
        Assert.Equal(1, Window.DataGridView_Log.Rows.Count)
        Assert.Contains("ITM999", CStr(Window.DataGridView_Log.Rows(0).Cells("Log").Value))
        ' Three of the four rows were saved, and none of them is the rejected ITM999.
        Assert.Equal(3L, Scalar("SELECT count(*) FROM openingstock WHERE entrydate = @entrydate AND itemcode <> 'ITM999'"))
    End Sub

    <Theory>
    <InlineData("ItemOpeningStock", "Other", "ItemCode,Qty,Rate|ITM001,5,120", "Couldn't load !")>
    <InlineData("ItemOpeningStock", "ItemOpeningStock", "ItemCode,Qty|ITM001,5", "Excel column count should be same as given structure!")>
    <InlineData("ItemOpeningStock", "ItemOpeningStock", "ItemCode,Rate,Qty|ITM001,120,5", "Column Mismatched Near:Qty and Rate")>
    <InlineData("ItemOpeningStock", "ItemOpeningStock", "ItemCode,Qty,Rate", "Excel main sheet is empty.")>
    <InlineData("ItemOpeningStockBatch", "ItemOpeningStockBatch", "ItemCode,Qty,Rate|ITM001,5,120", "Excel sheet is empty!")>
    Sub Import_refuses_a_workbook_unlike_the_structure(ByVal FormName As String, ByVal Sheet As String, ByVal Lines As String, ByVal Message As String)
        ' In the InlineData, "|" separates the lines, so "ItemCode,Qty|ITM001,5" becomes a header
        ' and one row. Each case also adds a Batch sheet that holds only a header. Only Browse's
        ' two modals are answered; every message box after that is cancelled, and nothing may be
        ' saved.
        Dim Path = Workbook(Sheet, Lines.Split("|"c), "Batch", {"ItemCode,BatchNo,Qty"})
        Window.FormName = FormName
        Using Answers As New Dialogs(Dialogs.Reply(DialogResult.Cancel), Dialogs.Pick(Path))
            Window.Button_Browse.PerformClick()
            Window.Button_Import.PerformClick()
            Assert.Contains(Answers.Messages, Function(m) m.Contains(Message))
        End Using
        Assert.Equal(0L, Scalar("SELECT count(*) FROM openingstock WHERE entrydate = @entrydate"))
    End Sub

    <Fact>
    Sub Export_log_writes_the_rejections_beside_the_import_file()
        ' Replying No to the invalid-rows question stops the import, so the log holds the
        ' rejection while the table stays empty.
        Import("ItemOpeningStock", Workbook("ItemOpeningStock", GoodAndBad), DialogResult.No)
        Using Answers As New Dialogs(Dialogs.Reply(DialogResult.No))
            Window.Button_Export.PerformClick()
            ' The log path is taken as the fourth space-separated word of the single message, with
            ' the trailing period removed, so this assumes the path contains no space.
            Dim LogFile = Answers.Messages.Single().Split(" "c)(3).TrimEnd("."c)
            Assert.Contains("ITM999", IO.File.ReadAllText(LogFile))
        End Using
        Assert.Equal(0L, Scalar("SELECT count(*) FROM openingstock WHERE entrydate = @entrydate"))
    End Sub

    <Fact>
    Sub Close_saves_the_workbook_without_new_lines_and_deletes_the_CSVs()
        ' The ticks make the country name unique to this test. The embedded line feed is expected
        ' to reach both the database and the saved workbook as a plain space.
        Dim Country = "New" + vbLf + "Land" + EntryDate.Ticks.ToString()
        Dim Path = Workbook("CountryMaster", {"CountryName", Country, "Old Land" + EntryDate.Ticks.ToString()})
        Window.CheckBox_NewLine.Checked = True
        Dim Answers = Import("CountryMaster", Path, DialogResult.OK)
        Assert.Equal({"Completed. Export the log for more details!"}, Answers.Messages)
        ' The CSVs are listed before the window is closed, because closing it is what should
        ' delete them.
        Dim CSVs = IO.Directory.GetFiles(IO.Path.GetDirectoryName(DataImportUtility.ERPSharedPath)).Where(Function(f) f.StartsWith(DataImportUtility.ERPSharedPath + "\CountryMaster__")).ToArray()
        Window.Close()
        Assert.Equal(1L, Scalar("SELECT count(*) FROM country WHERE countryname = 'New Land" + EntryDate.Ticks.ToString() + "'"))
        Assert.NotEmpty(CSVs)
        Assert.All(CSVs, Sub(CSV) Assert.False(IO.File.Exists(CSV)))
        Using Stream = IO.File.OpenRead(Path)
            Assert.Equal("New Land" + EntryDate.Ticks.ToString(), WorkbookFactory.Create(Stream).GetSheetAt(0).GetRow(1).GetCell(0).StringCellValue)
        End Using
    End Sub

    <Fact>
    Sub FTP_moves_the_CSVs_and_the_log_through_the_FTP_server()
        ' IsFTPDataImport is a Shared field, so it changes the setting for the whole class. Start
        ' is set one second back so that files written within the same second as the import still
        ' pass the time filter.
        DataImportUtility.IsFTPDataImport = True
        Dim Start = Now.AddSeconds(-1)
        Dim Answers = Import("ItemOpeningStock", Workbook("ItemOpeningStock", GoodAndBad), DialogResult.Yes, DialogResult.OK)
        Assert.Equal(2, Answers.Messages.Count)
        ' Remote is the local folder into which the FTP server places uploaded files. It is listed
        ' before the window is closed, and after closing those files must be gone.
        Dim Remote = DataImportUtility.LinuxDir + DataImportUtility.FTPDir + "/0/"
        Dim Uploaded = IO.Directory.GetFiles(Remote, "ItemOpeningStock__*.csv").Where(Function(f) IO.File.GetLastWriteTime(f) >= Start).ToArray()
        Assert.Equal(3L, Scalar("SELECT count(*) FROM openingstock WHERE entrydate = @entrydate"))
        Using Export As New Dialogs(Dialogs.Reply(DialogResult.No))
            Window.Button_Export.PerformClick()
            Assert.Contains("ITM999", IO.File.ReadAllText(Export.Messages.Single().Split(" "c)(3).TrimEnd("."c)))
        End Using
        Window.Close()
        Assert.NotEmpty(Uploaded)
        Assert.All(Uploaded, Sub(CSV) Assert.False(IO.File.Exists(CSV)))
    End Sub

    <Fact>
    Sub A_failed_FTP_upload_imports_from_the_shared_path()
        ' With a wrong password the upload fails. That costs one extra reply: OK to the failure
        ' message, before Yes and OK answer the normal import.
        DataImportUtility.IsFTPDataImport = True
        DataImportUtility.FTPPwd = "wrong"
        Dim Answers = Import("ItemOpeningStock", Workbook("ItemOpeningStock", GoodAndBad), DialogResult.OK, DialogResult.Yes, DialogResult.OK)
        Assert.Equal("FTP upload failed, contact IT.", Answers.Messages(0))
        Assert.Equal(3L, Scalar("SELECT count(*) FROM openingstock WHERE entrydate = @entrydate"))
    End Sub

    <Fact>
    Sub CreateStructure_writes_a_template_that_fills_and_imports()
        ' The path is picked without an extension, and the file that gets written is Template +
        ' ".xls". The four answers are, in order: the batch variant, Yes to create a new file, the
        ' save path, and OK to the success message.
        Dim Template = IO.Path.Combine(Folder, "Template")
        Using Answers As New Dialogs(Sub(Dialog As OpeningStock)
                                         Dialog.RadioButton_Batch.Checked = True
                                         Dialog.Button_OK.PerformClick()
                                     End Sub, Dialogs.Reply(DialogResult.Yes), Dialogs.Pick(Template), Dialogs.Reply(DialogResult.OK))
            Assert.True(Window.CreateStructure("ItemOpeningStock"))
        End Using
        Dim Book As IWorkbook
        Using Stream = IO.File.OpenRead(Template + ".xls")
            Book = WorkbookFactory.Create(Stream)
        End Using
        ' Row 2 is the third item in PreData's GA column, so GA1:GA3 holds ITM001 to ITM003. The
        ' Batch sheet validates against that list and against the main sheet's A2:A10000.
        Assert.Equal({"ItemOpeningStockBatch", "Batch", "PreData"}, Enumerable.Range(0, Book.NumberOfSheets).Select(Function(i) Book.GetSheetName(i)))
        Assert.Equal("ITM003", Book.GetSheet("PreData").GetRow(2).GetCell(NPOI.SS.Util.CellReference.ConvertColStringToIndex("GA")).StringCellValue)
        Assert.Equal({"PreData!$GA$1:$GA$3", "ItemOpeningStockBatch!$A$2:$A$10000"}.OrderBy(Function(f) f), Book.GetSheet("Batch").GetDataValidations().Select(Function(v) v.ValidationConstraint.Formula1).OrderBy(Function(f) f))
        ' Fill starts at row 1, leaving the template's headers in place. The three batch lines are
        ' the three rows counted at 282.
        Fill(Book.GetSheet("ItemOpeningStockBatch"), {"ITM001,5,120", "ITM002,3,85"}, 1)
        Fill(Book.GetSheet("Batch"), {"ITM001,B1,2", "ITM001,B2,3", "ITM002,B3,3"}, 1)
        Using Stream = IO.File.Create(Template + ".xls")
            Book.Write(Stream)
        End Using
        Assert.Equal({"Completed. Export the log for more details!"}, Import("ItemOpeningStockBatch", Template + ".xls", DialogResult.OK).Messages)
        Assert.Equal(3L, Scalar("SELECT count(*) FROM openingstockbatch WHERE entrydate = @entrydate"))
    End Sub

    <Fact>
    Sub CreateStructureAsyn_writes_one_template_from_the_window_thread()
        Dim Template = IO.Path.Combine(Folder, "Template")
        Using Answers As New Dialogs(Sub(Dialog As AddressAttribute) Dialog.Button_OK.PerformClick(), Dialogs.Reply(DialogResult.Yes), Dialogs.Pick(Template), Dialogs.Reply(DialogResult.OK))
            ' The loop pumps Windows messages on this thread so that the timer and the window's
            ' queued work can run. It ends once two message boxes have been seen and only the
            ' window is still open, or after 10 seconds.
            Assert.True(Window.CreateStructureAsyn("CountryMaster"))
            Dim Until = Now.AddSeconds(10)
            Do Until Now > Until OrElse (Answers.Messages.Count = 2 AndAlso Application.OpenForms.Count = 1)
                Application.DoEvents()
            Loop
            Assert.Equal({"Do you want to create new file?", "Structure file created sucessfully!" + vbNewLine + "Path : " + Template + vbNewLine + "Sheet : CountryMaster"}, Answers.Messages)
        End Using
        Assert.True(IO.File.Exists(Template + ".xls"))
    End Sub
End Class

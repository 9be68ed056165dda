' Turns spreadsheets into data imports for the business layer and builds blank template workbooks
' for them. Browse picks a workbook and loads each sheet named after a table of the layout from
' ObjB.FieldCreate into DSExcel. Import checks those sheets against the layout, writes each one as
' CSV to ERPSharedPath, can upload them by FTP, and hands the path of the first CSV to
' ObjB.InsertData; Export then fetches the log file of that run. Workbooks go through Excel
' automation or Syncfusion XlsIO, chosen once in the constructor by NoExcel. Import relies on
' DSMain, DSExcel and TotalDT left by Browse, and CreateStructure builds the template with the
' same sheet names plus a PreData sheet of lookup lists.
Imports System.IO
Imports System.Text
Imports WinSCP
Public Class DataImportUtility
    ''' <summary>
    ''' Selects the query and layout passed to ObjB. The OpeningStock and AddressAttribute dialogs
    ''' may replace it with a variant name, and every later step uses the replaced value.
    ''' </summary>
    Public FormName As String
    ''' <summary>
    ''' Lookup tables from PreMasterCreate. Column 1 of each holds the list values, and its column
    ''' name tells which layout column gets list validation.
    ''' </summary>
    Dim DSPre As DataSet
    ''' <summary>
    ''' Layout tables, one per sheet: table names are the sheet names, columns are the expected
    ''' headers, and rows carry default values written into templates. Table i here is paired with
    ''' table i of DSExcel.
    ''' </summary>
    Dim DSMain As DataSet
    ''' <summary>
    ''' Sheet contents read at Browse, in the same order and with the same table names as DSMain.
    ''' </summary>
    Dim DSExcel As DataSet
    Dim DV As DataView
    Dim FilePath As String
    ''' <summary>
    ''' Receives the return value of the second InsertData call in Import.
    ''' </summary>
    Dim Count As Long
    Private ObjD As New Class_Data("")
    Private ObjB As New Class_Business
    Dim ObjExcel As Microsoft.Office.Interop.Excel.Application
    Dim ObjWorkBook As Microsoft.Office.Interop.Excel.Workbook
    Dim ObjWorkSheet As Microsoft.Office.Interop.Excel.Worksheet
    Dim ObjSaveD As System.Windows.Forms.SaveFileDialog
    Dim ObjOpenD As System.Windows.Forms.OpenFileDialog

    ''' <summary>
    ''' Suffix ending in ".csv" shared by all CSVs of one Import, so each file is named
    ''' TableName__FileTime. FTPUpload rebuilds the same names from it.
    ''' </summary>
    Dim FileTime As String = ""
    ''' <summary>
    ''' Set once in the constructor: True selects Syncfusion XlsIO, False selects Excel automation.
    ''' </summary>
    Dim NoExcel As Boolean = False 'its not excel file so we directly process next 
    Dim ObjExcelEngine_S As Syncfusion.XlsIO.ExcelEngine
    Dim ObjIWorkBook_S As Syncfusion.XlsIO.IWorkbook
    Dim ObjWorkSheet_S As Syncfusion.XlsIO.IWorksheet
    Dim ObjStyle_S As Syncfusion.XlsIO.IStyle

    ''' <summary>
    ''' Path later given to InsertData. Export reuses it to derive the log path by swapping ".csv"
    ''' for "_Log.csv".
    ''' </summary>
    Dim StrFilePath As String = ""
    ''' <summary>
    ''' Every CSV name written by Import in this session. DeleteFile removes them locally and over
    ''' FTP when the form closes. Entries are never taken out, so repeated imports keep adding
    ''' names.
    ''' </summary>
    Dim AllFileName As New List(Of String)
    Dim AllFileName2 As New List(Of String)
    ''' <summary>
    ''' Name of the first sheet's CSV, from which Export derives the log file name.
    ''' </summary>
    Dim FileName As String
    ''' <summary>
    ''' Number of layout tables, fixed at Browse. Import loops over it, so Import needs a Browse
    ''' first.
    ''' </summary>
    Dim TotalDT As Int32

    ''' <summary>
    ''' Branch and user passed to the ObjB calls. They are shared, so one assignment applies to
    ''' every instance of the form.
    ''' </summary>
    Public Shared BranchID As String = "1"
    Public Shared UserID As String = "2"

    '--Change 21Nov2018
    Public Shared IsFTPDataImport As Boolean = False
    ''' <summary>
    ''' Connection settings used by FTPUpload, FTPDownLoad and FTPDelete, which run only when
    ''' IsFTPDataImport is True.
    ''' </summary>
    Public Shared FTPURL As String = "10.10.22.201"
    Public Shared FTPUserName As String = "ftpuser1"
    Public Shared FTPPwd As String = "<FTP_PASSWORD>"
    Public Shared FTPPort As Int32 = 21
    '--change 06Jan2019
    Public Shared ERPClientId As Int32 = 0
    ''' <summary>
    ''' Remote files go under FTPDir/ERPClientId, and LinuxDir followed by that path is the path
    ''' Import hands to InsertData after an upload. ERPSharedPath is the local folder that receives
    ''' the CSVs and logs.
    ''' </summary>
    Public Shared FTPDir As String = "/FenvoRa_DataImport"
    Public Shared LinuxDir As String = "/home/ftpuser1"
    Public Shared ERPSharedPath As String = ""
    '--Change 25022021
    Public Shared Setting653 As Boolean = False
    ''' <summary>
    ''' Loads the chosen workbook into DSExcel, one DataTable per layout table, and shows the first
    ''' one in the grid.
    ''' </summary>
    Private Sub Button_Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Browse.Click
        Try
            ' Switches to the data tab so the grid filled below is visible.
            TabControl_Import.SelectedIndex = 0
            Select Case FormName
                ' Stock forms and address masters first open a dialog that may change FormName.
                ' The layout loaded below therefore belongs to the variant picked there.
                Case "ItemOpeningStock", "ItemOpeningStockBatch", "ItemOpeningStockSerial", "ItemOpeningStockBatchSerial", "StageOpeningStock", "StageOpeningStockBatch", "StageOpeningStockSerial", "StageOpeningStockBatchSerial", "StagePhysicalStockBatch", "StagePhysicalStockSerial", "StagePhysicalStockBatchSerial", "StagePhysicalStock", "StorePhysicalStockBatch", "StorePhysicalStockSerial", "StorePhysicalStockBatchSerial", "StorePhysicalStock", "StockJournalStock", "StockJournalStockBatch", "StockJournalStockSerial", "StockJournalStockBatchSerial", "StageJournalStock", "StageJournalStockBatch", "StageJournalStockSerial", "StageJournalStockBatchSerial", "RackStorePhysicalStockBatch"
                    Dim ObjOpeningstock = New OpeningStock
                    ObjOpeningstock.setting653 = Setting653
                    ObjOpeningstock.FormName = FormName
                    ObjOpeningstock.ShowDialog()
                    FormName = ObjOpeningstock.FormName
                Case "CountryMaster", "StateMaster", "CityMaster"
                    Dim ObjAddress = New AddressAttribute
                    ObjAddress.FormName = FormName
                    ObjAddress.ShowDialog()
                    FormName = ObjAddress.FormName

            End Select
            Label_FormName.Text = FormName

            ObjOpenD = New System.Windows.Forms.OpenFileDialog
            ObjOpenD.Filter = "All|*.xlsx;*.xls;*.xlsm;*.xltx;*.xltm|Xlsx|*.xlsx|Xls|*.xls"

            If ObjOpenD.ShowDialog = Windows.Forms.DialogResult.OK Then

                TextBox_Path.Text = ObjOpenD.FileName
                FilePath = TextBox_Path.Text

                ' A fresh DataSet each time, so tables from an earlier Browse never mix by index
                ' with this file's tables.
                DSExcel = Nothing
                DSExcel = New DataSet


                ' LoadQuery runs before FieldCreate for the same FormName. The number of returned
                ' tables decides how many sheets are read.
                ObjB.LoadQuery(FormName)
                DSMain = ObjB.FieldCreate(FormName, "Export", BranchID, UserID, "1")
                TotalDT = DSMain.Tables.Count

                If NoExcel Then 'its not excel file so we directly process next 

                    ' XlsIO opens the file in memory without Excel being installed.
                    ObjExcelEngine_S = New Syncfusion.XlsIO.ExcelEngine
                    With ObjExcelEngine_S.Excel
                        .DefaultVersion = Syncfusion.XlsIO.ExcelVersion.Excel2007
                    End With
                    ObjIWorkBook_S = ObjExcelEngine_S.Excel.Workbooks.Open(TextBox_Path.Text)
                Else

                    ' The Excel of an earlier Browse is quit before a new one starts.
                    If Not IsNothing(ObjExcel) Then
                        ' With alerts off, Quit does not stop on a save prompt.
                        ObjExcel.DisplayAlerts = False
                        ObjExcel.Quit()
                    End If
                    ObjExcel = New Microsoft.Office.Interop.Excel.Application
                    ' The workbook stays open in this Excel instance, and Import later saves its
                    ' sheets as CSV from it.
                    ObjWorkBook = ObjExcel.Workbooks.Open(FilePath)

                End If

                For i As Integer = 0 To TotalDT - 1 ' i = 0 Excel sheet, i = 1 Pre Master List
                    If NoExcel Then 'its not excel file so we directly process next 
                        ' Sheets are looked up by table name, so a missing or renamed sheet throws
                        ' and lands in the Catch.
                        ObjWorkSheet_S = ObjIWorkBook_S.Worksheets.Item(DSMain.Tables(i).TableName)
                        ' Compares the last row counted with formatting and the last row counted
                        ' without it. Example: if LastRow is 120 and data ends at 100, rows 101 to
                        ' 120 (20 rows) are deleted, so the exported table has no blank trailing
                        ' rows.
                        Dim LastRow As Int32 = ObjWorkSheet_S.UsedRange.LastRow
                        ObjWorkSheet_S.UsedRangeIncludesFormatting = False
                        Dim NewRowCount As Int32 = ObjWorkSheet_S.UsedRange.LastRow
                        If LastRow > NewRowCount Then
                            ObjWorkSheet_S.DeleteRow(NewRowCount + 1, LastRow - NewRowCount)
                        End If
                        ' The first used row becomes the column names and the rest become data
                        ' rows.
                        DSExcel.Tables.Add(ObjWorkSheet_S.ExportDataTable(ObjWorkSheet_S.UsedRange, Syncfusion.XlsIO.ExcelExportDataTableOptions.ColumnNames))
                        ' Renamed so DSExcel tables carry the same names as DSMain tables.
                        DSExcel.Tables(i).TableName = DSMain.Tables(i).TableName
                    Else

                        If i = 0 Then
                            ' Opens a connection to the file once, before the first sheet is read
                            ' through ObjB.ImportFromExcel. If it fails, Browse stops and DSExcel
                            ' stays empty.
                            If Not ObjD.OLOpen(TextBox_Path.Text) Then
                                MsgBox("Couldn't connect with excel! Go with NoExcel!")
                                Exit Sub
                            End If
                        End If
                        DSExcel.Tables.Add(ObjB.ImportFromExcel(DSMain.Tables(i).TableName, "Import"))
                        DSExcel.Tables(i).TableName = DSMain.Tables(i).TableName


                    End If

                Next

                ' Only the first sheet is shown; the other sheets stay in DSExcel.
                DataGridView_ImportData.DataSource = DSExcel.Tables(0)

            End If
        Catch ex As Exception

            ' The error is logged and shown, and DSExcel may be only partly filled.
            ObjB.WriteLog(ex, "")
            MsgBox("Couldn't load !" + vbNewLine + ex.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Checks the loaded sheets against the layout, writes them as CSV, and calls InsertData twice
    ''' with GetLog in between.
    ''' </summary>
    Private Sub Button_Import_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Import.Click
        Try
            ' Export stays disabled until this run completes or GetLog finds log rows.
            Button_Export.Enabled = False
            '---Change 09Jan19--For this user can able to change to the imported file
            If Not System.IO.File.Exists(TextBox_Path.Text) Then
                MsgBox("File not exists.")
                Exit Sub
            End If

            ' All CSVs are written to ERPSharedPath, so nothing can run without it.
            If Not System.IO.Directory.Exists(ERPSharedPath) Then
                MsgBox("DataBase shared path not available!")
                Exit Sub
            End If

            ' One suffix for the whole run, so every sheet's CSV of this import ends with the same
            ' FileTime.
            FileTime = Format(Now(), "ddMMMyyyHHmmss") + ".csv"
            ' DSExcel comes from Browse. Without a Browse this line throws and the Catch reports
            ' it.
            If DSExcel.Tables(0).Rows.Count <= 0 Then MsgBox("Excel main sheet is empty.") : Exit Sub

            For i As Integer = 0 To TotalDT - 1 ' i = 0 Excel sheet, i = 1 Pre Master List
                If NoExcel Then 'its not excel file so we directly process next 
                    ObjWorkSheet_S = ObjIWorkBook_S.Worksheets.Item(DSMain.Tables(i).TableName)
                    ' With the box checked, LF and CR characters in text cells become spaces
                    ' before the CSV is written, so each record stays on one CSV line. The Finally
                    ' saves the workbook, so the change also reaches the source file.
                    If CheckBox_NewLine.Checked = True Then
                        Dim FoundRanges() As Syncfusion.XlsIO.IRange
                        FoundRanges = ObjWorkSheet_S.FindAll(vbLf, Syncfusion.XlsIO.ExcelFindType.Text)
                        ObjWorkSheet_S.Replace(vbLf, " ")

                        '--change 07Jan2019
                        FoundRanges = ObjWorkSheet_S.FindAll(vbCr, Syncfusion.XlsIO.ExcelFindType.Text)
                        ObjWorkSheet_S.Replace(vbCr, " ")

                        FoundRanges = ObjWorkSheet_S.FindAll(vbLf, Syncfusion.XlsIO.ExcelFindType.Text)
                        ObjWorkSheet_S.Replace(vbLf, " ")
                    End If

                Else
                    ' On the Excel path the sheet is only selected here and is saved as CSV below.
                    ObjWorkSheet = ObjWorkBook.Worksheets.Item(DSMain.Tables(i).TableName)
                End If

                ' The sheet must match the layout exactly: first the column count, then each name
                ' at the same position. Example: layout A,B,C against sheet A,C,B fails at index 1
                ' and reports "B and C".
                If Not DSMain.Tables(i).Columns.Count = DSExcel.Tables(i).Columns.Count Then
                    MsgBox("Excel column count should be same as given structure!" + vbNewLine + "Expected Column Count:" & DSMain.Tables(i).Columns.Count & " Excel(" + DSMain.Tables(i).TableName + ") Column Count:" & DSExcel.Tables(i).Columns.Count)
                    Exit Sub
                End If

                For IntCol As Integer = 0 To DSMain.Tables(i).Columns.Count - 1

                    If DSMain.Tables(i).Columns(IntCol).ColumnName() <> DSExcel.Tables(i).Columns(IntCol).ColumnName() Then
                        MsgBox("Excel column order and column name should be same as given structure!" + vbNewLine + "Column Mismatched Near:" + DSMain.Tables(i).Columns(IntCol).ColumnName() + " and " + DSExcel.Tables(i).Columns(IntCol).ColumnName())
                        Exit Sub
                    End If

                Next

                ' A sheet with no rows stops the run. CSVs already written for earlier sheets
                ' remain listed in AllFileName for cleanup at close.
                If DSExcel.Tables(i).Rows.Count <= 0 Then MsgBox("Excel sheet is empty!") : Exit Sub
                StrFilePath = ERPSharedPath + "\" + DSMain.Tables(i).TableName + "__" + FileTime
                ' Recorded so DeleteFile can remove the file when the form closes.
                AllFileName.Add(DSMain.Tables(i).TableName + "__" + FileTime)
                If NoExcel Then
                    ' XlsIO writes the sheet comma-separated in UTF-8.
                    ObjWorkSheet_S.SaveAs(StrFilePath, ",", Encoding.UTF8)
                Else
                    ' Excel's CSV format holds only this sheet.
                    ObjWorkSheet.SaveAs(StrFilePath, FileFormat:=Microsoft.Office.Interop.Excel.XlFileFormat.xlCSV)
                End If

            Next

            '---Change 10Jan2019 for same file Name
            FileName = DSMain.Tables(0).TableName + "__" + FileTime
            ' Only the first sheet's CSV path is passed on. The other CSVs sit beside it with the
            ' same FileTime suffix.
            StrFilePath = ERPSharedPath + "\" + FileName
            ' In FTP mode the path becomes the server-side path of the uploaded file. If the
            ' upload fails, only a message is shown, StrFilePath keeps the shared-folder path, and
            ' the import goes on.
            If IsFTPDataImport Then
                If FTPUpload() Then
                    StrFilePath = LinuxDir + FTPDir + "/" + ERPClientId.ToString + "/" + FileName
                Else
                    MsgBox("FTP upload failed, contact IT.")

                End If

            End If

            ' The first call runs with the flag pair False/True and its result is not kept. GetLog
            ' then reads the log for FormName, and the second call with True/False runs only if
            ' that log is empty or the user agrees to continue.
            ObjB.InsertData(Nothing, FormName, ComboBox_Branch.SelectedValue, StrFilePath, DateTimePicker_ENtryDate.Value, False, True, UserID)


            If GetLog(FormName) Then
                Count = ObjB.InsertData(Nothing, FormName, ComboBox_Branch.SelectedValue, StrFilePath, DateTimePicker_ENtryDate.Value, True, False, UserID)
            Else
                Exit Sub
            End If

            MsgBox("Completed. Export the log for more details!")

            Button_Export.Enabled = True
        Catch ex As Exception

            ObjB.WriteLog(ex, "")

            ' Known substrings of the exception message are mapped to hints, and the first
            ' matching branch wins.
            If ex.Message.Contains("Blank") Or ex.Message.Contains("Miss") Then
                MsgBox("Couldn't Import!" + vbNewLine + "Excel contains some blank space please remove or create new structure!")

            ElseIf ex.Message.Contains("UnQuoted") Or ex.Message.Contains("New Line") Then
                MsgBox("Couldn't Import!" + vbNewLine + "Excel contains new lines(\n) in between the text, please remove!")
            ElseIf ex.Message.Contains("not recognized") Or ex.Message.Contains("New Line") Then
                MsgBox("Couldn't Import!" + vbNewLine + "File may corrupted, due to modify the column. Create new structure and try again.")
            Else

                MsgBox("Couldn't Import!" + vbNewLine + ex.Message)

            End If
        Finally

            ' Saving keeps the newline replacements and trimmed rows in the source file. The Excel
            ' workbook is marked saved so a later Quit does not prompt.
            If Not IsNothing(ObjIWorkBook_S) Then
                ObjIWorkBook_S.Save()
            End If

            If Not IsNothing(ObjExcel) Then
                ObjExcel.DisplayAlerts = False
                ObjWorkBook.Saved = True
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Fills the log grid from FieldCreate "Log". An empty log returns True without asking;
    ''' otherwise it enables Export, shows the log tab and returns the user's Yes/No answer. Errors
    ''' are logged and rethrown to Import's Catch.
    ''' </summary>
    Private Function GetLog(ByVal FormName As String) As Boolean
        Try
            With DataGridView_Log
                .DataSource = ObjB.FieldCreate(FormName, "Log", "", BranchID, UserID).Tables(0)
                ' The returned table must have a column named "Log", or this line throws.
                .Columns("Log").DefaultCellStyle.ForeColor = Color.Red
                If .Rows.Count > 0 Then
                    Button_Export.Enabled = True
                    DataGridView_ImportData.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                    TabControl_Import.SelectedIndex = 1
                    If MsgBox("Some records not valid! Do you want to Continue?", MsgBoxStyle.YesNo, "Confirm") = MsgBoxResult.Yes Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return True
                End If


            End With

        Catch EX As Exception
            ObjB.WriteLog(EX, "")
            Throw EX
        End Try
    End Function


    ''' <summary>
    ''' Removes every CSV named in AllFileName from the shared folder and, in FTP mode, their
    ''' uploaded copies. Errors are only logged, so closing the form goes on.
    ''' </summary>
    Private Sub DeleteFile()
        Try

            For Count As Integer = 0 To AllFileName.Count - 1
                If File.Exists(ERPSharedPath + "\" + AllFileName.Item(Count)) Then
                    File.Delete(ERPSharedPath + "\" + AllFileName.Item(Count))
                End If

            Next
            If IsFTPDataImport Then
                FTPDelete()
            End If

        Catch ex As Exception
            ObjB.WriteLog(ex, "")
        End Try


    End Sub

    ''' <summary>
    ''' Queues CreateStructure and returns True once it is queued, before the structure exists. The
    ''' Try covers only the scheduling; the task's result and any exception it throws stay on the
    ''' task, which is not kept.
    ''' </summary>
    Public Function CreateStructureAsyn(ByVal PFormName As String) As Boolean


        Try


            ' FromCurrentSynchronizationContext runs the work on the caller's context, so the
            ' dialogs in CreateStructure run on the UI thread. The caller must have a
            ' synchronization context.
            Task.Factory.StartNew(Of Boolean)(Function(state)

                                                  Return CreateStructure(PFormName)

                                              End Function, "", Threading.CancellationToken.None, TaskCreationOptions.None, TaskScheduler.FromCurrentSynchronizationContext())

            Return True

        Catch ex As Exception
            ObjB.WriteLog(ex, "")
            Throw ex

        End Try


    End Function


    ''' <summary>
    ''' Builds a template workbook for PFormName: one sheet per layout table with headers and
    ''' defaults, plus a PreData sheet of lookup values referenced by list validation. Returns False
    ''' when the user declines or cancels and True after saving. Errors are logged and rethrown.
    ''' </summary>
    Public Function CreateStructure(ByVal PFormName As String) As Boolean
        Try
            Select Case PFormName
                ' Both stock groups open the same dialog. Case Else takes the name as given.
                Case "ItemOpeningStock", "StageOpeningStock", "StorePhysicalStock", "StagePhysicalStock", "StockJournalStock", "StageJournalStock"
                    Dim ObjOpeningstock = New OpeningStock
                    ObjOpeningstock.setting653 = Setting653
                    ObjOpeningstock.FormName = PFormName
                    ObjOpeningstock.ShowDialog()
                    FormName = ObjOpeningstock.FormName
                Case "RackStorePhysicalStock", "RackStagePhysicalStock"
                    Dim ObjOpeningstock = New OpeningStock
                    ObjOpeningstock.setting653 = Setting653
                    ObjOpeningstock.FormName = PFormName
                    ObjOpeningstock.ShowDialog()
                    FormName = ObjOpeningstock.FormName
                Case "CountryMaster", "StateMaster", "CityMaster"
                    Dim ObjAddress = New AddressAttribute
                    ObjAddress.FormName = PFormName
                    ObjAddress.ShowDialog()
                    FormName = ObjAddress.FormName

                Case Else

                    FormName = PFormName

            End Select

            ObjB.LoadQuery(FormName)
            ' FlagShow is never changed, so only FilePath decides whether the workbook is built
            ' below.
            Dim FlagShow As Boolean = True, ans As DialogResult

            ans = MsgBox("Do you want to create new file?", MsgBoxStyle.YesNo, "Confirmation")
            If ans = Windows.Forms.DialogResult.Yes Then
                ObjSaveD = New System.Windows.Forms.SaveFileDialog
                ObjSaveD.FileName = FormName
                If ObjSaveD.ShowDialog = Windows.Forms.DialogResult.OK Then
                    FilePath = ObjSaveD.FileName
                Else
                    Return False
                End If

            Else
                Return False

            End If
            DSMain = ObjB.FieldCreate(FormName, "Export", BranchID, UserID, "1")
            ' The local Count hides the field. The workbook gets Count + 1 sheets, the extra one
            ' being PreData.
            Dim Count As Int32 = DSMain.Tables.Count

            DSPre = ObjB.PreMasterCreate(FormName)
            ' IntCol numbers the PreData columns, one per lookup table. Below 209 the letters are
            ' G plus Chr(65 + IntCol - 183), so 183 gives GA and 184 gives GB. From 209 on they
            ' are H plus Chr(65 + IntCol - 209), so 209 gives HA. The Excel path uses IntCol
            ' directly as a column number.
            Dim IntCol As Integer = 183

            If Not FilePath = "" And FlagShow Then
                If NoExcel Then
                    ObjExcelEngine_S = New Syncfusion.XlsIO.ExcelEngine()
                    ' XlsIO worksheets are indexed from 0, so index Count is the last sheet, which
                    ' becomes PreData.
                    ObjIWorkBook_S = ObjExcelEngine_S.Excel.Workbooks.Create(Count + 1)
                    ObjStyle_S = ObjIWorkBook_S.Styles.Add("NewStyle")
                    ' The "@" text format is set as the default style of each header column, so
                    ' typed values are kept as text.
                    ObjStyle_S.NumberFormat = "@"
                    For Table As Integer = 0 To Count - 1
                        Dim MainLastRow As Integer, PreLastRow As Integer = 0

                        Dim SheetName As String = ""
                        ' IntCol is reset for each sheet, so each lookup table maps to the same
                        ' PreData column on every sheet.
                        IntCol = 183
                        SheetName = DSMain.Tables(Table).TableName()
                        If Table = 0 Then
                            ObjIWorkBook_S.Worksheets.Item(Count).Name() = "PreData"
                        End If

                        ObjIWorkBook_S.Worksheets.Item(Table).Name() = SheetName
                        ObjIWorkBook_S.Worksheets.Item(Table).Activate()
                        ObjWorkSheet_S = ObjIWorkBook_S.Worksheets.Item(SheetName)

                        With ObjIWorkBook_S
                            For col As Integer = 0 To DSMain.Tables(Table).Columns.Count - 1
                                .Worksheets.Item(SheetName).Range.Item(1, col + 1).Value = DSMain.Tables(Table).Columns(col).ColumnName()

                                .Worksheets.Item(SheetName).SetDefaultColumnStyle(col + 1, ObjStyle_S)
                                ' Defaults are written only when the first row's value for the
                                ' column is not DBNull, and DBNull in later rows is written as "".
                                ' A layout table with no rows throws here.
                                If Not IsDBNull(DSMain.Tables(Table).Rows(0).Item(col)) Then

                                    For i As Integer = 0 To DSMain.Tables(Table).Rows.Count - 1
                                        ' Data starts at row 2 because row 1 holds the headers.
                                        Dim Row As Int32 = i + 2
                                        .Worksheets.Item(SheetName).Range.Item(Row, col + 1).Value = IIf(IsDBNull(DSMain.Tables(Table).Rows(i).Item(col)), "", DSMain.Tables(Table).Rows(i).Item(col))


                                    Next

                                End If
                            Next

                            .ActiveSheet.UsedRange.AutofitColumns()
                            .ActiveSheet.UsedRange.CellStyle.Font.Bold = True
                            ' Sheets after the first get a list on column A drawn from column A of
                            ' the first sheet: rows 2 up to that table's row count, or up to 10000
                            ' when it has one row or none. Example: a first table of 50 rows gives
                            ' "$A$2:$A$50".
                            If Table > 0 Then
                                Dim FormulaRange = .Worksheets.Item(SheetName).Range.Item(2, 1, IIf(DSMain.Tables(Table).Rows.Count > 1, DSMain.Tables(Table).Rows.Count, 10000), 1)
                                FormulaRange.DataValidation.AllowType = Syncfusion.XlsIO.ExcelDataType.User
                                FormulaRange.DataValidation.FirstFormula = "=" + DSMain.Tables(0).TableName + "!$A$2:$A$" & IIf(DSMain.Tables(0).Rows.Count > 1, DSMain.Tables(0).Rows.Count, 10000)
                            End If

                            ' For each lookup table, only the first sheet writes the values into
                            ' PreData. Every sheet then adds list validation to its column whose
                            ' name equals the lookup table's second column name.
                            For Each Pre As DataTable In DSPre.Tables
                                If Table = 0 Then
                                    Dim i As Integer
                                    For i = 0 To Pre.Rows.Count - 1
                                        ' Example: with IntCol 210, 210 - 26 = 184 is at least
                                        ' 183, so the cell is $HB followed by the row.
                                        If (IntCol - 26) >= 183 Then 'if prepad is crossed alphabet
                                            .Worksheets("PreData").Range("$H" + (Chr(Asc("A") + (IntCol - 183 - 26))) + "$" + (i + 1).ToString()).Value = Pre.Rows(i)(1).ToString()
                                        Else
                                            .Worksheets("PreData").Range("$G" + (Chr(Asc("A") + (IntCol - 183))) + "$" + (i + 1).ToString()).Value = Pre.Rows(i)(1).ToString()
                                        End If

                                    Next
                                End If

                                ' IndexOf returns -1 when no column matches, which gives 0 and
                                ' skips the validation.
                                Dim Datacolumn = DSMain.Tables(Table).Columns.IndexOf(Pre.Columns(1).ColumnName) + 1

                                If Datacolumn > 0 Then

                                    Dim RangeSheet = .Worksheets.Item(SheetName).Range.Item(2, Datacolumn, IIf(DSMain.Tables(Table).Rows.Count > 1, DSMain.Tables(Table).Rows.Count, 10000), Datacolumn)
                                    RangeSheet.DataValidation.AllowType = Syncfusion.XlsIO.ExcelDataType.User
                                    If (IntCol - 26) >= 183 Then
                                        ' The list covers PreData rows 1 to the lookup row count,
                                        ' with at least row 1.
                                        RangeSheet.DataValidation.FirstFormula = "=PreData!$H" + (Chr(65 + (IntCol - 183) - 26)) + "$1:$H" + (Chr(65 + (IntCol - 183) - 26)) + "$" & IIf(Pre.Rows.Count < 1, 1, Pre.Rows.Count)

                                    Else
                                        RangeSheet.DataValidation.FirstFormula = "=PreData!$G" + (Chr(65 + (IntCol - 183))) + "$1:$G" + (Chr(65 + (IntCol - 183))) + "$" & IIf(Pre.Rows.Count < 1, 1, Pre.Rows.Count)
                                    End If

                                End If

                                ' IntCol advances for every lookup table, matched or not, so
                                ' PreData columns follow the order of DSPre.Tables.
                                IntCol = IntCol + 1
                            Next
                        End With

                    Next
                    ' The chosen name gets ".xls" appended and is saved in XLS format.
                    ObjIWorkBook_S.SaveAs(FilePath + ".xls", Syncfusion.XlsIO.ExcelSaveType.SaveAsXLS)

                Else


                    ' Late-bound Excel; the Finally quits it and releases the COM object.
                    ObjExcel = CreateObject("Excel.Application")
                    With ObjExcel
                        ' SheetsInNewWorkbook is set before Workbooks.Add so the new book has
                        ' Count + 1 sheets. The last sheet is named PreData.
                        .SheetsInNewWorkbook = Count + 1
                        .Workbooks.Add()
                        Dim ii As Integer
                        For ii = 0 To Count
                            If ii = Count Then

                                .Worksheets(ii + 1).Name = "PreData"

                            Else
                                .Worksheets(ii + 1).Name = DSMain.Tables(ii).TableName()
                            End If
                        Next
                        For i = 0 To Count - 1
                            Dim MainLastRow As Integer, PreLastRow As Integer = 0
                            Dim SheetName As String = ""
                            IntCol = 183
                            SheetName = DSMain.Tables(i).TableName()
                            ' Application-level Cells addresses the active sheet, so each Select
                            ' decides where the next writes land. The Select of PreData and back
                            ' to SheetName below works the same way.
                            .Worksheets(SheetName).Select()
                            For col As Integer = 0 To DSMain.Tables(i).Columns.Count() - 1

                                .Cells(1, col + 1).value = DSMain.Tables(i).Columns(col).ColumnName()
                                If Not IsDBNull(DSMain.Tables(i).Rows(0).Item(col)) Then
                                    For Row As Integer = 2 To DSMain.Tables(i).Rows.Count + 1
                                        .Cells(Row, col + 1).value = IIf(IsDBNull(DSMain.Tables(i).Rows(Row - 2).Item(col)), "", DSMain.Tables(i).Rows(Row - 2).Item(col))

                                    Next
                                End If
                            Next
                            ' The text format is applied to the whole active sheet after the
                            ' values are written.
                            .Cells.Columns.NumberFormat = "@"
                            ' Makes the header row bold.
                            .Cells(1, System.Reflection.Missing.Value).Entirerow.Font.Bold = True
                            .Columns.AutoFit()


                            If i > 0 Then
                                ' The same column-A list as on the XlsIO path, built through
                                ' Validation.Add.
                                Dim formulaRange = .Range(.Cells(2, 1), .Cells(IIf(DSMain.Tables(i).Rows.Count > 1, DSMain.Tables(i).Rows.Count, 10000), 1))
                                Dim formulaStr As String = "=" + DSMain.Tables(0).TableName + "!$A$2:$A$" & IIf(DSMain.Tables(0).Rows.Count <= 1, 10000, DSMain.Tables(0).Rows.Count)
                                formulaRange.Validation.Add(Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, formulaStr, System.Reflection.Missing.Value)
                            End If


                            For Each Pre As DataTable In DSPre.Tables
                                If i = 0 Then
                                    .Worksheets("PreData").Select()

                                    For z = 0 To Pre.Rows.Count - 1
                                        ' Lookup values go into column IntCol of PreData, starting
                                        ' at row 1.
                                        .Cells(z + 1, IntCol).value = Pre.Rows(z)(1).ToString()
                                    Next
                                End If
                                '''' FILL VALIDATION DATA

                                .Worksheets(SheetName).Select()
                                Dim Datacolumn = DSMain.Tables(i).Columns.IndexOf(Pre.Columns(1).ColumnName) + 1
                                If Datacolumn > 0 Then


                                    Dim rangeSheet = .Range(.Cells(2, Datacolumn), .Cells(IIf(DSMain.Tables(i).Rows.Count > 1, DSMain.Tables(i).Rows.Count, 10000), Datacolumn))
                                    Dim formulaStr As String
                                    If (IntCol - 26) >= 183 Then 'if prepad is crossed alphabet
                                        formulaStr = "=PreData!$H" + (Chr(65 + (IntCol - 183) - 26)) + "$1:$H" + (Chr(65 + (IntCol - 183) - 26)) + "$" & IIf(Pre.Rows.Count < 1, 1, Pre.Rows.Count)

                                    Else
                                        formulaStr = "=PreData!$G" + (Chr(65 + (IntCol - 183))) + "$1:$G" + (Chr(65 + (IntCol - 183))) + "$" & IIf(Pre.Rows.Count < 1, 1, Pre.Rows.Count)


                                    End If
                                    rangeSheet.Validation.Add(Microsoft.Office.Interop.Excel.XlDVType.xlValidateList, Microsoft.Office.Interop.Excel.XlDVAlertStyle.xlValidAlertStop, Microsoft.Office.Interop.Excel.XlFormatConditionOperator.xlBetween, formulaStr, System.Reflection.Missing.Value)
                                End If
                                IntCol = IntCol + 1
                            Next

                        Next
                        ' Saves to the chosen name with ".xlsx" appended.
                        .ActiveCell.Worksheet.SaveAs(FilePath + ".xlsx")
                    End With


                End If


            End If

            MsgBox("Structure file created sucessfully!" + vbNewLine + "Path : " + FilePath + vbNewLine + "Sheet : " + FormName, MsgBoxStyle.Information)
            Return True
        Catch ex As Exception
            ObjB.WriteLog(ex, "")
            Throw ex
        Finally

            ' Dialogs are disposed and DSMain is cleared, so Import needs a new Browse. Excel is
            ' quit and its COM object released so no Excel process remains, and the XlsIO workbook
            ' is saved and closed.
            If Not IsNothing(ObjSaveD) Then
                ObjSaveD.Dispose()
            End If


            If Not IsNothing(ObjOpenD) Then
                ObjOpenD.Dispose()
            End If
            DSMain = Nothing
            If Not IsNothing(ObjExcel) Then
                ObjExcel.DisplayAlerts = False
                ObjWorkSheet = Nothing
                ObjExcel.Quit()
                System.Runtime.InteropServices.Marshal.ReleaseComObject(ObjExcel)
                ObjExcel = Nothing
            End If

            If Not IsNothing(ObjIWorkBook_S) Then
                ObjIWorkBook_S.Save()
                ObjIWorkBook_S.Close()
                ObjIWorkBook_S = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Binds the branch combo to BranchLoad, showing branchname with branchid as the value sent to
    ''' InsertData.
    ''' </summary>
    Public Sub DataImportUtility_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Export needs a finished import, so it starts disabled.
            Button_Export.Enabled = False
            With ComboBox_Branch
                .DataSource = ObjB.BranchLoad(BranchID)
                .DisplayMember = "branchname"
                .ValueMember = "branchid"
            End With


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Asks ObjB to write the log of the last import beside StrFilePath, with "_Log.csv" in place
    ''' of ".csv". In FTP mode it downloads the log from the client folder into the shared folder,
    ''' then offers to open it. Exceptions are caught with nothing shown.
    ''' </summary>
    Private Sub Button_Export_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Export.Click
        Try
            ' Example: FileName "T__" + FileTime ends in ".csv", so the log is "T__" + FileTime
            ' with "_Log.csv" as its ending.
            Dim LogFileName As String = Replace(FileName, ".csv", "_Log.csv")
            ObjB.FieldCreate(FormName, "ExportLog", Replace(StrFilePath, ".csv", "_Log.csv"), BranchID, UserID)
            If IsFTPDataImport Then
                ' A failed download ends here, before the log is offered.
                If Not FTPDownLoad(ERPSharedPath + "\" + LogFileName, FTPDir + "/" + ERPClientId.ToString + "/" + LogFileName) Then
                    MsgBox("Log file couldn't download from FTP,Contact IT!")
                    Exit Sub
                End If
            End If
            LogFileName = ERPSharedPath + "\" + LogFileName
            If MsgBox("Log saved in " + LogFileName + ". Do you want open?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' Process.Start opens the file with its associated program.
                Process.Start(LogFileName)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Chooses NoExcel from marker files in the application folder: NoExcel.ini wins over
    ''' YesExcel.ini. With neither file present, XlsIO is used only when no "Excel.Application"
    ''' ProgID is registered. The choice is logged; errors are rethrown so the form is not created.
    ''' </summary>
    Sub New(Optional ByVal ConStr As String = "")

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        '----Change Excel Process
        Try
            If System.IO.File.Exists(System.AppDomain.CurrentDomain.BaseDirectory + "NoExcel.ini") Then

                NoExcel = True
            ElseIf System.IO.File.Exists(System.AppDomain.CurrentDomain.BaseDirectory + "YesExcel.ini") Then
                NoExcel = False
            Else
                Dim oType As Type = Type.GetTypeFromProgID("Excel.Application")

                If oType Is Nothing Then
                    NoExcel = True
                End If
            End If
            ObjB.WriteLog(Nothing, "Excel Setting(NoExcel):" + NoExcel.ToString)
        Catch ex As Exception
            ObjB.WriteLog(ex, "")
            Throw ex
        End Try

    End Sub

    Private Sub DataImportUtility_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' Escape closes the form, which runs the FormClosing cleanup.
            If e.KeyCode = Keys.Escape Then
                Me.Close()
            End If
        Catch ex As Exception
            ObjB.WriteLog(ex, "")
        End Try
    End Sub

    Sub dummy()
        Try


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Saves and closes the XlsIO workbook, keeping edits made during Import. It then quits Excel
    ''' without prompts by marking the workbook saved and releases the COM object. DeleteFile then
    ''' removes this session's CSVs. Any exception is swallowed, so closing is never blocked.
    ''' </summary>
    Private Sub DataImportUtility_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try

            If Not IsNothing(ObjIWorkBook_S) Then
                ObjIWorkBook_S.Save()
                ObjIWorkBook_S.Close()
                ObjExcelEngine_S = Nothing
            End If
            If Not IsNothing(ObjExcel) Then
                ObjExcel.DisplayAlerts = False
                ObjWorkBook.Saved = True
                ObjWorkBook = Nothing
                ObjWorkSheet = Nothing
                ObjExcel.Quit()
                System.Runtime.InteropServices.Marshal.ReleaseComObject(ObjExcel)
                ObjExcel = Nothing
            End If

            DeleteFile()


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens an FTP session, makes sure FTPDir and the ERPClientId subfolder exist, and uploads
    ''' each layout table's CSV. Any failure is logged and returns False, and files sent before the
    ''' failure stay on the server.
    ''' </summary>
    Public Function FTPUpload() As Boolean

        Try

            ObjSesOpt = New WinSCP.SessionOptions
            With ObjSesOpt

                .Protocol = WinSCP.Protocol.Ftp
                .HostName = FTPURL
                .UserName = FTPUserName
                .Password = FTPPwd
                .PortNumber = FTPPort

            End With

            'using session object
            Using Session As New Session()

                'start connection
                Session.Open(ObjSesOpt)

                'FTP path
                Try
                    ' CreateDirectory fails when the folder already exists. The error is only
                    ' logged, so the upload continues.
                    If Not FTPDir = "" Then 'if path not given then it will create new path
                        Session.CreateDirectory(FTPDir)
                    End If

                Catch ex As Exception
                    ObjB.WriteLog(ex, "CreateDirectory" + FTPDir)
                End Try

                Try
                    Session.CreateDirectory(FTPDir + "/" + ERPClientId.ToString)
                Catch ex As Exception
                    ObjB.WriteLog(ex, "CreateDirectory" + FTPDir)
                End Try

                'upload options
                Dim PutOpt As New WinSCP.TransferOptions
                With PutOpt

                    ' Binary mode sends the bytes unchanged, and resume is off, so each file is
                    ' sent whole.
                    .TransferMode = WinSCP.TransferMode.Binary
                    .FilePermissions = Nothing
                    .PreserveTimestamp = False
                    .ResumeSupport.State = TransferResumeSupportState.Off

                End With


                For i As Integer = 0 To DSMain.Tables.Count - 1 ' i = 0 Excel sheet, i = 1 Pre Master List
                    ' Names are rebuilt from DSMain and FileTime, so they match the files Import
                    ' just wrote.
                    Dim UploadFileName As String = DSMain.Tables(i).TableName + "__" + FileTime
                    Dim FilePut As WinSCP.TransferOperationResult
                    ' remove False keeps the local copy, which DeleteFile removes at close. Check
                    ' throws on a failed transfer, which ends the upload with False.
                    FilePut = Session.PutFiles(ERPSharedPath + "\" + UploadFileName, FTPDir + "/" + ERPClientId.ToString + "/" + UploadFileName, False, PutOpt)

                    'check for errors and if there, throw exception
                    FilePut.Check()

                Next


            End Using


            Return True

        Catch ex As Exception
            ObjB.WriteLog(ex, "FTPPath:" + FTPDir)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Downloads _FTPFile to _LocalFile and returns True on success, or False after logging any
    ''' failure.
    ''' </summary>
    Public Function FTPDownLoad(ByRef _LocalFile As String, ByVal _FTPFile As String) As Boolean

        Try

            ObjSesOpt = New WinSCP.SessionOptions
            With ObjSesOpt

                .Protocol = WinSCP.Protocol.Ftp
                .HostName = FTPURL
                .UserName = FTPUserName
                .Password = FTPPwd
                .PortNumber = FTPPort

            End With

            'using session object
            Using Session As New Session()

                'start connection
                Session.Open(ObjSesOpt)

                'download options
                Dim GetOpt As New WinSCP.TransferOptions
                With GetOpt

                    .TransferMode = WinSCP.TransferMode.Binary
                    .FilePermissions = Nothing
                    .PreserveTimestamp = False
                    .ResumeSupport.State = TransferResumeSupportState.Off

                End With

                'get file
                Dim TransferResult As WinSCP.TransferOperationResult

                ' The third argument True removes the remote file after it is downloaded.
                TransferResult = Session.GetFiles(_FTPFile, _LocalFile, True, GetOpt)

                'check for errors and if there, throw exception
                TransferResult.Check()

                Try
                    ' A failure here is only logged and does not change the result.
                    Session.RemoveFiles(_FTPFile)
                Catch ex As Exception
                    ObjB.WriteLog(ex, "RemoveFiles" + _FTPFile)
                End Try

            End Using

            Return True

        Catch ex As Exception
            ObjB.WriteLog(ex, "FTPPath:" + _FTPFile)

            Return False

        End Try


    End Function

    ''' <summary>
    ''' Shared by the three FTP methods, each of which rebuilds it before opening a session.
    ''' </summary>
    Dim ObjSesOpt As WinSCP.SessionOptions
    ''' <summary>
    ''' Removes each AllFileName entry from the client folder. Each failed removal is only logged so
    ''' the rest are still tried; False comes only when the session itself fails.
    ''' </summary>
    Public Function FTPDelete() As Boolean

        Try

            ObjSesOpt = New WinSCP.SessionOptions
            With ObjSesOpt

                .Protocol = WinSCP.Protocol.Ftp
                .HostName = FTPURL
                .UserName = FTPUserName
                .Password = FTPPwd
                .PortNumber = FTPPort

            End With

            Using Session As New Session()

                'start connection
                Session.Open(ObjSesOpt)

                For i As Integer = 0 To AllFileName.Count - 1 'i = 0 excel sheet i = 1 pre master list
                    'try delete the file if already exists
                    Try
                        Session.RemoveFiles(FTPDir + "/" + ERPClientId.ToString + "/" + AllFileName(i))
                    Catch ex As Exception
                        ObjB.WriteLog(ex, "RemoveFiles" + AllFileName(i))
                    End Try
                Next

            End Using

            Return True

        Catch ex As Exception

            ObjB.WriteLog(ex, "FTPPath:" + FTPDir + "/" + ERPClientId.ToString)

            Return False

        End Try

    End Function

    Private Sub DataImportUtility_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged

    End Sub
End Class

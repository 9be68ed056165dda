Imports System.Data.OleDb
Imports System.IO
Imports Npgsql
''' <summary>
''' The window's business layer. A form's import definition (table importdefinition) holds its
''' queries by kind: Export (a sheet's structure and prefill rows), Pre (a pick list), Check (adds
''' the rejections to importlog) and Save (inserts the good rows). Every query may use the
''' parameters @formname, @branchid, @userid, @entrydate and @path.
''' </summary>
Public Class Class_Business
    Dim ObjD As New Class_Data("")
    Dim DTQuery As DataTable

    ''' <summary>
    ''' Loads the form's import definition, which the later calls run.
    ''' </summary>
    Public Sub LoadQuery(ByVal FormName As String)
        DTQuery = GetDataSet("SELECT kind, sheetname, query FROM importdefinition WHERE formname = @formname ORDER BY sheetorder", FormName, "", "", "").Tables(0)
    End Sub

    ''' <summary>
    ''' Export (P1 BranchID, P2 UserID): a table per sheet, named as the sheet. Log (P2 BranchID,
    ''' P3 UserID): the rejections of the last check run, in the column "Log". ExportLog (P1 the
    ''' path, P2 BranchID, P3 UserID): the database writes that log as CSV to the path.
    ''' </summary>
    Public Function FieldCreate(ByVal FormName As String, ByVal Type As String, ByVal P1 As String, ByVal P2 As String, ByVal P3 As String) As DataSet
        Select Case Type
            Case "Export"
                Return Definition(FormName, "Export", P1, P2)
            Case "Log"
                Return GetDataSet("SELECT ""Log"" FROM importlog WHERE formname = @formname AND userid = @userid ORDER BY logid", FormName, P2, P3, "")
            Case Else
                Return GetDataSet("SELECT import_exportlog(@formname, @userid, @path)", FormName, P2, P3, P1)
        End Select
    End Function

    ''' <summary>
    ''' The pick lists: column 1 holds the values and is named as the sheet column it validates.
    ''' </summary>
    Public Function PreMasterCreate(ByVal FormName As String) As DataSet
        Return Definition(FormName, "Pre", DataImportUtility.BranchID, DataImportUtility.UserID)
    End Function

    ''' <summary>
    ''' The database loads the CSV at FilePath and each other sheet's CSV beside it, then runs the
    ''' Check queries (IsCheck) or the Save queries (IsSave). Returns the rows the queries wrote.
    ''' Trans is not used: the window passes Nothing, and each run commits on its own.
    ''' </summary>
    Public Function InsertData(ByVal Trans As NpgsqlTransaction, ByVal FormName As String, ByVal BranchId As Object, ByVal FilePath As String, ByVal EntryDate As Date, ByVal IsSave As Boolean, ByVal IsCheck As Boolean, ByVal UserID As String) As Int32
        Dim Count As Int32 = 0
        Using Con = ObjD.Open(), Tr = Con.BeginTransaction()
            Command(Con, "SELECT import_load(@formname, @path)", FormName, BranchId, UserID, FilePath, EntryDate).ExecuteNonQuery()
            If IsCheck Then
                Command(Con, "DELETE FROM importlog WHERE formname = @formname AND userid = @userid", FormName, BranchId, UserID, FilePath, EntryDate).ExecuteNonQuery()
            End If
            For Each Row As DataRow In DTQuery.Rows
                If (IsCheck And Row("kind") = "Check") Or (IsSave And Row("kind") = "Save") Then
                    Count += Command(Con, Row("query"), FormName, BranchId, UserID, FilePath, EntryDate).ExecuteNonQuery()
                End If
            Next
            Tr.Commit()
        End Using
        Return Count
    End Function

    Public Function BranchLoad(ByVal BranchID As String) As DataTable
        Return GetDataSet("SELECT branchid, branchname FROM branch ORDER BY branchid = @branchid::int DESC, branchid", "", BranchID, "", "").Tables(0)
    End Function

    ''' <summary>
    ''' Reads a sheet through Class_Data's OleDb connection, into a table named TableName.
    ''' </summary>
    Public Function ImportFromExcel(ByVal SheetName As String, ByVal TableName As String) As DataTable
        Dim DT As New DataTable(TableName)
        Using DA As New OleDbDataAdapter("SELECT * FROM [" + SheetName + "$]", Class_Data.OLCon)
            DA.Fill(DT)
        End Using
        Return DT
    End Function

    ''' <summary>
    ''' Appends the time, the text and the exception to DataImport.log beside the program.
    ''' </summary>
    Public Sub WriteLog(ByVal ex As Exception, ByVal Text As String)
        File.AppendAllText(AppDomain.CurrentDomain.BaseDirectory + "DataImport.log", Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + Text + " " + If(ex Is Nothing, "", ex.ToString) + vbNewLine)
    End Sub

    ''' <summary>
    ''' Runs the form's queries of one kind, a table per query named as its sheet.
    ''' </summary>
    Private Function Definition(ByVal FormName As String, ByVal Kind As String, ByVal BranchID As String, ByVal UserID As String) As DataSet
        Dim DS As New DataSet
        Using Con = ObjD.Open()
            For Each Row As DataRow In DTQuery.Select("kind = '" + Kind + "'")
                Using DA As New NpgsqlDataAdapter(Command(Con, Row("query"), FormName, BranchID, UserID, "", Nothing))
                    DA.Fill(DS, Row("sheetname"))
                End Using
            Next
        End Using
        Return DS
    End Function

    Private Function GetDataSet(ByVal Sql As String, ByVal FormName As String, ByVal BranchID As String, ByVal UserID As String, ByVal Path As String) As DataSet
        Dim DS As New DataSet
        Using Con = ObjD.Open(), DA As New NpgsqlDataAdapter(Command(Con, Sql, FormName, BranchID, UserID, Path, Nothing))
            DA.Fill(DS)
        End Using
        Return DS
    End Function

    Private Function Command(ByVal Con As NpgsqlConnection, ByVal Sql As String, ByVal FormName As String, ByVal BranchID As Object, ByVal UserID As String, ByVal Path As String, ByVal EntryDate As Date) As NpgsqlCommand
        Dim Cmd As New NpgsqlCommand(Sql, Con)
        Cmd.Parameters.AddWithValue("formname", FormName)
        Cmd.Parameters.AddWithValue("branchid", CStr(BranchID))
        Cmd.Parameters.AddWithValue("userid", UserID)
        Cmd.Parameters.AddWithValue("path", Path)
        Cmd.Parameters.AddWithValue("entrydate", NpgsqlTypes.NpgsqlDbType.Date, EntryDate)
        Return Cmd
    End Function
End Class

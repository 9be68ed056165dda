Imports System.Data.OleDb
Imports Npgsql
''' <summary>
''' The program's PostgreSQL connection, and the OleDb connection to a workbook that the Excel
''' mode reads its sheets through.
''' </summary>
Public Class Class_Data
    Public Shared OLCon As OleDbConnection
    Dim ConnectionString As String

    ''' <summary>
    ''' An empty ConStr takes the connection string from the program's config file.
    ''' </summary>
    Sub New(ByVal ConStr As String)
        ConnectionString = IIf(ConStr = "", System.Configuration.ConfigurationManager.AppSettings("ConnectionString"), ConStr)
    End Sub

    Public Function Open() As NpgsqlConnection
        Dim Con As New NpgsqlConnection(ConnectionString)
        Con.Open()
        Return Con
    End Function

    ''' <summary>
    ''' Opens the shared connection to the workbook at Path. False when it can't.
    ''' </summary>
    Public Function OLOpen(ByVal Path As String) As Boolean
        Try
            OLCon = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + Path + ";Extended Properties=""Excel 12.0;HDR=YES;IMEX=1""")
            OLCon.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

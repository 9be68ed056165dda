' Stand-in for Microsoft.Office.Interop.Excel: a plain placeholder so that the Excel-mode code builds. Excel is a host program
' that is not here, so every call that would need it throws NotSupportedException; the settings kept only for cleanup just store.
Namespace Microsoft.Office.Interop.Excel
    Public Enum XlFileFormat
        xlCSV = 6
    End Enum
    Public Enum XlDVType
        xlValidateList = 3
    End Enum
    Public Enum XlDVAlertStyle
        xlValidAlertStop = 1
    End Enum
    Public Enum XlFormatConditionOperator
        xlBetween = 1
    End Enum

    Friend Module NoExcel
        Function Fail() As Exception
            Return New NotSupportedException("Excel is not available here")
        End Function
    End Module

    <System.Runtime.InteropServices.ProgId("Excel.Application")>
    Public Class Application
        Public DisplayAlerts As Boolean
        Public SheetsInNewWorkbook As Integer
        Public ReadOnly Workbooks As New Workbooks
        Public Sub Quit()
        End Sub
        ' Sheets, cells and ranges are used late-bound by the form.
        Public ReadOnly Property Worksheets As Object
            Get
                Throw Fail()
            End Get
        End Property
        Public ReadOnly Property Cells As Object
            Get
                Throw Fail()
            End Get
        End Property
        Public ReadOnly Property Range As Object
            Get
                Throw Fail()
            End Get
        End Property
        Public ReadOnly Property Columns As Object
            Get
                Throw Fail()
            End Get
        End Property
        Public ReadOnly Property ActiveCell As Object
            Get
                Throw Fail()
            End Get
        End Property
    End Class

    Public Class Workbooks
        Public Function Open(Filename As String) As Workbook
            Throw Fail()
        End Function
        Public Function Add() As Workbook
            Throw Fail()
        End Function
    End Class

    Public Class Workbook
        Public Saved As Boolean
        Public ReadOnly Property Worksheets As Object
            Get
                Throw Fail()
            End Get
        End Property
    End Class

    Public Class Worksheet
        Public Sub SaveAs(Filename As String, Optional FileFormat As Object = Nothing)
            Throw Fail()
        End Sub
    End Class
End Namespace

Partial Public Class 水准计算

    ''' <summary>
    ''' Clears the values of the edit area's input list, columns K to O from row 11 down, on the
    ''' active sheet. The benchmarks in L8:M9 and the record stay.
    ''' </summary>
    Shared Sub 清除编辑区表格()
        Dim ExcelApp As Microsoft.Office.Interop.Excel.Application = AddInAccessors.AddInAccessor.ThisAddIn.Application
        ExcelApp.ActiveWorkbook.ActiveSheet.Range(ExcelApp.Cells(11, 11), ExcelApp.Cells(65536, 15)).Value = ""
    End Sub

End Class
